Imports ADODB
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Partial Public Class FrmImportMasters
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The Imports of ADODB.CursorTypeEnum here and in the sale return part bring Enum.Format into
    ''' scope; a member of the form comes first, so their Format calls reach the VB Format.
    ''' </summary>
    Private Shared Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
        ' The work is done by Strings.Format. Style defaults to an empty string, so the
        ' one-argument calls in this class also bind here. Because the function is Private and
        ' Shared, it needs no form instance and is visible only to the code of this class.
        Return Strings.Format(Expression, Style)
    End Function

    ''' <summary>
    ''' Writes one purchase voucher per header row in the chosen date range to fileNumber2 as XML.
    ''' Each voucher carries party details, address, bill allocations, tax ledgers, expense ledgers
    ''' and stock entries, and progress is shown on lblStatus and ProgressBar1.
    ''' </summary>
    Private Function XML_Inv_Purchase(ByVal V_Path As String)
        ' Every runtime error resumes at the next statement, so a null field, a failed query or a
        ' closed file does not stop the export. The failing statement is skipped, variables keep
        ' whatever they held before, and the XML just lacks that piece. When changing anything
        ' below, check the output file rather than waiting for an exception.
        On Error Resume Next
        ' RST3 holds the header rows and drives the outer loop. The others are reopened for each
        ' voucher: cRST2 for VchTransport, RST10 for the state name, RST8 for vchotherinfo and
        ' then the party master, RST6 for BillSettlement, and RST9A for bill references. RST11
        ' serves Tran1, Master1 and the item-wise tax summary in turn. RST12 serves tax totals and
        ' then stock lines, RST13 the Tran1 header and then expense lines, and RST15 serves cm1
        ' and cm6.
        Dim RST3 As New ADODB.Recordset
        Dim cRST2 As New ADODB.Recordset
        Dim RST4 As New ADODB.Recordset
        Dim RST6 As New ADODB.Recordset
        Dim RST7 As New ADODB.Recordset
        Dim RST8 As New ADODB.Recordset
        Dim RST9 As New ADODB.Recordset
        Dim RST10 As New ADODB.Recordset
        Dim RST11 As New ADODB.Recordset
        Dim RST9A As New ADODB.Recordset
        Dim RST14 As New ADODB.Recordset
        Dim RST12 As New ADODB.Recordset
        Dim RST15 As New ADODB.Recordset
        Dim tRST As New ADODB.Recordset
        Dim RST13 As New ADODB.Recordset
        ' These locals are declared outside the voucher loop. Any value that a voucher does not
        ' reassign therefore carries over from the previous voucher, and the resets inside the
        ' loop stop one voucher's party data appearing on the next.
        Dim nm As Object
        Dim vtMobile As String
        Dim vtPanNo As String
        Dim vtgstin As String
        Dim vtStateName As String
        Dim Countryname As Object
        ' tds_amt is added to the party amount below. No statement in this method assigns it, so
        ' it stays at the Double default of 0 and the party AMOUNT equals Tran1's Amount.
        Dim tds_amt As Double
        Dim V_TXBL_Amount As Double
        Dim V_vchcode As Long, V_BillNo As String
        Dim V_RefNo As Object
        Dim sleAdrs As Object, sleCity As Object, slePan As Object, slestino As Object, wTDSAdrs As Object, WTDS_PNO As Object, SLE_PNO As Object, wTDSPan As Object
        Dim SpApldRate As Double, ActlBilledQty As Double
        Dim Gds_RetByPtyQty As Double, Whole_Amount As Double
        Dim slename As String, Party_Ac As Object, IGST_PER As Object, Party_Rate As Object

        ' VchStartDate and VchEndDate receive display copies of the range. The start uses a
        ' numeric month and the end a three-letter month name. Neither is read again in this
        ' method.
        VchStartDate = Format(txtStartDateInv.Text, "dd-MM-yyyy")
        VchEndDate = Format(txtEndDateInv.Text, "dd-MMM-yyyy")
        ' The header query filters on TDATE and TDATE2, both built by GetDateString from the date
        ' text boxes.
        TDATE = GetDateString(txtStartDateInv.Text)
        TDATE2 = GetDateString(txtEndDateInv.Text)

        If RST3.State = ObjectStateEnum.adStateOpen Then RST3.Close()
        If RST3.State = ObjectStateEnum.adStateOpen Then RST3.Close()
        If RST3.State = ObjectStateEnum.adStateOpen Then RST3.Close()

        ' row is the one-based position of the current voucher, used in the status text and the
        ' progress percentage. It is declared As Object, so its arithmetic and comparisons are
        ' late bound.
        Dim row As Object = 1
        ' The bar is made visible here and is not hidden again anywhere in this method.
        ProgressBar1.Visible = True
        If RST3.State = ObjectStateEnum.adStateOpen Then cRST2.Close()
        ' The cursor is set to client side before opening so that RecordCount holds the real row
        ' count, which the status text and progress bar divide by.
        RST3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' V_BillNo is a String, so 0 is stored as "0". Each voucher later appends a comma and its
        ' code, so vouchers 12 and 15 leave "0,12,15".
        V_BillNo = 0
        If RST3.State = ObjectStateEnum.adStateOpen Then cRST2.Close()
        RST3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' nar1 is a scalar subquery. A voucher with more than one vchotherinfo row makes the whole
        ' header query fail, and because of Resume Next the export then writes nothing for the
        ' range.
        If Dollar_Comp_Dets.DbType = 1 Then
            TDATE = GetDateString(txtStartDateInv.Text)
            TDATE2 = GetDateString(txtEndDateInv.Text)
            ' The DbType 1 dialect takes date literals between # signs; the other takes quoted
            ' strings. Both bounds are inclusive. srno = 1 keeps one header row per voucher, and
            ' ordering by voucher number and then code fixes the export order.
            RST3.Open("select  *,(select narration1 from vchotherinfo where vchcode =  Tran2.VchCode ) as nar1 from Tran2 where  trantype = 0  " & _
                      "  and  srno = 1 " & _
                      "   and Vchtype = 2  and Dated >= #" & TDATE & "# And Dated <= #" & TDATE2 & "# order by vchno,vchcode", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        Else
            RST3.Open("select  *,(select narration1 from vchotherinfo where vchcode =  Tran2.VchCode ) as nar1 from Tran2 where  trantype = 0  " & _
                      "  and  srno = 1 " & _
                      " and Vchtype = 2  and Dated>='" & TDATE & "' And Dated<='" & TDATE2 & "' order by vchno,vchcode", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        End If

        ' When the range has no header rows, or the header query failed, nothing is written and
        ' the header recordset is just closed.
        If RST3.State = ObjectStateEnum.adStateOpen AndAlso (Not RST3.EOF And Not RST3.BOF) Then
            ' Each pass handles one header row. The RST3.MoveNext at the end of the body is the
            ' only advance, so any path added inside the body must still reach it or the loop
            ' repeats the same voucher forever.
            Do While Not RST3.EOF
                ' For voucher number 17 as the 3rd of 12 header rows, the text reads "... Voucher
                ' 17 Voucher (3 Out Of 12)". RecordCount is read again on every pass, so the
                ' header recordset must not change size while the loop runs.
                lblStatus.Text = "Please Wait Import Purchase Voucher  " & RST3.Fields("Vchno").Value & " Voucher   " & "(" & row & " Out Of " & RST3.RecordCount & ")"
                ' DoEvents lets the form repaint the label and bar while the loop runs, and it
                ' also processes user input during the export.
                Application.DoEvents()
                Application.DoEvents()
                Application.DoEvents()
                ' row starts at 1 and is raised after the update, so the bar shows the share of
                ' vouchers reached including this one. The 3rd voucher of 12 shows 25, and the
                ' last shows 100.
                ProgressBar1.Value = (row / RST3.RecordCount) * 100
                row += 1
                ' These calls run after the bar value changes, so the new value is painted before
                ' this voucher's queries block the UI thread.
                Application.DoEvents()
                Application.DoEvents()
                Application.DoEvents()
                ' V_vchcode keys every per-voucher query below, and each of those queries is
                ' reopened for every voucher.
                V_vchcode = RST3.Fields("Vchcode").Value
                ' Every per-voucher recordset follows the same steps: close it if open, select the
                ' client cursor, then open it with V_vchcode concatenated into the SQL. In ADO a
                ' client-side cursor is always static, so the requested dynamic type is replaced
                ' and RecordCount is exact.
                If RST9.State = ObjectStateEnum.adStateOpen Then RST9.Close()
                RST9.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST9.State = ObjectStateEnum.adStateOpen Then RST9.Close()
                RST9.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST9.State = ObjectStateEnum.adStateOpen Then RST9.Close()
                ' RST9 and tRST run the same query, so both hold this voucher's item rows
                ' (Trantype 1) in SrNo order.
                RST9.Open("Select * from Tran2 where (trantype = 1) and VchCode = " & V_vchcode & " order by SrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                If tRST.State = ObjectStateEnum.adStateOpen Then tRST.Close()
                tRST.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If tRST.State = ObjectStateEnum.adStateOpen Then tRST.Close()
                tRST.Open("Select * from Tran2 where (trantype = 1) and VchCode = " & V_vchcode & " order by SrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                If RST13.State = ObjectStateEnum.adStateOpen Then RST13.Close()
                RST13.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST13.State = ObjectStateEnum.adStateOpen Then RST13.Close()
                ' RST13 holds this voucher's Tran1 row. Its VChno, V1, SeriesCode, Dated and V3
                ' fields feed the narration, party, voucher type, number and dates written below.
                RST13.Open("Select * from Tran1 where  [VchCode] = " & V_vchcode, BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                If cRST2.State = ObjectStateEnum.adStateOpen Then cRST2.Close()
                cRST2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If cRST2.State = ObjectStateEnum.adStateOpen Then cRST2.Close()
                ' cRST2 supplies Narration1. Whether it has a row decides which of the two
                ' NARRATION forms is written.
                cRST2.Open("Select * from VchTransport where VchCode = " & V_vchcode, BusyConn, adOpenDynamic, adLockBatchOptimistic)
                ' Print adds no line break, so each voucher is written as one continuous run of
                ' tags. The caller must have opened fileNumber2 and writes whatever wraps the
                ' TALLYMESSAGE blocks. Each pass of the loop writes exactly one
                ' TALLYMESSAGE/VOUCHER pair, and both are closed at the end of the loop body.
                Print(fileNumber2, "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">")
                ' REMOTEID and GUID are built from the same fixed prefix, the voucher date as
                ' eight digits and the voucher code. Exporting the same voucher again therefore
                ' gives the same identifier; for voucher code 42 the suffix is the eight date
                ' digits followed by "42". VCHKEY is the same for every voucher.
                Print(fileNumber2, "<VOUCHER REMOTEID=""de623080-fc75-4b74-905f-88845fe78909-0" & Format(RST3.Fields("Dated").Value, "yyyyMMdd") & RST3.Fields("Vchcode").Value & """ VCHKEY=""de623080-fc75-4b74-905f-88845fe78909-0000a301:00000018"" VCHTYPE=""Purchase"" ACTION=""Create"" OBJVIEW=""Invoice Voucher View"">")
                ' An OLDAUDITENTRYIDS list holding only -1 opens the voucher, and it also opens
                ' every ledger entry and accounting allocation written below.
                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                ' DATE, GUID and REMOTEID all format RST3's Dated as a four-digit year, two-digit
                ' month and two-digit day, so the three tags always agree for one voucher.
                Print(fileNumber2, "<DATE>" & Format(RST3.Fields("Dated").Value, "yyyyMMdd") & "</DATE>")
                Print(fileNumber2, "<GUID>de623080-fc75-4b74-905f-88845fe78909-0" & Format(RST3.Fields("Dated").Value, "yyyyMMdd") & RST3.Fields("Vchcode").Value & "</GUID>")
                Dim State_Name As String
                ' In VB a Dim inside a loop without an initializer keeps its value from the
                ' previous pass. This reset stops a failed lookup below from writing the last
                ' voucher's state.
                State_Name = ""
                If RST10.State = ObjectStateEnum.adStateOpen Then RST10.Close()
                RST10.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' RST11 is closed here before it is reused further down for the Tran1 and Master1
                ' reads.
                If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                ' The state is the name of the master record referenced by V10 of the party's
                ' master row, the party being V1 of this voucher's Tran1 row. An empty result
                ' writes an empty STATENAME.
                RST10.Open("select name from master1 where code = (select V10 from master1 as M1 where m1.Code = (select V1  from tran1 where vchcode = " & V_vchcode & "))", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                ' Only the Name of the first returned row is used.
                If RST10.RecordCount > 0 Then
                    State_Name = RST10.Fields("Name").Value
                Else
                    State_Name = ""
                End If
                ' Only a non-empty name is passed through V_StateName.
                If Len((State_Name)) > 0 Then
                    ' V_StateName turns the stored master name into the text written here and in
                    ' the later unguarded PLACEOFSUPPLY.
                    State_Name = V_StateName((State_Name))
                End If

                Print(fileNumber2, "<STATENAME>" & State_Name & "</STATENAME>")
                V_BillNo = V_BillNo & "," & V_vchcode
                ' The narration text is taken from VchTransport only when a row exists for the
                ' voucher. Ampersands become spaces because the text is written into the XML
                ' unescaped, and Chr(13) & Chr(10) puts that text on its own line.
                If cRST2.RecordCount > 0 Then
                    ' A Bill No. of "   45" gives "Being Bill No.45", then a line break and the
                    ' narration. A null Narration1 cannot be converted to String, so the whole
                    ' statement is skipped and that voucher gets no NARRATION tag.
                    Print(fileNumber2, "<NARRATION>" & "Being Bill No." & LTrim(RST13.Fields("VChno").Value) & Chr(13) & Chr(10) & Replace(Replace(cRST2.Fields("Narration1").Value, "&", " "), "", "") & "</NARRATION>")
                Else
                    ' With no transport row, the narration is just "Being Bill No." followed by
                    ' the trimmed voucher number.
                    Print(fileNumber2, "<NARRATION>" & "Being Bill No." & LTrim(RST13.Fields("VChno").Value) & "</NARRATION>")
                End If
                ' These nine variables are cleared for each voucher because they are set only when
                ' a lookup succeeds. Without the reset, a voucher whose party master is missing
                ' would print the previous party's address lines and pincodes.
                sleCity = "" : sleAdrs = "" : wTDSAdrs = "" : WTDS_PNO = "" : SLE_PNO = "" : slePan = "" : slestino = "" : wTDSPan = "" : V_RefNo = ""
                If RST8.State = ObjectStateEnum.adStateOpen Then RST8.Close()
                RST8.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST8.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                ' vchotherinfo is read using the Tran1 row's Vchcode, which equals V_vchcode for
                ' this voucher.
                RST8.Open("select * from vchotherinfo where  Vchcode = " & RST13.Fields("Vchcode").Value & "", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                If RST8.RecordCount > 0 Then
                    ' V_RefNo was cleared above, so when vchotherinfo has no row it stays empty
                    ' and the fallback below applies.
                    V_RefNo = RST8.Fields("PurchaseBillNo").Value
                End If
                ' REFERENCE uses PurchaseBillNo from vchotherinfo. When that value is missing or
                ' empty, it falls back to the voucher number with leading spaces removed.
                If Len(V_RefNo) = 0 Then
                    V_RefNo = LTrim(RST13.Fields("Vchno").Value)
                End If
                If RST8.State = ObjectStateEnum.adStateOpen Then RST8.Close()
                RST8.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST8.State = ObjectStateEnum.adStateOpen Then RST8.Close()
                ' V1 of the Tran1 row is the party's master code. The same V1 drives the state
                ' lookup above and the party name lookup below.
                RST8.Open("select * from master1 where  code = " & RST13.Fields("V1").Value & "", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                If RST8.RecordCount > 0 Then
                    ' Ampersands, double quotes, apostrophes and angle brackets become spaces
                    ' because values are written into the XML without escaping. The same cleanup
                    ' is applied to party and item names below. All four address variables are
                    ' read from T2.
                    sleAdrs = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(RST8.Fields("T2").Value, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), "", ""), "", "")
                    wTDSAdrs = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(RST8.Fields("T2").Value, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), "", ""), "", "")
                    WTDS_PNO = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(RST8.Fields("T2").Value, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), "", ""), "", "")
                    SLE_PNO = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(RST8.Fields("T2").Value, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), "", ""), "", "")
                    ' T10 is stored as it is, without the character cleanup that the address
                    ' fields receive.
                    slestino = RST8.Fields("T10").Value
                    ' PINCODE and sleCity both take T71, and both are set only when the party
                    ' master row is found.
                    Print(fileNumber2, "<PINCODE>" & RST8.Fields("T71").Value & "</PINCODE>")
                    sleCity = RST8.Fields("T71").Value
                End If
                If RST6.State = ObjectStateEnum.adStateOpen Then RST6.Close()
                RST6.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST6.State = ObjectStateEnum.adStateOpen Then RST6.Close()
                ' BillSettlement is matched on the voucher code, and only its first row is read
                ' below.
                RST6.Open("select * from BillSettlement where  VchCode = " & V_vchcode & " ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                ' The party name, place of supply, GSTIN, mobile and PAN come from the bill
                ' settlement row. Countryname is set to India only inside this block.
                slename = "" : vtStateName = "" : Countryname = "" : vtgstin = "" : vtMobile = "" : vtPanNo = ""
                If RST6.RecordCount > 0 Then
                    ' Apostrophes are dropped here, and the later cleanup turns the remaining
                    ' special characters into spaces. A stored "A'B & C" therefore ends as "AB
                    ' C".
                    slename = Replace(RST6.Fields("PartyName").Value, "'", "")
                    CTN_Name = ""
                    CTN_Name = V_MSCode_Name((RST6.Fields("StateName").Value))
                    vtStateName = ""
                    ' StateName in BillSettlement holds a master code. V_MSCode_Name turns it into
                    ' a name, and V_StateName below converts that name into the output form.
                    vtStateName = V_MSCode_Name((RST6.Fields("StateName").Value))
                    Countryname = "India"
                    vtgstin = RST6.Fields("Gsttin").Value
                    vtMobile = RST6.Fields("MobileNo").Value
                    vtPanNo = RST6.Fields("ITPAN").Value
                End If
                If Not IsDBNull(vtStateName) Then
                    If Len(vtStateName) > 0 Then
                        ' As with State_Name, V_StateName is applied only to a non-empty
                        ' settlement state.
                        vtStateName = V_StateName(vtStateName)
                    End If
                End If
                slename = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(slename, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), "", ""), "", "")
                ' Countryname is set only when a settlement row exists, so COUNTRYOFRESIDENCE
                ' appears only for those vouchers.
                If Len(Countryname) > 0 Then
                    Print(fileNumber2, "<COUNTRYOFRESIDENCE>" & Countryname & "</COUNTRYOFRESIDENCE>")
                End If
                ' PARTYGSTIN and CMPGSTIN both carry T10 from the party master.
                If Len(slestino) > 0 Then
                    ' The tags from here down to the address list are written only for non-empty
                    ' values. A tag that must always appear needs its own unconditional Print.
                    Print(fileNumber2, "<PARTYGSTIN>" & slestino & "</PARTYGSTIN>")
                End If
                ' This PLACEOFSUPPLY comes from the settlement's state. The one written after the
                ' party tags comes from the party master's state, so a voucher can carry two
                ' PLACEOFSUPPLY tags with different values.
                If Len(vtStateName) > 0 Then
                    Print(fileNumber2, "<PLACEOFSUPPLY>" & vtStateName & "</PLACEOFSUPPLY>")
                End If
                If Len(slestino) > 0 Then
                    Print(fileNumber2, "<CMPGSTIN>" & slestino & "</CMPGSTIN>")
                End If
                If Len(slename) > 0 Then
                    ' CONSIGNEEMAILINGNAME and the first BASICBUYERNAME use the settlement party
                    ' name. PARTYNAME and the second BASICBUYERNAME use the ledger name taken from
                    ' the party master.
                    Print(fileNumber2, "<CONSIGNEEMAILINGNAME>" & Replace(Replace(slename, "&", " "), "", "") & "</CONSIGNEEMAILINGNAME>")
                End If
                ' CONSIGNEESTATENAME and CMPGSTSTATE both repeat vtStateName, the settlement state
                ' after V_StateName.
                If Len(vtStateName) > 0 Then
                    Print(fileNumber2, "<CONSIGNEESTATENAME>" & vtStateName & "</CONSIGNEESTATENAME>")
                End If
                If Len(vtStateName) > 0 Then
                    Print(fileNumber2, "<CMPGSTSTATE>" & vtStateName & "</CMPGSTSTATE>")
                End If
                If Len(slename) > 0 Then
                    Print(fileNumber2, "<BASICBUYERNAME>" & Replace(Replace(slename, "&", " "), "", "") & "</BASICBUYERNAME>")
                End If
                If Len(sleCity) > 0 Then
                    ' Both pincode tags carry sleCity, which holds T71, the same value already
                    ' written as PINCODE.
                    Print(fileNumber2, "<CONSIGNEESTATEPINCODE>" & sleCity & "</CONSIGNEESTATEPINCODE>")
                End If
                If Len(sleCity) > 0 Then
                    Print(fileNumber2, "<PARTYPINCODE>" & sleCity & "</PARTYPINCODE>")
                End If
                ' All four address variables hold T2, so a non-empty T2 produces four identical
                ' ADDRESS lines. A T2 of "X, Y" gives four lines reading "X Y". An empty or null
                ' T2 leaves the list empty.
                Print(fileNumber2, "<ADDRESS.LIST TYPE=""String"">")
                ' Address lines also lose commas, and here ampersands are removed rather than
                ' replaced with spaces.
                If Len(sleAdrs) > 0 Then
                    Print(fileNumber2, "<ADDRESS>" & Replace(Replace(sleAdrs, "&", ""), ",", "") & "</ADDRESS>")
                End If
                If Len(wTDSAdrs) > 0 Then
                    Print(fileNumber2, "<ADDRESS>" & Replace(Replace(wTDSAdrs, "&", ""), ",", "") & "</ADDRESS>")
                End If
                If Len(WTDS_PNO) > 0 Then
                    Print(fileNumber2, "<ADDRESS>" & Replace(Replace(WTDS_PNO, "&", ""), ",", "") & "</ADDRESS>")
                End If
                If Len(SLE_PNO) > 0 Then
                    Print(fileNumber2, "<ADDRESS>" & Replace(Replace(SLE_PNO, "&", ""), ",", "") & "</ADDRESS>")
                End If
                Print(fileNumber2, "</ADDRESS.LIST>")
                CTN_Name = ""
                ' The party name is looked up again from V1 rather than taken from the settlement,
                ' and the replacements are then applied to it.
                CTN_Name = V_MSCode_Name((RST13.Fields("V1").Value))
                CTN_Name = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), "", ""), "", "")
                ' In party names Ø and ± become spaces; in item names further down they are
                ' removed outright.
                CTN_Name = Replace(Replace(CTN_Name, "Ø", " "), "±", " ")
                CTN_Series = ""
                ' VOUCHERTYPENAME is the master name for the Tran1 row's SeriesCode, written
                ' without cleanup.
                CTN_Series = V_MSCode_Name((RST13.Fields("SeriesCode").Value))
                ' Applying the same replacements again changes nothing, because those characters
                ' were already replaced. PARTYNAME, PARTYLEDGERNAME, BASICBASEPARTYNAME and the
                ' second BASICBUYERNAME therefore carry identical text.
                Print(fileNumber2, "<PARTYNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") & "</PARTYNAME>")
                Print(fileNumber2, "<VOUCHERTYPENAME>" & CTN_Series & "</VOUCHERTYPENAME>")
                ' VOUCHERNUMBER is the Tran1 VChno with leading spaces removed. The same trimmed
                ' value appears in NARRATION and serves as the REFERENCE fallback.
                Print(fileNumber2, "<VOUCHERNUMBER>" & LTrim(RST13.Fields("Vchno").Value) & "</VOUCHERNUMBER>")
                ' The LTrim here only affects a PurchaseBillNo with leading spaces, because the
                ' fallback value was already trimmed.
                Print(fileNumber2, "<REFERENCE>" & LTrim(V_RefNo) & "</REFERENCE>")
                Print(fileNumber2, "<PARTYLEDGERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") & "</PARTYLEDGERNAME>")
                Print(fileNumber2, "<BASICBASEPARTYNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") & "</BASICBASEPARTYNAME>")
                ' CSTFORMISSUETYPE and CSTFORMRECVTYPE are written as empty elements. The leading
                ' spaces before the first one go into the stream as whitespace between tags.
                Print(fileNumber2, "       <CSTFORMISSUETYPE/>")
                Print(fileNumber2, "<CSTFORMRECVTYPE/>")
                Print(fileNumber2, "<FBTPAYMENTTYPE>Default</FBTPAYMENTTYPE>")
                Print(fileNumber2, "<PERSISTEDVIEW>Invoice Voucher View</PERSISTEDVIEW>")
                ' Unlike the first PLACEOFSUPPLY, this one has no length test, so it is written
                ' even when State_Name is empty.
                Print(fileNumber2, "<PLACEOFSUPPLY>" & State_Name & "</PLACEOFSUPPLY>")
                Print(fileNumber2, "<BASICBUYERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") & "</BASICBUYERNAME>")
                ' The time of day in both date-time tags is fixed text; only the date part comes
                ' from the voucher.
                Print(fileNumber2, "<BASICDATETIMEOFINVOICE>" & Format(RST13.Fields("Dated").Value, "yyyyMMdd") & " at 11:26</BASICDATETIMEOFINVOICE>")
                ' ADO field names are not case sensitive, so "dated" reads the same Dated field as
                ' the line above.
                Print(fileNumber2, "<BASICDATETIMEOFREMOVAL>" & Format(RST13.Fields("dated").Value, "yyyyMMdd") & " at 11:26</BASICDATETIMEOFREMOVAL>")
                ' From here to VOUCHERKEY the header is fixed text, apart from EFFECTIVEDATE,
                ' which repeats the voucher date. Every voucher gets the same flags, and only
                ' ISINVOICE and ISEXCISEMANUFACTURERON are Yes.
                Print(fileNumber2, "<VCHGSTCLASS/>")
                Print(fileNumber2, "<DIFFACTUALQTY>No</DIFFACTUALQTY>")
                Print(fileNumber2, "<AUDITED>No</AUDITED>")
                Print(fileNumber2, "<FORJOBCOSTING>No</FORJOBCOSTING>")
                Print(fileNumber2, "<ISOPTIONAL>No</ISOPTIONAL>")
                Print(fileNumber2, "<EFFECTIVEDATE>" & Format(RST13.Fields("dated").Value, "yyyyMMdd") & "</EFFECTIVEDATE>")
                Print(fileNumber2, "<ISFORJOBWORKIN>No</ISFORJOBWORKIN>")
                Print(fileNumber2, "<ALLOWCONSUMPTION>No</ALLOWCONSUMPTION>")
                Print(fileNumber2, "<USEFORINTEREST>No</USEFORINTEREST>")
                Print(fileNumber2, "<USEFORGAINLOSS>No</USEFORGAINLOSS>")
                Print(fileNumber2, "<USEFORGODOWNTRANSFER>No</USEFORGODOWNTRANSFER>")
                Print(fileNumber2, "<USEFORCOMPOUND>No</USEFORCOMPOUND>")
                Print(fileNumber2, "<EXCISEOPENING>No</EXCISEOPENING>")
                Print(fileNumber2, "<USEFORFINALPRODUCTION>No</USEFORFINALPRODUCTION>")
                Print(fileNumber2, "<ISCANCELLED>No</ISCANCELLED>")
                Print(fileNumber2, "<HASCASHFLOW>No</HASCASHFLOW>")
                Print(fileNumber2, "<ISPOSTDATED>No</ISPOSTDATED>")
                Print(fileNumber2, "<USETRACKINGNUMBER>No</USETRACKINGNUMBER>")
                Print(fileNumber2, "<ISINVOICE>Yes</ISINVOICE>")
                Print(fileNumber2, " <MFGJOURNAL>No</MFGJOURNAL>")
                Print(fileNumber2, "<HASDISCOUNTS>No</HASDISCOUNTS>")
                Print(fileNumber2, "<ASPAYSLIP>No</ASPAYSLIP>")
                Print(fileNumber2, "<ISCOSTCENTRE>No</ISCOSTCENTRE>")
                Print(fileNumber2, "<ISSTXNONREALIZEDVCH>No</ISSTXNONREALIZEDVCH>")
                Print(fileNumber2, "<ISEXCISEMANUFACTURERON>Yes</ISEXCISEMANUFACTURERON>")
                Print(fileNumber2, "<ISBLANKCHEQUE>No</ISBLANKCHEQUE>")
                Print(fileNumber2, "<ISDELETED>No</ISDELETED>")
                Print(fileNumber2, "<ASORIGINAL>No</ASORIGINAL>")
                Print(fileNumber2, "<VCHISFROMSYNC>No</VCHISFROMSYNC>")
                ' MASTERID and VOUCHERKEY are constant text, so every voucher in the file carries
                ' the same two values.
                Print(fileNumber2, "<MASTERID> 180159</MASTERID>")
                Print(fileNumber2, "<VOUCHERKEY>178838143238152</VOUCHERKEY>")
                ' Entries are written in this order: party ledger, tax ledgers, expense ledgers,
                ' then stock items. Each LEDGERENTRIES.LIST opened here must be closed before the
                ' next one opens, because the tags go out as a flat stream.
                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")

                ' The ledger name is rebuilt from V1 with the same lookup and replacements as
                ' PARTYNAME, so this LEDGERNAME matches the party tags above.
                CTN_Name = ""
                CTN_Name = V_MSCode_Name((RST13.Fields("V1").Value))
                CTN_Series = ""
                CTN_Series = ""
                CTN_Name = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), "", ""), "", "")
                CTN_Name = Replace(Replace(CTN_Name, "Ø", " "), "±", " ")
                Print(fileNumber2, "<LEDGERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") & "</LEDGERNAME>")
                Print(fileNumber2, "<GSTCLASS/>")
                Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                Print(fileNumber2, "<ISPARTYLEDGER>Yes</ISPARTYLEDGER>")
                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                If RST9A.State = ObjectStateEnum.adStateOpen Then RST9A.Close()
                ' The party line is the only ledger entry written with ISDEEMEDPOSITIVE No and an
                ' unnegated amount. The tax and stock lines after it carry negated amounts with
                ' Yes, and expense lines follow the sign of V3. FormatNumber uses the machine's
                ' regional settings, so digit grouping and the decimal mark in every AMOUNT depend
                ' on where the export runs; 1234.5 may come out as 1,234.50.
                Print(fileNumber2, "<AMOUNT>" & FormatNumber((CDbl(RST13.Fields("Amount").Value) + tds_amt), 2) & "</AMOUNT>")
                ' Bill references are the MasterOpening rows with master type 0 at item SrNo 0,
                ' and rows with an empty No are skipped. Each allocation amount is negated, so a
                ' stored 500 is written as -500.
                RST9A.Open("Select * from MasterOpening where mastertype = 0 and VchCode = " & V_vchcode & " and ItemSrno = 0  ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                If RST9A.RecordCount > 0 Then
                    Do While Not RST9A.EOF
                        ' Because of LTrim, a No made only of spaces counts as empty and its row
                        ' writes nothing.
                        If Len(LTrim(RST9A.Fields("No").Value)) > 0 Then

                            ' Each written allocation opens with empty service-tax and
                            ' bank-allocation lists, so these repeat once per bill reference.
                            Print(fileNumber2, "<SERVICETAXDETAILS.LIST></SERVICETAXDETAILS.LIST>")
                            Print(fileNumber2, "<BANKALLOCATIONS.LIST></BANKALLOCATIONS.LIST>")
                            Print(fileNumber2, "<BILLALLOCATIONS.LIST>")
                            ' Name carries Refno trimmed on both sides, while the skip test looks
                            ' at the No column.
                            Print(fileNumber2, "<Name>" & Trim(RST9A.Fields("Refno").Value) & "</Name>")
                            ' New Ref. and Advance both map to New Ref, and Adj. Ref. maps to Agst
                            ' Ref. Any other method writes the allocation with no BILLTYPE.
                            If RST9A.Fields("Method").Value = "New Ref." Then
                                Print(fileNumber2, "<BILLTYPE>New Ref</BILLTYPE>")
                            ElseIf RST9A.Fields("Method").Value = "Adj. Ref." Then
                                Print(fileNumber2, "<BILLTYPE>Agst Ref</BILLTYPE>")
                            ElseIf RST9A.Fields("Method").Value = "Advance" Then
                                Print(fileNumber2, "<BILLTYPE>New Ref</BILLTYPE>")
                            End If
                            Print(fileNumber2, "<TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>")
                            ' This amount does not go through FormatNumber, so it uses the default
                            ' number form with no grouping or fixed decimals. A stored 1500.5 is
                            ' written as -1500.5.
                            Print(fileNumber2, "<AMOUNT>" & RST9A.Fields("Amount").Value * -1 & "</AMOUNT>")
                            Print(fileNumber2, "<INTERESTCOLLECTION.LIST> </INTERESTCOLLECTION.LIST>")
                            Print(fileNumber2, "<STBILLCATEGORIES.LIST> </STBILLCATEGORIES.LIST>")
                            Print(fileNumber2, "</BILLALLOCATIONS.LIST>  ")
                        End If
                        RST9A.MoveNext()
                    Loop
                End If
                ' Bill allocations sit inside the party entry, so this closing tag must come after
                ' the allocation loop.
                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                ActlBilledQty = 0
                nm = ""
                CTN_Name = ""
                CTN_Series = ""
                CTN_Series = ""
                If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                RST11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                RST11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                ' Tran1 is read again only to get V3, the account whose name selects the tax
                ' layout below.
                RST11.Open("select * from tran1 where  VchCode = " & V_vchcode & "  ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                ' nm holds the name of the account in Tran1's V3, and it selects both the
                ' tax-total source and the tax ledger lines below.
                If RST11.RecordCount > 0 Then
                    Party_Ac = RST11.Fields("V3").Value
                    CTN_Name = ""
                    CTN_Name = V_MSCode_Name((RST11.Fields("V3").Value))
                    nm = CTN_Name
                End If
                If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                RST11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                RST11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                ' IGST_PER is reset to 0 for each voucher. It becomes 1 only when B5 of the V3
                ' account's master row is 0.
                IGST_PER = 0
                RST11.Open("select * from master1 where  code = " & Party_Ac & "  ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                If RST11.RecordCount > 0 Then
                    Party_Rate = RST11.Fields("B5").Value
                    If RST11.Fields("b5").Value = 0 Then
                        IGST_PER = 1
                    End If
                End If
                If RST12.State = ObjectStateEnum.adStateOpen Then RST12.Close()
                RST12.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST12.State = ObjectStateEnum.adStateOpen Then RST12.Close()
                RST12.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST12.State = ObjectStateEnum.adStateOpen Then RST12.Close()

                ' For these six tax-type names the totals come from GSTSummary. Any other name
                ' sums the per-item columns of Tran2 instead, and there the surcharge total is
                ' always 0. Neither query has a GROUP BY, so each returns a single row and the
                ' loop below runs once.
                If nm = "L/GST-ItemWise" Or nm = "I/GST-ItemWise" Or nm = "Central-ItemWise" Or nm = "Local-18%" Or nm = "Local-28%" Or nm = "Local-12%" Then
                    ' All five totals are sums over this voucher's GSTSummary rows. When there are
                    ' no rows, each total is null.
                    RST12.Open("Select sum(Sgstamt * 1) as sgstTotal,sum(Cgstamt * 1) as CgstTotal,sum(IGSTAmt * 1) as IGSTTotal,sum(AcessAmt) as CessTotal,sum(SurchargeAmt) as VSurchamt from GSTSummary where  VchCode = " & V_vchcode & " ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                Else
                    ' In this branch, V139, V140, V142 and V138 of the item rows are summed as
                    ' SGST, CGST, cess and IGST.
                    RST12.Open("Select sum(V139) as sgstTotal,sum(V140) as CgstTotal,sum(V142) as CessTotal,sum(V138 * 1) as IGSTTotal,sum(0) as VSurchamt from Tran2 where (trantype = 1) and VchCode = " & V_vchcode & " ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                End If
                ' An aggregate with no GROUP BY always returns one row. The tax lines therefore
                ' depend on the totals, not on whether any source rows existed.
                If Not RST12.BOF Then RST12.MoveFirst()
                Do While Not RST12.EOF
                    CTN_Name = ""
                    CTN_Name = V_MSCode_Name((RST13.Fields("V3").Value))
                    CTN_Series = ""
                    ' CTN_Series is cleared just above, so its comparison here always holds and
                    ' the branch depends only on sgstTotal and nm. With SGST present, the other
                    ' names get CGST INPUT and SGST INPUT lines plus the optional cess lines. The
                    ' two interstate ItemWise names get a single IGST INPUT line instead.
                    If CDbl(RST12.Fields("sgstTotal").Value) > 0 And CTN_Series <> "I/GST-TaxIncl." Then
                        If nm <> "Central-ItemWise" Then
                            If nm <> "I/GST-ItemWise" Then
                                ActlBilledQty = 1
                                ' CGST is written before SGST, each in its own LEDGERENTRIES.LIST.
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>CGST INPUT</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                ' On the CGST and SGST lines, PREVINVTOTALNUM is the fixed text "
                                ' 10", while the cess and added-cess lines in this branch compute
                                ' it.
                                Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                                ' A CgstTotal of 90 writes -90.00 in both AMOUNT and VATEXPAMOUNT.
                                ' SGST is handled the same way below.
                                Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST12.Fields("CgstTotal").Value) * -1), 2) & "</AMOUNT>")
                                Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(((RST12.Fields("CgstTotal").Value) * -1), 2) & "</VATEXPAMOUNT>")
                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>SGST INPUT</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                                Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST12.Fields("sgstTotal").Value) * -1), 2) & "</AMOUNT>")
                                Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(((RST12.Fields("sgstTotal").Value) * -1), 2) & "</VATEXPAMOUNT>")
                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                                ' Cess and added cess each get a line only when their total is
                                ' positive. A zero total writes nothing.
                                If RST12.Fields("CessTotal").Value > 0 Then
                                    Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                    Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                    Print(fileNumber2, "<LEDGERNAME>Cess</LEDGERNAME>")
                                    Print(fileNumber2, "<GSTCLASS/>")
                                    Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                    Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                    Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                    Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                    ' In this branch, PREVINVTOTALNUM is the negated cess total
                                    ' formatted with V_TXTDecimal decimal places.
                                    Print(fileNumber2, "<PREVINVTOTALNUM>" & FormatNumber(RST12.Fields("CessTotal").Value * -1, V_TXTDecimal) & "</PREVINVTOTALNUM>")
                                    Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST12.Fields("CessTotal").Value) * -1), 2) & "</AMOUNT>")
                                    Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(((RST12.Fields("CessTotal").Value) * -1), 2) & "</VATEXPAMOUNT>")
                                    Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                                End If
                                If RST12.Fields("VSurchamt").Value > 0 Then
                                    Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                    Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                    Print(fileNumber2, "<LEDGERNAME>Add. Cess on GST Input</LEDGERNAME>")
                                    Print(fileNumber2, "<GSTCLASS/>")
                                    Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                    Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                    Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                    Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<PREVINVTOTALNUM>" & FormatNumber(RST12.Fields("VSurchamt").Value * -1, V_TXTDecimal) & "</PREVINVTOTALNUM>")
                                    Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST12.Fields("VSurchamt").Value) * -1), 2) & "</AMOUNT>")
                                    Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(((RST12.Fields("VSurchamt").Value) * -1), 2) & "</VATEXPAMOUNT>")
                                    Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                                End If
                            ElseIf nm = "I/GST-ItemWise" Then
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>IGST INPUT</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                                Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST12.Fields("sgstTotal").Value) * -1), 2) & "</AMOUNT>")
                                Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(((RST12.Fields("sgstTotal").Value) * -1), 2) & "</VATEXPAMOUNT>")
                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            End If
                        ElseIf nm = "Central-ItemWise" Then
                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            Print(fileNumber2, "<LEDGERNAME>IGST INPUT</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                            Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST12.Fields("sgstTotal").Value) * -1), 2) & "</AMOUNT>")
                            Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(((RST12.Fields("sgstTotal").Value) * -1), 2) & "</VATEXPAMOUNT>")
                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                        End If
                    ElseIf RST12.Fields("IGSTTotal").Value > 0 Then
                        Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                        Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                        Print(fileNumber2, "<LEDGERNAME>IGST INPUT</LEDGERNAME>")
                        Print(fileNumber2, "<GSTCLASS/>")
                        Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                        Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                        Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                        Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                        Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST12.Fields("IGSTTotal").Value) * -1), 2) & "</AMOUNT>")
                        Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(((RST12.Fields("IGSTTotal").Value) * -1), 2) & "</VATEXPAMOUNT>")
                        Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                        If RST12.Fields("CessTotal").Value > 0 Then
                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            Print(fileNumber2, "<LEDGERNAME>Cess</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                            ' In the IGST branch, the cess line's PREVINVTOTALNUM is the fixed "
                            ' 10", while the added-cess line below computes it from VSurchamt.
                            Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                            Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST12.Fields("CessTotal").Value) * -1), 2) & "</AMOUNT>")
                            Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(((RST12.Fields("CessTotal").Value) * -1), 2) & "</VATEXPAMOUNT>")
                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                        End If
                        If RST12.Fields("VSurchamt").Value > 0 Then
                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            Print(fileNumber2, "<LEDGERNAME>Add. Cess on GST Input</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<PREVINVTOTALNUM>" & FormatNumber(RST12.Fields("VSurchamt").Value * -1, V_TXTDecimal) & "</PREVINVTOTALNUM>")
                            Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST12.Fields("VSurchamt").Value) * -1), 2) & "</AMOUNT>")
                            Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(((RST12.Fields("VSurchamt").Value) * -1), 2) & "</VATEXPAMOUNT>")
                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                        End If
                    End If
                    ' There is only the one aggregate row, so this MoveNext ends the tax loop.
                    RST12.MoveNext()
                Loop
                ' RST13 held the Tran1 header row that supplies the party, voucher number and
                ' dates. Every read of those fields must come before this line, because RST13 is
                ' replaced here by the expense-line query.
                RST13 = New ADODB.Recordset
                If RST13.State = ObjectStateEnum.adStateOpen Then RST13.Close()
                RST13.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' Expense and charge lines are the Trantype 2 rows with a non-zero V26. The ledger
                ' name comes from the first Master1 record whose Code equals MasterCode1.
                RST13.Open("Select MasterCode1,(Select Top 1 Name From Master1  Where Code=MasterCode1) as BsName,V3  From Tran2 Where Trantype =2  and V26<>0 and VchCode=" & V_vchcode, BusyConn, adOpenDynamic, adLockBatchOptimistic)
                ' An empty result writes no expense lines. Every row that exists is written by the
                ' Else branch.
                If RST13.RecordCount = 0 Then
                Else
                    Do While Not RST13.EOF
                        ' AMOUNT is always -V3, and the deemed-positive flag follows its sign. V3
                        ' = 50 gives AMOUNT -50.00 with ISDEEMEDPOSITIVE Yes, while V3 = -20 gives
                        ' 20.00 with No. VATEXPAMOUNT keeps V3's own sign.
                        If RST13.Fields("V3").Value < 0 Then
                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            ' BsName is written as stored, without the character cleanup applied
                            ' to party and item names.
                            Print(fileNumber2, "<LEDGERNAME>" & RST13.Fields("BsName").Value & "</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                            Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST13.Fields("v3").Value) * -1), 2) & "</AMOUNT>")
                            Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(RST13.Fields("v3").Value, 2) & "</VATEXPAMOUNT>")
                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                        Else

                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            Print(fileNumber2, "<LEDGERNAME>" & RST13.Fields("BsName").Value & "</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                            Print(fileNumber2, "<AMOUNT>" & FormatNumber(((RST13.Fields("v3").Value) * -1), 2) & "</AMOUNT>")
                            Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(RST13.Fields("v3").Value, 2) & "</VATEXPAMOUNT>")
                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                        End If
                        RST13.MoveNext()
                    Loop
                End If
                nm = ""
                CTN_Name = ""
                CTN_Series = ""
                CTN_Series = ""
                If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                RST11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                RST11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                ' Tran1 is read a third time, and here nm takes V2 as stored, with no name lookup.
                RST11.Open("select * from tran1 where  VchCode = " & V_vchcode & " ", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                If RST11.RecordCount > 0 Then
                    CTN_Name = ""
                    CTN_Name = RST11.Fields("V2").Value
                    nm = CTN_Name
                End If
                If RST12.State = ObjectStateEnum.adStateOpen Then RST12.Close()
                RST12.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST12.State = ObjectStateEnum.adStateOpen Then RST12.Close()
                RST12.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RST12.State = ObjectStateEnum.adStateOpen Then RST12.Close()

                ' Stock lines are the Trantype 1 rows with a non-zero V3, in SrNo order, so
                ' zero-value lines are left out of the inventory entries.
                RST12.Open("Select  * ,(select T5 from master1 where master1.Code = Tran2.mastercode1 and Mastertype = 6) as VHSNCODE  from Tran2 where  VchCode = " & V_vchcode & " and Trantype = 1 " & _
                    " and V3 <> 0  order by srno", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                ' VHSNCODE is T5 of the item's master row only when that row has Mastertype 6. For
                ' any other row it is null.
                If Not RST12.BOF Then RST12.MoveFirst()
                Do While Not RST12.EOF
                    ' The reset makes a zero-quantity line write a rate of 0 instead of the
                    ' previous line's rate.
                    SpApldRate = 0
                    ' The unit rate is the line value less V46, divided by the quantity. For
                    ' example, V3 = 1180, V46 = 180 and V1 = 10 give 100, which is printed as -100
                    ' in RATE. A zero quantity leaves the rate at 0 instead of dividing by zero.
                    If Not CDbl(RST12.Fields("V1").Value) = 0 Then SpApldRate = (CDbl(RST12.Fields("V3").Value) - CDbl(RST12.Fields("V46").Value)) / CDbl(RST12.Fields("V1").Value) * 1

                    ' Resetting to 0 lets the fallback below apply when the summary has no row,
                    ' instead of reusing the previous line's taxable amount.
                    V_TXBL_Amount = 0
                    If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                    RST11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()
                    RST11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    If RST11.State = ObjectStateEnum.adStateOpen Then RST11.Close()

                    ' The checkbox picks the item-wise summary table: the GST table when
                    ' unchecked, the VAT table when checked. Both are matched on voucher code and
                    ' the item's SrNo.
                    If Not VatEnable.Checked Then
                        ' The item's SrNo links it to its summary row, and TaxableAmt of the first
                        ' matching row is used.
                        RST11.Open("select * from VchGSTSumItemWise where  VchCode = " & V_vchcode & " and itemsrno = " & RST12.Fields("Srno").Value & "", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                    ElseIf VatEnable.Checked Then
                        RST11.Open("select * from VchVATSumItemWise where  VchCode = " & V_vchcode & " and itemsrno = " & RST12.Fields("Srno").Value & "", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                    End If

                    If RST11.RecordCount > 0 Then
                        ' A TaxableAmt of 1000 on a line with V3 of 1180 makes the TaxIncl layout
                        ' write -1,000.00 rather than -1,180.00.
                        V_TXBL_Amount = RST11.Fields("TaxableAmt").Value
                    End If
                    ' The line value V3 becomes the taxable amount when the item-wise summary has
                    ' no row for this SrNo or its TaxableAmt is 0.
                    If V_TXBL_Amount = 0 Then V_TXBL_Amount = RST12.Fields("V3").Value
                    CTN_Name = ""
                    ' V81 gives the tax-type name that selects the layout below. V137 gives the
                    ' unit name appended to rate and quantity. MasterCode1 gives the stock item
                    ' name.
                    CTN_Name = V_MSCode_Name((RST12.Fields("V81").Value))
                    ' The unit name CTN_Name2 is written without cleanup into RATE, the quantities
                    ' and INCLVATRATE.
                    CTN_Name2 = "" : CTN_Name2 = V_MSCode_Name((RST12.Fields("V137").Value))
                    CTN_Series = "" : CTN_Series = V_MSCode_Name((RST12.Fields("MasterCode1").Value))
                    CTN_Name = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), "", ""), "", "")
                    ' STOCKITEMNAME also trims the cleaned name, so spaces left at either end by
                    ' replaced characters are dropped.
                    CTN_Series = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Series, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), "", ""), "", "")
                    CTN_Series = Replace(Replace(CTN_Series, "Ø", ""), "±", "")
                    ' There are three item layouts. The two TaxIncl names use the taxable amount
                    ' and an unformatted quantity. The two 18% names use V5 as the amount and a
                    ' two-decimal quantity. Every other name uses V3 as the amount and V2 as the
                    ' rate.
                    If CTN_Name = "L/GST-TaxIncl." Or CTN_Name = "I/GST-TaxIncl." Or CTN_Name = "I/GST-18%" Or CTN_Name = "L/GST-18%" Then
                        If CTN_Name = "L/GST-TaxIncl." Or CTN_Name = "I/GST-TaxIncl." Then

                            Print(fileNumber2, "<ALLINVENTORYENTRIES.LIST>")
                            Print(fileNumber2, "<STOCKITEMNAME>" & Trim(Replace(Replace(Replace(Replace(Replace(CTN_Series, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ")) & "</STOCKITEMNAME>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISAUTONEGATE>No</ISAUTONEGATE>")
                            Print(fileNumber2, "<ISCUSTOMSCLEARANCE>No</ISCUSTOMSCLEARANCE>")
                            Print(fileNumber2, "<ISTRACKCOMPONENT>No</ISTRACKCOMPONENT>")
                            Print(fileNumber2, "<ISTRACKPRODUCTION>No</ISTRACKPRODUCTION>")
                            Print(fileNumber2, "<ISPRIMARYITEM>No</ISPRIMARYITEM>")
                            Print(fileNumber2, "<ISSCRAP>No</ISSCRAP>")
                            ' RATE is the negated unit rate followed by a slash and the unit name,
                            ' for example -100/Nos for a unit named Nos. INCLVATRATE uses V2 in
                            ' the same form.
                            Print(fileNumber2, "<RATE>" & SpApldRate * -1 & "/" & CTN_Name2 & "</RATE>")
                            ' The same negated taxable amount is written in the entry, the batch
                            ' allocation and the accounting allocation. A taxable amount of 1000
                            ' gives -1,000.00 in each.
                            Print(fileNumber2, "<AMOUNT>" & FormatNumber((V_TXBL_Amount * -1), 2) & "</AMOUNT>")
                            ' Quantities in this layout are V1 as stored, without FormatNumber.
                            ' The other two layouts round them to two decimals.
                            Print(fileNumber2, "<ACTUALQTY> " & (RST12.Fields("V1").Value * 1) & " " & CTN_Name2 & "</ACTUALQTY>")
                            Print(fileNumber2, "<BILLEDQTY> " & (RST12.Fields("V1").Value * 1) & " " & CTN_Name2 & "</BILLEDQTY>")
                            ' INCLVATRATE is V2 without negation, so a V2 of 118 gives 118/Nos.
                            Print(fileNumber2, "<INCLVATRATE>" & RST12.Fields("V2").Value & "/" & CTN_Name2 & "</INCLVATRATE>")
                            ' The batch allocation repeats the entry's amount and quantities under
                            ' fixed godown and batch names.
                            Print(fileNumber2, "<BATCHALLOCATIONS.LIST>")
                            Print(fileNumber2, "<GODOWNNAME>Main Location</GODOWNNAME>")
                            Print(fileNumber2, "<BATCHNAME>Primary Batch</BATCHNAME>")
                            Print(fileNumber2, "<INDENTNO/>")
                            Print(fileNumber2, "<ORDERNO/>")
                            Print(fileNumber2, "<TRACKINGNUMBER/>")
                            Print(fileNumber2, "<DYNAMICCSTISCLEARED>No</DYNAMICCSTISCLEARED>")
                            Print(fileNumber2, "<AMOUNT>" & FormatNumber((V_TXBL_Amount * -1), 2) & "</AMOUNT>")
                            Print(fileNumber2, "<ACTUALQTY> " & (RST12.Fields("V1").Value * 1) & " " & CTN_Name2 & "</ACTUALQTY>")
                            Print(fileNumber2, "<BILLEDQTY> " & (RST12.Fields("V1").Value * 1) & " " & CTN_Name2 & "</BILLEDQTY>")
                            Print(fileNumber2, "<ADDITIONALDETAILS.LIST>        </ADDITIONALDETAILS.LIST>")
                            Print(fileNumber2, "<VOUCHERCOMPONENTLIST.LIST>        </VOUCHERCOMPONENTLIST.LIST>")
                            Print(fileNumber2, "</BATCHALLOCATIONS.LIST>")
                            Print(fileNumber2, "<ACCOUNTINGALLOCATIONS.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            If RST15.State = ObjectStateEnum.adStateOpen Then RST15.Close()
                            RST15.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                            If RST15.State = ObjectStateEnum.adStateOpen Then RST15.Close()
                            RST15.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                            If RST15.State = ObjectStateEnum.adStateOpen Then RST15.Close()
                            ' cm1 and cm6 are reopened for every stock line. Both outcomes of the
                            ' CM6 test write the same ledger name, spelled Purchase with a capital
                            ' P in this layout.
                            RST15.Open("Select cm1,cm6 from Tran1 where  VchCode = " & V_vchcode & "", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                            If RST15.Fields("CM6").Value > 0 Then
                                Print(fileNumber2, "<LEDGERNAME>Purchase</LEDGERNAME>")
                            Else
                                Print(fileNumber2, "<LEDGERNAME>Purchase</LEDGERNAME>")
                            End If
                            Print(fileNumber2, "<GSTCLASS/>")
                            ' A tax-type name starting with L is written as intrastate taxable;
                            ' any other name is written as interstate.
                            If CTN_Name = "L/GST-TaxIncl." Or UCase(Strings.Left(CTN_Name, 1)) = "L" Then
                                Print(fileNumber2, "<GSTOVRDNNATURE>Sales Taxable</GSTOVRDNNATURE>")
                            Else
                                Print(fileNumber2, "<GSTOVRDNNATURE>Interstate Sales Taxable</GSTOVRDNNATURE>")
                            End If
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<AMOUNT>" & FormatNumber((V_TXBL_Amount * -1), 2) & "</AMOUNT>")
                            ' The four RATEDETAILS lists name the duty heads only, with no rates.
                            Print(fileNumber2, "<RATEDETAILS.LIST>")
                            Print(fileNumber2, "<GSTRATEDUTYHEAD>Integrated Tax</GSTRATEDUTYHEAD>")
                            Print(fileNumber2, "</RATEDETAILS.LIST>")
                            Print(fileNumber2, "<RATEDETAILS.LIST>")
                            Print(fileNumber2, "<GSTRATEDUTYHEAD>Central Tax</GSTRATEDUTYHEAD>")
                            Print(fileNumber2, "</RATEDETAILS.LIST>")
                            Print(fileNumber2, "<RATEDETAILS.LIST>")
                            Print(fileNumber2, "<GSTRATEDUTYHEAD>State Tax</GSTRATEDUTYHEAD>")
                            Print(fileNumber2, "</RATEDETAILS.LIST>")
                            Print(fileNumber2, "<RATEDETAILS.LIST>")
                            Print(fileNumber2, "<GSTRATEDUTYHEAD>Cess</GSTRATEDUTYHEAD>")
                            Print(fileNumber2, "</RATEDETAILS.LIST>")
                            ' The accounting allocation closes before the inventory entry. All
                            ' three layouts end in this order.
                            Print(fileNumber2, "</ACCOUNTINGALLOCATIONS.LIST>")
                            Print(fileNumber2, "</ALLINVENTORYENTRIES.LIST>")
                        Else
                            ' Only the two 18% names reach this point, because the outer test
                            ' admits just four names and the TaxIncl pair is handled above.
                            If CTN_Name = "I/GST-18%" Or CTN_Name = "L/GST-18%" Then
                                Print(fileNumber2, "<ALLINVENTORYENTRIES.LIST>")
                                Print(fileNumber2, "<STOCKITEMNAME>" & Trim(Replace(Replace(Replace(Replace(Replace(CTN_Series, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ")) & "</STOCKITEMNAME>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<ISAUTONEGATE>No</ISAUTONEGATE>")
                                Print(fileNumber2, "<ISCUSTOMSCLEARANCE>No</ISCUSTOMSCLEARANCE>")
                                Print(fileNumber2, "<ISTRACKCOMPONENT>No</ISTRACKCOMPONENT>")
                                Print(fileNumber2, "<ISTRACKPRODUCTION>No</ISTRACKPRODUCTION>")
                                Print(fileNumber2, "<ISPRIMARYITEM>No</ISPRIMARYITEM>")
                                Print(fileNumber2, "<ISSCRAP>No</ISSCRAP>")
                                Print(fileNumber2, "<RATE>" & SpApldRate * -1 & "/" & CTN_Name2 & "</RATE>")
                                ' V5 of 1000 writes -1,000.00 in the entry, the batch allocation
                                ' and the accounting allocation.
                                Print(fileNumber2, "<AMOUNT>" & FormatNumber((RST12.Fields("V5").Value * -1), 2) & "</AMOUNT>")
                                ' A V1 of 2.5 gives " 2.50 Nos", with a leading space inside the
                                ' tag.
                                Print(fileNumber2, "<ACTUALQTY> " & FormatNumber((RST12.Fields("V1").Value * 1), 2) & " " & CTN_Name2 & "</ACTUALQTY>")
                                Print(fileNumber2, "<BILLEDQTY> " & FormatNumber((RST12.Fields("V1").Value * 1), 2) & " " & CTN_Name2 & "</BILLEDQTY>")
                                Print(fileNumber2, "<INCLVATRATE>" & RST12.Fields("V2").Value & "/" & CTN_Name2 & "</INCLVATRATE>")
                                Print(fileNumber2, "<BATCHALLOCATIONS.LIST>")
                                Print(fileNumber2, "<GODOWNNAME>Main Location</GODOWNNAME>")
                                Print(fileNumber2, "<BATCHNAME>Primary Batch</BATCHNAME>")
                                Print(fileNumber2, "<INDENTNO/>")
                                Print(fileNumber2, "<ORDERNO/>")
                                Print(fileNumber2, "<TRACKINGNUMBER/>")
                                Print(fileNumber2, "<DYNAMICCSTISCLEARED>No</DYNAMICCSTISCLEARED>")
                                Print(fileNumber2, "<AMOUNT>" & FormatNumber((RST12.Fields("V5").Value * -1), 2) & "</AMOUNT>")
                                Print(fileNumber2, "<ACTUALQTY> " & FormatNumber((RST12.Fields("V1").Value * 1), 2) & " " & CTN_Name2 & "</ACTUALQTY>")
                                Print(fileNumber2, "<BILLEDQTY> " & FormatNumber((RST12.Fields("V1").Value * 1), 2) & " " & CTN_Name2 & "</BILLEDQTY>")
                                Print(fileNumber2, "<ADDITIONALDETAILS.LIST>        </ADDITIONALDETAILS.LIST>")
                                Print(fileNumber2, "<VOUCHERCOMPONENTLIST.LIST>        </VOUCHERCOMPONENTLIST.LIST>")
                                Print(fileNumber2, "</BATCHALLOCATIONS.LIST>")
                                Print(fileNumber2, "<ACCOUNTINGALLOCATIONS.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                If RST15.State = ObjectStateEnum.adStateOpen Then RST15.Close()
                                RST15.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                                If RST15.State = ObjectStateEnum.adStateOpen Then RST15.Close()
                                RST15.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                                If RST15.State = ObjectStateEnum.adStateOpen Then RST15.Close()
                                RST15.Open("Select cm1,cm6 from Tran1 where  VchCode = " & V_vchcode & "", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                                If RST15.Fields("CM6").Value > 0 Then
                                    ' In this layout both outcomes of the CM6 test write purchase
                                    ' in lower case.
                                    Print(fileNumber2, "<LEDGERNAME>purchase</LEDGERNAME>")
                                Else
                                    Print(fileNumber2, "<LEDGERNAME>purchase</LEDGERNAME>")
                                End If
                                Print(fileNumber2, "<GSTCLASS/>")
                                ' The L-prefix test repeats here, so L/GST-18% is written as
                                ' intrastate and I/GST-18% as interstate.
                                If CTN_Name = "L/GST-TaxIncl." Or UCase(Strings.Left(CTN_Name, 1)) = "L" Then
                                    Print(fileNumber2, "<GSTOVRDNNATURE>Sales Taxable</GSTOVRDNNATURE>")
                                Else
                                    Print(fileNumber2, "<GSTOVRDNNATURE>Interstate Sales Taxable</GSTOVRDNNATURE>")
                                End If
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<AMOUNT>" & FormatNumber((RST12.Fields("V5").Value * -1), 2) & "</AMOUNT>")
                                Print(fileNumber2, "<RATEDETAILS.LIST>")
                                Print(fileNumber2, "<GSTRATEDUTYHEAD>Integrated Tax</GSTRATEDUTYHEAD>")
                                Print(fileNumber2, "</RATEDETAILS.LIST>")
                                Print(fileNumber2, "<RATEDETAILS.LIST>")
                                Print(fileNumber2, "<GSTRATEDUTYHEAD>Central Tax</GSTRATEDUTYHEAD>")
                                Print(fileNumber2, "</RATEDETAILS.LIST>")
                                Print(fileNumber2, "<RATEDETAILS.LIST>")
                                Print(fileNumber2, "<GSTRATEDUTYHEAD>State Tax</GSTRATEDUTYHEAD>")
                                Print(fileNumber2, "</RATEDETAILS.LIST>")
                                Print(fileNumber2, "<RATEDETAILS.LIST>")
                                Print(fileNumber2, "<GSTRATEDUTYHEAD>Cess</GSTRATEDUTYHEAD>")
                                Print(fileNumber2, "</RATEDETAILS.LIST>")
                                Print(fileNumber2, "</ACCOUNTINGALLOCATIONS.LIST>")
                                Print(fileNumber2, "</ALLINVENTORYENTRIES.LIST>")
                            End If
                        End If
                    Else
                        ' Gds_RetByPtyQty is set to 0 just above, so Whole_Amount is always V2 and
                        ' DISCOUNT is always written as 0.
                        Whole_Amount = 0
                        Gds_RetByPtyQty = 0
                        Gds_RetByPtyQty = 0
                        If Not Gds_RetByPtyQty = 0 Then
                            Whole_Amount = RST12.Fields("V4").Value
                        Else
                            ' RATE in this layout is V2 without negation, unlike the negated
                            ' SpApldRate of the other two layouts. A V2 of 100 gives 100/Nos.
                            Whole_Amount = RST12.Fields("V2").Value
                        End If
                        Print(fileNumber2, "<ALLINVENTORYENTRIES.LIST>")
                        Print(fileNumber2, "<STOCKITEMNAME>" & Trim(Replace(Replace(Replace(Replace(Replace(CTN_Series, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ")) & "</STOCKITEMNAME>")
                        Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<ISAUTONEGATE>No</ISAUTONEGATE>")
                        Print(fileNumber2, "<ISCUSTOMSCLEARANCE>No</ISCUSTOMSCLEARANCE>")
                        Print(fileNumber2, "<ISTRACKCOMPONENT>No</ISTRACKCOMPONENT>")
                        Print(fileNumber2, "<ISTRACKPRODUCTION>No</ISTRACKPRODUCTION>")
                        Print(fileNumber2, "<ISPRIMARYITEM>No</ISPRIMARYITEM>")
                        Print(fileNumber2, "<ISSCRAP>No</ISSCRAP>")
                        Print(fileNumber2, "<RATE>" & (Whole_Amount * 1) & "/" & CTN_Name2 & "</RATE>")
                        ' DISCOUNT is 0, formatted with V_TXTDecimal decimal places.
                        Print(fileNumber2, "<DISCOUNT>" & FormatNumber(Gds_RetByPtyQty, V_TXTDecimal) & "</DISCOUNT>")
                        ' The amount here is the full line value V3, negated, so a V3 of 1180
                        ' writes -1,180.00 in every AMOUNT of this entry.
                        Print(fileNumber2, "<AMOUNT>" & FormatNumber((RST12.Fields("V3").Value * -1), 2) & "</AMOUNT>")
                        Print(fileNumber2, "<ACTUALQTY> " & FormatNumber((RST12.Fields("V1").Value * 1), 2) & " " & CTN_Name2 & "</ACTUALQTY>")
                        Print(fileNumber2, "<BILLEDQTY> " & FormatNumber((RST12.Fields("V1").Value * 1), 2) & " " & CTN_Name2 & "</BILLEDQTY>")
                        Print(fileNumber2, "<INCLVATRATE>" & RST12.Fields("V2").Value & "/" & CTN_Name2 & "</INCLVATRATE>")
                        Print(fileNumber2, "<BATCHALLOCATIONS.LIST>")
                        Print(fileNumber2, "<GODOWNNAME>Main Location</GODOWNNAME>")
                        Print(fileNumber2, "<BATCHNAME>Primary Batch</BATCHNAME>")
                        Print(fileNumber2, "<INDENTNO/>")
                        Print(fileNumber2, "<ORDERNO/>")
                        Print(fileNumber2, "<TRACKINGNUMBER/>")
                        Print(fileNumber2, "<DYNAMICCSTISCLEARED>No</DYNAMICCSTISCLEARED>")
                        Print(fileNumber2, "<AMOUNT>" & FormatNumber((RST12.Fields("V3").Value * -1), 2) & "</AMOUNT>")
                        Print(fileNumber2, "<ACTUALQTY> " & FormatNumber((RST12.Fields("V1").Value * 1), 2) & " " & CTN_Name2 & "</ACTUALQTY>")
                        Print(fileNumber2, "<BILLEDQTY> " & FormatNumber((RST12.Fields("V1").Value * 1), 2) & " " & CTN_Name2 & "</BILLEDQTY>")
                        Print(fileNumber2, "<ADDITIONALDETAILS.LIST>        </ADDITIONALDETAILS.LIST>")
                        Print(fileNumber2, "<VOUCHERCOMPONENTLIST.LIST>        </VOUCHERCOMPONENTLIST.LIST>")
                        Print(fileNumber2, "</BATCHALLOCATIONS.LIST>")
                        Print(fileNumber2, "<ACCOUNTINGALLOCATIONS.LIST>")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                        Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                        If RST15.State = ObjectStateEnum.adStateOpen Then RST15.Close()
                        RST15.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        If RST15.State = ObjectStateEnum.adStateOpen Then RST15.Close()
                        RST15.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        If RST15.State = ObjectStateEnum.adStateOpen Then RST15.Close()
                        RST15.Open("Select cm1,cm6 from Tran1 where  VchCode = " & V_vchcode & "", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                        If RST15.Fields("CM6").Value > 0 Then
                            Print(fileNumber2, "<LEDGERNAME>purchase</LEDGERNAME>")
                        Else
                            Print(fileNumber2, "<LEDGERNAME>purchase</LEDGERNAME>")
                        End If
                        Print(fileNumber2, "<GSTCLASS/>")
                        ' The empty Print adds nothing to the stream, so this layout writes no
                        ' GSTOVRDNNATURE tag.
                        Print(fileNumber2, "")
                        Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                        Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                        Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                        Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<AMOUNT>" & FormatNumber((RST12.Fields("v3").Value * -1), 2) & "</AMOUNT>")
                        Print(fileNumber2, "<RATEDETAILS.LIST>")
                        Print(fileNumber2, "<GSTRATEDUTYHEAD>Integrated Tax</GSTRATEDUTYHEAD>")
                        Print(fileNumber2, "</RATEDETAILS.LIST>")
                        Print(fileNumber2, "<RATEDETAILS.LIST>")
                        Print(fileNumber2, "<GSTRATEDUTYHEAD>Central Tax</GSTRATEDUTYHEAD>")
                        Print(fileNumber2, "</RATEDETAILS.LIST>")
                        Print(fileNumber2, "<RATEDETAILS.LIST>")
                        Print(fileNumber2, "<GSTRATEDUTYHEAD>State Tax</GSTRATEDUTYHEAD>")
                        Print(fileNumber2, "</RATEDETAILS.LIST>")
                        Print(fileNumber2, "<RATEDETAILS.LIST>")
                        Print(fileNumber2, "<GSTRATEDUTYHEAD>Cess</GSTRATEDUTYHEAD>")
                        Print(fileNumber2, "</RATEDETAILS.LIST>")
                        Print(fileNumber2, "</ACCOUNTINGALLOCATIONS.LIST>")
                        Print(fileNumber2, "</ALLINVENTORYENTRIES.LIST>")
                    End If
                    ' Each stock row writes exactly one ALLINVENTORYENTRIES.LIST, or none if its
                    ' tax-type name is outside the first test but the row still gets the default
                    ' layout.
                    RST12.MoveNext()
                Loop


                ' The closing tags are written for every voucher, whether or not any tax, expense
                ' or stock entries were emitted.
                Print(fileNumber2, "</VOUCHER>")
                ' The next voucher's TALLYMESSAGE follows straight after this closing tag, with
                ' nothing in between.
                Print(fileNumber2, "</TALLYMESSAGE>")


                ' The header advances only after every write for this voucher, so RST3's current
                ' row stays valid for all the DATE, GUID and REMOTEID reads above.
                RST3.MoveNext()
            Loop
        End If
        ' If the header query never opened, this Close raises an error that Resume Next skips.
        RST3.Close()

        ' The function's own name is never assigned, so this returns Nothing. The export's result
        ' is what was printed to fileNumber2.
        Return XML_Inv_Purchase
    End Function
End Class
