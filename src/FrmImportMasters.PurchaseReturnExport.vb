' Builds the Debit Note part of an XML import file from purchase-return vouchers stored in the
' Tran1 and Tran2 tables, for the date range typed on the form. For each voucher it reads the
' Tran1 header row and writes, in this order: the voucher fields, a party ledger entry with its
' bill allocations, tax ledger entries from GST totals, additional ledgers from Tran2 trantype 2
' rows, and one inventory entry per item row. All output goes through Print to fileNumber2, which
' the caller has already opened. Form controls (the two date boxes, VatEnable, SkipDiscount) are
' read along the way, and variables declared outside this method, such as the CTN_ names and
' V_TXTDecimal, are read or overwritten. Each voucher's closing tags are written only after its
' last item entry.
Imports ADODB

Partial Public Class FrmImportMasters
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one TALLYMESSAGE holding one Debit Note VOUCHER for each purchase-return header row
    ''' dated inside the range typed on the form. Output goes to fileNumber2 through Print, so that
    ''' file must already be open for output before this is called and stays open afterwards.
    ''' </summary>
    Private Function XML_Inv_Purchase_Return(ByVal V_Path As String)
        ' With On Error Resume Next, a statement that raises an error (a failed query, a Null
        ' field passed to CDbl, a missing row) is skipped, and execution carries on with the next
        ' statement. One bad voucher therefore does not stop the export, but some of its elements
        ' may be missing from the file. Any change that relies on an exception reaching the caller
        ' will not see one.
        On Error Resume Next
        ' Cnt counts vouchers processed so far, starting at 1, and feeds both the status text and
        ' the progress bar.
        Dim Cnt As Object
        Dim Rst124 As New Recordset
        Dim Rst125 As New Recordset
        Dim Rst126 As New Recordset
        Dim Rst_GST As New Recordset
        Dim Rst1 As New Recordset
        Dim Rst123 As New Recordset
        Dim VBPDT As New Recordset
        Dim VBPBC As New Recordset
        Dim Rst12 As New Recordset
        Dim VBPCA As New Recordset
        Dim VBPST As New Recordset
        Dim VBPGST As New Recordset
        Dim RstMast As New Recordset
        Dim VBPVAT As New Recordset
        Dim Rst As New Recordset
        ' A client-side cursor makes RecordCount return the real row count, which the status text
        ' and the progress percentage divide by. The same setting is applied to most recordsets
        ' below before their RecordCount is tested.
        Rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim VBPQty As New Recordset
        Dim Rst_Bill As New Recordset
        ' V_VchCode holds the key of the current voucher and is spliced into every per-voucher
        ' query inside the loop.
        Dim V_VchCode As Long
        Dim V_State As String


        ' VchStartDate and VchEndDate go to variables declared outside this method. The queries
        ' here use TDATE and TDATE2 instead, which GetDateString builds from the same two text
        ' boxes.
        VchStartDate = Format(txtStartDateInv.Text, "dd-MM-yyyy")
        VchEndDate = Format(txtEndDateInv.Text, "dd-MMM-yyyy")
        TDATE = GetDateString(txtStartDateInv.Text)
        TDATE2 = GetDateString(txtEndDateInv.Text)

        If Rst.State = ObjectStateEnum.adStateOpen Then Rst.Close()
        Rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rst.State = ObjectStateEnum.adStateOpen Then Rst.Close()

        If Rst.State = ObjectStateEnum.adStateOpen Then Rst.Close()


        Cnt = 1
        ' The progress bar is made visible before the query runs and is not hidden again in this
        ' method.
        ProgressBar1.Visible = True
        ' DbType 1 selects the date-literal form. The first query encloses the dates in # signs,
        ' while the other passes them as quoted strings for the database to convert. Both forms
        ' include the start and end dates themselves.
        If Dollar_Comp_Dets.DbType = 1 Then
            TDATE = GetDateString(txtStartDateInv.Text)
            TDATE2 = GetDateString(txtEndDateInv.Text)
            ' Header rows are Tran2 rows with trantype 0, srno 1 and Vchtype 10. Ordering by vchno
            ' and then vchcode fixes the order in which vouchers appear in the file. The nar1
            ' column comes from vchotherinfo through a correlated subquery.
            Rst.Open("select  *,(select narration1 from vchotherinfo where vchcode =  Tran2.VchCode ) as nar1 from Tran2 where  trantype = 0   " &
                " and  srno = 1   " &
                " and Vchtype = 10 " &
                " and Dated >= #" & TDATE & "# And Dated <= #" & TDATE2 & "# order by vchno,vchcode", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        Else : Rst.Open("select  *,(select narration1 from vchotherinfo where vchcode =  Tran2.VchCode ) as nar1 from Tran2 where  trantype = 0   " &
                                                                  " and  srno = 1   " &
                                                                  " and Vchtype = 10 " &
                                                                  " and Dated>='" & TDATE & "' And Dated<='" & TDATE2 & "' order by vchno,vchcode", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        End If

        ' With no vouchers in the range, or when the query fails (as for a date it can't read),
        ' nothing is written to the file and the recordset is simply closed.
        If Rst.State = ObjectStateEnum.adStateOpen AndAlso (Not Rst.EOF And Not Rst.BOF) Then
            ' Each pass writes one TALLYMESSAGE/VOUCHER pair for the current header row and ends
            ' with MoveNext, so Rst must not be repositioned anywhere inside the loop.
            While Not Rst.EOF

                ' Cnt is read before it is incremented, so the first voucher shows 1 Out Of N.
                ' With 12 vouchers, the third pass shows 3 Out Of 12.
                lblStatus.Text = "Please Wait Import Purchase Return  " & Rst.Fields("Vchno").Value & " Voucher   (" & Cnt & " Out Of " & Rst.RecordCount & ")"
                ' DoEvents lets the label and progress bar repaint during a long export. It also
                ' processes other pending window messages, so the form stays responsive while this
                ' loop runs.
                Application.DoEvents()
                Application.DoEvents()
                Application.DoEvents()
                ' The percentage uses the current count. On the third of 12 vouchers, 3 / 12 * 100
                ' gives 25; on the last voucher Cnt equals RecordCount, giving 100.
                ProgressBar1.Value = Cnt / Rst.RecordCount * 100
                Cnt = Cnt + 1
                Application.DoEvents()
                Application.DoEvents()
                Application.DoEvents()
                V_VchCode = Rst.Fields!VchCode.Value
                ' lstamt starts at zero and is clamped to be non-negative. It is added to the
                ' party amount written further down, so while it stays zero the party AMOUNT
                ' equals Tran1.Amount.
                Dim lstamt As Double
                lstamt = 0
                If lstamt < 0 Then lstamt = 0
                If Rst_GST.State = ObjectStateEnum.adStateOpen Then Rst_GST.Close()
                Rst_GST.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst_GST.State = ObjectStateEnum.adStateOpen Then Rst_GST.Close()
                If Rst125.State = ObjectStateEnum.adStateOpen Then Rst125.Close()
                Rst125.Open("Select * from Tran2 where (trantype = 1) and VchCode = " & V_VchCode & " order by SrNo", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                If Rst124.State = ObjectStateEnum.adStateOpen Then Rst124.Close()
                Rst124.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst124.State = ObjectStateEnum.adStateOpen Then Rst124.Close()



                If Rst1.State = ObjectStateEnum.adStateOpen Then Rst1.Close()
                Rst1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst1.State = ObjectStateEnum.adStateOpen Then Rst1.Close()
                ' Rst1 is the voucher's Tran1 row, positioned on its first record. The header
                ' values used below (V1, SeriesCode, VchNo, Narration1, Dated, Amount and V3) all
                ' come from it.
                Rst1.Open("Select * from Tran1 where  VchCode = " & V_VchCode & "", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                If Rst123.State = ObjectStateEnum.adStateOpen Then Rst123.Close()
                Rst123.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst123.State = ObjectStateEnum.adStateOpen Then Rst123.Close()
                ' Rst123 is used only to test whether a vchotherinfo row exists for this voucher;
                ' that test decides which narration form is written below.
                Rst123.Open("select * from vchotherinfo where  Vchcode = " & V_VchCode & "", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                ' Attribute quotes are produced with Chr(34) because Print takes one string. Every
                ' attribute in the file is built this way.
                Print(fileNumber2, "<TALLYMESSAGE xmlns:UDF=" & Chr(34) & "TallyUDF" & Chr(34) & ">")
                ' REMOTEID and GUID share one value: the fixed prefix, then Dated in yyyyMMdd
                ' form, then VchCode, with no separator. For a VchCode of 457 the value ends with
                ' the eight date digits followed by 457. VCHKEY is the same fixed text for every
                ' voucher.
                Print(fileNumber2, "<VOUCHER REMOTEID=" & Chr(34) & "de623080-fc75-4b74-905f-88845fe78909-0" & Format(Rst.Fields("Dated").Value, "yyyyMMdd") & Rst.Fields!VchCode.Value & Chr(34) & " VCHKEY=" & Chr(34) & "de623080-fc75-4b74-905f-88845fe78909-0000a301:00000018" & Chr(34) & " VCHTYPE=" & Chr(34) & "Debit Note" & Chr(34) & " ACTION=" & Chr(34) & "Create" & Chr(34) & " OBJVIEW=" & Chr(34) & "Invoice Voucher View" & Chr(34) & ">")
                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                ' DATE comes from the Tran2 header row, whereas EFFECTIVEDATE further down comes
                ' from the Tran1 row.
                Print(fileNumber2, "<DATE>" & Format(Rst.Fields!Dated.Value, "yyyyMMdd") & "</DATE>")
                Print(fileNumber2, "<GUID>" & "de623080-fc75-4b74-905f-88845fe78909-0" & Format(Rst.Fields!Dated.Value, "yyyyMMdd") & Rst.Fields!VchCode.Value & "</GUID>")

                If RstMast.State = ObjectStateEnum.adStateOpen Then RstMast.Close()
                RstMast.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If RstMast.State = ObjectStateEnum.adStateOpen Then RstMast.Close()
                ' The state lookup is a chain. Tran1.V1 gives a master1 code, that master's V10
                ' gives a second code, and the Name of that second master1 row is the state text.
                ' If any link is missing the query yields no row, and V_State starts as an empty
                ' string.
                RstMast.Open("select name from master1 where code = (select V10 from master1 as M1 where m1.Code = (select V1  from tran1 where vchcode = " & V_VchCode & "))", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                If RstMast.RecordCount > 0 Then V_State = RstMast.Fields!Name.Value Else V_State = ""
                ' The raw name is passed through V_StateName, and the result is written unchanged
                ' to both STATENAME and PLACEOFSUPPLY.
                V_State = V_StateName(V_State)
                Print(fileNumber2, "<STATENAME>" & V_State & "</STATENAME>")
                CTN_Name = ""
                ' CTN_Name is the party name looked up from Tran1.V1 through V_MSCode_Name. The
                ' replacements turn the ampersand, double quote, apostrophe, < and > into spaces
                ' and drop colons; then Ø and ± also become spaces. A name such as A&B: Ltd is
                ' therefore written as A B Ltd and cannot break the XML markup.
                CTN_Name = V_MSCode_Name(Rst1.Fields!V1.Value)
                CTN_Name = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), ":", ""), "", "")
                CTN_Name = Replace(Replace(CTN_Name, "Ø", " "), "±", " ")
                CTN_Name2 = ""
                CTN_Name2 = ""
                CTN_Series = ""
                ' CTN_Series is looked up from Tran1.SeriesCode and, after the same character
                ' clean-up, is written as VOUCHERTYPENAME.
                CTN_Series = V_MSCode_Name(Rst1.Fields!SeriesCode.Value)
                CTN_Series = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Series, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), ":", ""), "", "")
                If Rst123.RecordCount > 0 Then
                    ' The extra narration line is written only when a vchotherinfo row exists, but
                    ' the text itself is read from Tran1.Narration1. The ampersand, < and > are
                    ' replaced in it by spaces.
                    Print(fileNumber2, "<NARRATION>" & "Being Bill No." & LTrim(Rst1.Fields!VchNo.Value) & vbNewLine & Replace(Replace(Replace(Rst1.Fields!Narration1.Value, "&", " "), "<", " "), ">", " ") & "</NARRATION>")
                Else
                    ' Without a vchotherinfo row, the narration is only the text Being Bill No.
                    ' followed by the bill number with leading spaces removed.
                    Print(fileNumber2, "<NARRATION>" & "Being Bill No." & LTrim(Rst1.Fields!VchNo.Value) & "</NARRATION>")
                End If
                ' PARTYNAME, PARTYLEDGERNAME, BASICBASEPARTYNAME and the first LEDGERNAME are all
                ' built from the same CTN_Name, so any change to its clean-up affects all four.
                Print(fileNumber2, "<PARTYNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") + "</PARTYNAME>")
                Print(fileNumber2, "<VOUCHERTYPENAME>" & CTN_Series & "</VOUCHERTYPENAME>")
                ' VchNo, with leading spaces removed, serves as both VOUCHERNUMBER and REFERENCE.
                Print(fileNumber2, "<VOUCHERNUMBER>" & LTrim(Rst1.Fields!VchNo.Value) & "</VOUCHERNUMBER>")
                Print(fileNumber2, "<REFERENCE>" & LTrim(Rst1.Fields!VchNo.Value) & "</REFERENCE>")

                Print(fileNumber2, "<PARTYLEDGERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") + "</PARTYLEDGERNAME>")
                Print(fileNumber2, "<BASICBASEPARTYNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") + "</BASICBASEPARTYNAME>")
                Print(fileNumber2, "       <CSTFORMISSUETYPE/>")
                Print(fileNumber2, "<CSTFORMRECVTYPE/>")
                Print(fileNumber2, "<FBTPAYMENTTYPE>Default</FBTPAYMENTTYPE>")
                Print(fileNumber2, "<PERSISTEDVIEW>Invoice Voucher View</PERSISTEDVIEW>")
                Print(fileNumber2, "<PLACEOFSUPPLY>" & V_State & "</PLACEOFSUPPLY>")
                Print(fileNumber2, "<BASICBUYERNAME>" & Replace(CTN_Name, "&", " ") & "</BASICBUYERNAME>")
                ' The invoice and removal date-times use the voucher date with a constant time of
                ' day appended, the same for every voucher.
                Print(fileNumber2, "<BASICDATETIMEOFINVOICE>" & Format(Rst.Fields!Dated.Value, "yyyyMMdd") & " at 11:26</BASICDATETIMEOFINVOICE>")
                Print(fileNumber2, "<BASICDATETIMEOFREMOVAL>" & Format(Rst.Fields!Dated.Value, "yyyyMMdd") & " at 11:26</BASICDATETIMEOFREMOVAL>")

                Print(fileNumber2, "<VCHGSTCLASS/>")
                Print(fileNumber2, "<DIFFACTUALQTY>No</DIFFACTUALQTY>")
                Print(fileNumber2, "<AUDITED>No</AUDITED>")
                Print(fileNumber2, "<FORJOBCOSTING>No</FORJOBCOSTING>")
                Print(fileNumber2, "<ISOPTIONAL>No</ISOPTIONAL>")
                Print(fileNumber2, "<EFFECTIVEDATE>" & Format(Rst1.Fields!Dated.Value, "yyyyMMdd") & "</EFFECTIVEDATE>")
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
                ' Among these flags only ISINVOICE and ISEXCISEMANUFACTURERON are Yes; the rest
                ' are fixed No values written identically for every voucher.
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
                ' MASTERID and VOUCHERKEY are fixed values written identically for each voucher.
                ' Only REMOTEID, GUID, dates, names, numbers and amounts vary between vouchers.
                Print(fileNumber2, "<MASTERID> 180159</MASTERID>")
                Print(fileNumber2, "<VOUCHERKEY>178838143238152</VOUCHERKEY>")
                ''**********Ledger Entries
                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                ' CTN_Name still holds the cleaned party name at this point. It is overwritten
                ' further down, but only after this entry has been closed.
                Print(fileNumber2, "<LEDGERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") + "</LEDGERNAME>")
                Print(fileNumber2, "<GSTCLASS/>")
                Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                Print(fileNumber2, "<ISPARTYLEDGER>Yes</ISPARTYLEDGER>")
                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                Print(fileNumber2, "<ISCAPVATTAXALTERED>NO</ISCAPVATTAXALTERED>")
                Print(fileNumber2, "<ISCAPVATNOTCLAIMED>No</ISCAPVATNOTCLAIMED>")
                ' VBPCA is declared once outside the loop, so it is closed here to let this
                ' voucher's query reopen it. Opening an object that is already open raises an
                ' error, which On Error Resume Next would skip.
                If VBPCA.State = ObjectStateEnum.adStateOpen Then VBPCA.Close()
                ' The party amount is always prefixed with a minus sign. With Tran1.Amount 500,
                ' lstamt 0 and V_TXTDecimal 2, FormatNumber gives 500.00 and the element reads
                ' -500.00.
                Print(fileNumber2, "<AMOUNT>-" & FormatNumber(CDbl(Rst1.Fields!Amount.Value) + lstamt, V_TXTDecimal) & "</AMOUNT>")

                ' Bill-wise rows come from MasterOpening rows with mastertype 0 and ItemSrno 0 for
                ' this voucher. Each row with a non-blank No becomes one BILLALLOCATIONS.LIST;
                ' rows with a blank No are passed over.
                VBPCA.Open("Select * from MasterOpening where mastertype = 0 and VchCode = " & V_VchCode & " and ItemSrno = 0  " & "", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                If VBPCA.RecordCount > 0 Then
                    While VBPCA.EOF = False
                        If Len(LTrim(VBPCA.Fields!No.Value)) > 0 Then
                            Print(fileNumber2, "<SERVICETAXDETAILS.LIST></SERVICETAXDETAILS.LIST>")
                            Print(fileNumber2, "<BANKALLOCATIONS.LIST></BANKALLOCATIONS.LIST>")
                            Print(fileNumber2, "<BILLALLOCATIONS.LIST>")
                            Print(fileNumber2, "<Name>" & Trim(VBPCA.Fields!Refno.Value) & "</Name>")
                            ' Method maps to the bill type. New Ref. and Advance both become New
                            ' Ref, and Adj. Ref. becomes Agst Ref. Any other Method leaves
                            ' BILLTYPE out of that allocation.
                            If VBPCA.Fields!Method.Value = "New Ref." Then
                                Print(fileNumber2, "<BILLTYPE>New Ref</BILLTYPE>")
                            ElseIf VBPCA.Fields!Method.Value = "Adj. Ref." Then
                                Print(fileNumber2, "<BILLTYPE>Agst Ref</BILLTYPE>")
                            ElseIf VBPCA.Fields!Method.Value = "Advance" Then
                                Print(fileNumber2, "<BILLTYPE>New Ref</BILLTYPE>")
                            End If
                            Print(fileNumber2, "<TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>")
                            ' The allocation amount is the stored amount negated, so 250 becomes
                            ' -250, matching the minus sign on the party line.
                            Print(fileNumber2, "<AMOUNT>" & VBPCA.Fields!Amount.Value * -1 & "</AMOUNT>")
                            Print(fileNumber2, "<INTERESTCOLLECTION.LIST> </INTERESTCOLLECTION.LIST>")
                            Print(fileNumber2, "<STBILLCATEGORIES.LIST> </STBILLCATEGORIES.LIST>")
                            Print(fileNumber2, "</BILLALLOCATIONS.LIST>  ")
                        End If
                        VBPCA.MoveNext()
                    End While
                End If
                ' Closes the party ledger entry opened above, after all of its bill allocations.
                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                Dim V_Shopkeeper_Code, V_Shopkeeper_Name As Object
                V_Shopkeeper_Name = ""
                If Rst12.State = ObjectStateEnum.adStateOpen Then Rst12.Close()
                Rst12.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst12.State = ObjectStateEnum.adStateOpen Then Rst12.Close()
                ' Tran1 is read again to get V3, and that name overwrites CTN_Name, so from here
                ' on CTN_Name no longer holds the party name. V_Shopkeeper_Name keeps this name
                ' for the tax-source test below, and V_Shopkeeper_Code keeps the code for the
                ' master1 lookup.
                Rst12.Open("select * from tran1 where  VchCode = " & V_VchCode & "  ", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                If Rst12.RecordCount > 0 Then
                    CTN_Name = ""
                    CTN_Name = V_MSCode_Name(Rst12.Fields!V3.Value)
                    V_Shopkeeper_Code = Rst12.Fields!V3.Value
                    V_Shopkeeper_Name = CTN_Name
                End If

                If Rst12.State = ObjectStateEnum.adStateOpen Then Rst12.Close()
                Rst12.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst12.State = ObjectStateEnum.adStateOpen Then Rst12.Close()
                Dim V_Supp_Gst_Type, V_GST_Type As Object
                Rst12.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst12.State = ObjectStateEnum.adStateOpen Then Rst12.Close()
                ' Both type variables start at 0. The master1 lookup only ever sets
                ' V_Supp_Gst_Type to an empty string, and Val of either value is 0, so the tax
                ' block below is entered for each voucher.
                V_Supp_Gst_Type = 0
                V_GST_Type = 0
                ' The master1 lookup splices V_Shopkeeper_Code into the query text without quotes.
                Rst12.Open("select * from master1 where  code = " & V_Shopkeeper_Code & "  ", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                If Rst12.RecordCount > 0 Then
                    V_Supp_Gst_Type = ""
                End If
                If Rst_GST.State = ObjectStateEnum.adStateOpen Then Rst_GST.Close()
                Rst_GST.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst_GST.State = ObjectStateEnum.adStateOpen Then Rst_GST.Close()
                If Val(V_Supp_Gst_Type) = 0 Then
                    ' The tax source depends on the name from Tran1.V3. For the seven listed
                    ' names, the totals come from GSTSummary, with SGST, CGST and IGST negated in
                    ' the query. For any other name, they are summed from the item rows' V139,
                    ' V140, V142 and V138 columns in Tran2, and surcharge is fixed at 0.
                    If V_Shopkeeper_Name = "L/GST-ItemWise" Or V_Shopkeeper_Name = "I/GST-ItemWise" Or V_Shopkeeper_Name = "L/GST-MultiRate" Or V_Shopkeeper_Name = "Central-ItemWise" Or V_Shopkeeper_Name = "Local-18%" Or V_Shopkeeper_Name = "Local-28%" Or V_Shopkeeper_Name = "Local-12%" Then
                        ' For example, GSTSummary rows with Sgstamt -20 and -25 give sgstTotal 45,
                        ' which passes the greater-than-zero test below.
                        Rst_GST.Open("Select sum(Sgstamt * -1) as sgstTotal,sum(Cgstamt * -1) as CgstTotal,sum(IGSTAmt * -1) as IGSTTotal,sum(AcessAmt) as CessTotal,sum(SurchargeAmt) as VSurchamt from GSTSummary where  VchCode = " & V_VchCode & " ", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    Else
                        Rst_GST.Open("Select sum(V139) as sgstTotal,sum(V140) as CgstTotal,sum(V142) as CessTotal,sum(V138 * 1) as IGSTTotal,sum(0) as VSurchamt from Tran2 where (trantype = 1) and VchCode = " & V_VchCode & " ", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    End If
                    ' Both queries are aggregates without GROUP BY, so they return a single row
                    ' and the loop body runs once per voucher.
                    If Not Rst_GST.BOF Then Rst_GST.MoveFirst()
                    While Rst_GST.EOF = False
                        CTN_Name2 = ""
                        ' CTN_Name2 is the same V3 name, cleaned like the party name, and it picks
                        ' the split. I/GST-TaxIncl. always goes to the IGST branch, and
                        ' Central-ItemWise writes IGST instead of SGST as its second entry.
                        CTN_Name2 = V_MSCode_Name(Rst1.Fields!V3.Value)
                        CTN_Name2 = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name2, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), ":", ""), "", "")
                        ' When sgstTotal is positive, two tax lines are written: CGST, then SGST
                        ' (or IGST for Central-ItemWise). Both carry the sgstTotal figure, so with
                        ' sgstTotal 45 each entry shows AMOUNT 45 and VATEXPAMOUNT 45.
                        If CDbl(Rst_GST.Fields!sgstTotal.Value) > 0 And CTN_Name2 <> "I/GST-TaxIncl." Then
                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            Print(fileNumber2, "<LEDGERNAME>CGST</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                            ' PREVINVTOTALNUM is the fixed text 10 on every tax, additional and
                            ' cess line; only the surcharge line computes it from its own amount.
                            Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")

                            Print(fileNumber2, "<AMOUNT>" & CDbl(Rst_GST.Fields!sgstTotal.Value) * 1 & "</AMOUNT>")
                            Print(fileNumber2, "<VATEXPAMOUNT>" & CDbl(Rst_GST.Fields!sgstTotal.Value) * 1 & "</VATEXPAMOUNT>")

                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            If CTN_Name2 <> "Central-ItemWise" Then
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>SGST</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")

                                Print(fileNumber2, "<AMOUNT>" & CDbl(Rst_GST.Fields!sgstTotal.Value) * 1 & "</AMOUNT>")
                                Print(fileNumber2, "<VATEXPAMOUNT>" & CDbl(Rst_GST.Fields!sgstTotal.Value) * 1 & "</VATEXPAMOUNT>")

                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            ElseIf CTN_Name2 = "Central-ItemWise" Then
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>IGST</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")

                                Print(fileNumber2, "<AMOUNT>" & CDbl(Rst_GST.Fields!sgstTotal.Value) * 1 & "</AMOUNT>")
                                Print(fileNumber2, "<VATEXPAMOUNT>" & CDbl(Rst_GST.Fields!sgstTotal.Value) * 1 & "</VATEXPAMOUNT>")
                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            End If
                            ' Cess is written as a separate deemed-positive line with its positive
                            ' total; for example, CessTotal 6 gives AMOUNT 6.
                            If CDbl(Rst_GST.Fields!CessTotal.Value) > 0 Then
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>Cess</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")

                                Print(fileNumber2, "<AMOUNT>" & CDbl(Rst_GST.Fields!CessTotal.Value) & "</AMOUNT>")
                                Print(fileNumber2, "<VATEXPAMOUNT>" & CDbl(Rst_GST.Fields!CessTotal.Value) & "</VATEXPAMOUNT>")

                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            End If
                            ' The surcharge line is the only tax line that is negated and
                            ' formatted. VSurchamt 12.5 with V_TXTDecimal 2 gives -12.50 in
                            ' PREVINVTOTALNUM, AMOUNT and VATEXPAMOUNT alike.
                            If CDbl(Rst_GST.Fields!VSurchamt.Value) > 0 Then
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>Add. Cess on GST Input</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM>" & FormatNumber(CDbl(Rst_GST.Fields!VSurchamt.Value) * -1, V_TXTDecimal) & "</PREVINVTOTALNUM>")
                                Print(fileNumber2, "<AMOUNT>" & FormatNumber(CDbl(Rst_GST.Fields!VSurchamt.Value) * -1, V_TXTDecimal) & "</AMOUNT>")
                                Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(CDbl(Rst_GST.Fields!VSurchamt.Value) * -1, V_TXTDecimal) & "</VATEXPAMOUNT>")
                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            End If
                        Else

                            ' This branch is taken when sgstTotal is zero or negative, or the type
                            ' is I/GST-TaxIncl. The IGST entry takes its amount from the IGSTTotal
                            ' column. Cess and surcharge are written only inside this check, so a
                            ' zero IGSTTotal suppresses them as well.
                            If CDbl(Rst_GST.Fields!IGSTTotal.Value) > 0 Then
                                ''************************************************IGST default
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>IGST</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")

                                ' IGST is written as one line carrying the whole IGSTTotal, with
                                ' no CGST/SGST pair; for example, 81 gives AMOUNT 81 and
                                ' VATEXPAMOUNT 81.
                                Print(fileNumber2, "<AMOUNT>" & CDbl(Rst_GST.Fields!IGSTTotal.Value) * 1 & "</AMOUNT>")
                                Print(fileNumber2, "<VATEXPAMOUNT>" & CDbl(Rst_GST.Fields!IGSTTotal.Value) * 1 & "</VATEXPAMOUNT>")

                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")

                                ' Cess and surcharge here follow the same rules as in the split
                                ' branch above, so a change to either line has to be made in both
                                ' places.
                                If CDbl(Rst_GST.Fields!CessTotal.Value) > 0 Then
                                    Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                    Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                    Print(fileNumber2, "<LEDGERNAME>Cess</LEDGERNAME>")
                                    Print(fileNumber2, "<GSTCLASS/>")
                                    Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                    Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                    Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                    Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")

                                    Print(fileNumber2, "<AMOUNT>" & CDbl(Rst_GST.Fields!CessTotal.Value) & "</AMOUNT>")
                                    Print(fileNumber2, "<VATEXPAMOUNT>" & CDbl(Rst_GST.Fields!CessTotal.Value) & "</VATEXPAMOUNT>")

                                    Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                                End If

                                If CDbl(Rst_GST.Fields!VSurchamt.Value) > 0 Then
                                    Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                    Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                    Print(fileNumber2, "<LEDGERNAME>Add. Cess on GST Input</LEDGERNAME>")
                                    Print(fileNumber2, "<GSTCLASS/>")
                                    Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                    Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                    Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                    Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<PREVINVTOTALNUM>" & FormatNumber(CDbl(Rst_GST.Fields!VSurchamt.Value) * -1, V_TXTDecimal) & "</PREVINVTOTALNUM>")
                                    Print(fileNumber2, "<AMOUNT>" & FormatNumber(CDbl(Rst_GST.Fields!VSurchamt.Value) * -1, V_TXTDecimal) & "</AMOUNT>")
                                    Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(CDbl(Rst_GST.Fields!VSurchamt.Value) * -1, V_TXTDecimal) & "</VATEXPAMOUNT>")
                                    Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                                End If
                            End If
                        End If
                        ' MoveNext ends the single-row loop by reaching EOF.
                        Rst_GST.MoveNext()
                    End While
                End If
                Dim VBPSundries As Recordset
                VBPSundries = New Recordset
                If VBPSundries.State = ObjectStateEnum.adStateOpen Then VBPSundries.Close()
                VBPSundries.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' Additional ledgers are Tran2 rows with trantype 2 and nonzero V26. BsName is the
                ' master1 name of MasterCode1, taken from the first matching row, and it is
                ' printed without the character clean-up used for party and item names.
                VBPSundries.Open("Select MasterCode1,(Select Top 1 Name From Master1  Where Code=MasterCode1) as BsName,V3  From Tran2 Where Trantype =2  and V26<>0 and VchCode=" & V_VchCode, BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                ' With no such rows, the GoTo jumps past the loop straight to the close-up below.
                If VBPSundries.RecordCount = 0 Then GoTo SundriesDone

                While Not VBPSundries.EOF
                    ' The sign of V3 picks the entry. A negative V3 of -30 is written not deemed
                    ' positive, with AMOUNT 30.00 and VATEXPAMOUNT -30.00. A positive V3 of 30 is
                    ' written deemed positive, with AMOUNT -30.00 and VATEXPAMOUNT 30.00. A zero
                    ' V3 falls to the second form, and both forms use two decimals rather than
                    ' V_TXTDecimal.
                    If VBPSundries.Fields!V3.Value < 0 Then
                        Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                        Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                        Print(fileNumber2, "<LEDGERNAME>" & VBPSundries.Fields!BsName.Value & "</LEDGERNAME>")
                        Print(fileNumber2, "<GSTCLASS/>")
                        Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                        Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                        Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                        Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")

                        Print(fileNumber2, "<AMOUNT>" & FormatNumber(VBPSundries.Fields!V3.Value * -1, 2) & "</AMOUNT>")
                        Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(VBPSundries.Fields!V3.Value, 2) & "</VATEXPAMOUNT>")

                        Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                    Else
                        Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                        Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                        Print(fileNumber2, "<LEDGERNAME>" & VBPSundries.Fields!BsName.Value & "</LEDGERNAME>")
                        Print(fileNumber2, "<GSTCLASS/>")
                        Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                        Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                        Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                        Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                        Print(fileNumber2, "<AMOUNT>-" & FormatNumber(VBPSundries.Fields!V3.Value, 2) & "</AMOUNT>")
                        Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(VBPSundries.Fields!V3.Value, 2) & "</VATEXPAMOUNT>")

                        Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                    End If
                    VBPSundries.MoveNext()
                End While
SundriesDone:
                ' Closing here also covers the GoTo path, where the recordset was opened but had
                ' no rows.
                If VBPSundries.State = ObjectStateEnum.adStateOpen Then VBPSundries.Close()
                If Rst_GST.State = ObjectStateEnum.adStateOpen Then Rst_GST.Close()
                Rst_GST.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst_GST.State = ObjectStateEnum.adStateOpen Then Rst_GST.Close()
                ' When SkipDiscount is checked, the query leaves out any master named Discount;
                ' otherwise it takes every trantype 2 row whose master has mastertype 9 and B6 =
                ' 0. negpos carries that master's V1 column.
                If Not SkipDiscount.Checked Then Rst_GST.Open("select *,(select V1 from master1 where master1.code = tran2.mastercode1) as negpos  from Tran2 where Trantype = 2 and mastercode1 in (select code  from master1 where  mastertype = 9 and B6= 0) and VchCode = " & V_VchCode & "   order by srno", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic) Else Rst_GST.Open("select *,(select V1 from master1 where master1.code = tran2.mastercode1) as negpos  from Tran2 where Trantype = 2 and mastercode1 in (select code  from master1 where  mastertype = 9 and B6= 0) and VchCode = " & V_VchCode & " and mastercode1 Not in (select code  from master1 where  mastertype = 9 and Name = 'Discount')  order by srno", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                If Not Rst_GST.BOF Then Rst_GST.MoveFirst()

                While Rst_GST.EOF = False
                    CTN_Name = ""
                    CTN_Name = V_MSCode_Name(Rst_GST.Fields!MasterCode1.Value)
                    CTN_Name = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), ":", ""), "", "")
                    CTN_Name = Replace(Replace(CTN_Name, "Ø", " "), "±", " ")
                    CTN_Name2 = ""
                    CTN_Name2 = ""
                    CTN_Series = ""
                    CTN_Series = ""
                    Rst_GST.MoveNext()
                End While
                ' Rst_GST is closed here so that the item query below can reopen the same object.
                Rst_GST.Close()

                If Rst_GST.State = ObjectStateEnum.adStateOpen Then Rst_GST.Close()
                Rst_GST.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst_GST.State = ObjectStateEnum.adStateOpen Then Rst_GST.Close()

                ' Item rows (trantype 1) are read in srno order, so inventory entries appear in
                ' the same order as the voucher lines. VHSNCODE comes from the item master's T5
                ' when that master has Mastertype 6.
                Rst_GST.Open("Select  * ,(select T5 from master1 where master1.Code = Tran2.mastercode1 and Mastertype = 6) as VHSNCODE  from Tran2 where  VchCode = " & V_VchCode & " and Trantype = 1   order by srno", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                If Not Rst_GST.BOF Then Rst_GST.MoveFirst()
                While Rst_GST.EOF = False
                    CTN_Name = ""
                    CTN_Name = V_MSCode_Name(Rst_GST.Fields!MasterCode1.Value)
                    CTN_Name = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), ":", ""), "", "")
                    CTN_Name = Replace(Replace(CTN_Name, "Ø", " "), "±", " ")
                    CTN_Name2 = ""
                    ' CTN_Name2 is the name looked up from V137, and it follows every quantity and
                    ' rate: 10 and a name Box give ACTUALQTY 10 Box. Unlike the other names, Ø and
                    ' ± are removed here rather than replaced by spaces.
                    CTN_Name2 = V_MSCode_Name(Rst_GST.Fields!V137.Value)
                    CTN_Name2 = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name2, "&", " "), Chr(34), " "), "'", " "), Chr(34), " "), "<", " "), ">", " "), ":", ""), "", "")
                    CTN_Name2 = Replace(Replace(CTN_Name2, "Ø", ""), "±", "")
                    CTN_Series = ""
                    ' CTN_Series is looked up from V81 without clean-up, and it decides which of
                    ' the three inventory layouts below is written for this item.
                    CTN_Series = V_MSCode_Name(Rst_GST.Fields!V81.Value)
                    CTN_Name99 = V_MSCode_Name(Rst_GST.Fields!V137.Value)
                    Dim V_Rate1 As Double
                    V_Rate1 = 0
                    ' This is a unit rate net of V46. With V3 1000, V46 100 and V1 10, V_Rate1 is
                    ' (1000 - 100) / 10 = 90. A zero V1 leaves V_Rate1 at 0 instead of dividing by
                    ' zero.
                    If CDbl(Rst_GST.Fields!V1.Value) <> 0 Then V_Rate1 = (CDbl(Rst_GST.Fields!V3.Value) - CDbl(Rst_GST.Fields!V46.Value)) / CDbl(Rst_GST.Fields!V1.Value) * 1
                    Dim V_Amt As Double
                    V_Amt = 0
                    If Rst12.State = ObjectStateEnum.adStateOpen Then Rst12.Close()
                    Rst12.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' VatEnable picks the summary table, VAT or GST item-wise. The row is matched
                    ' on voucher and item srno, and its TaxableAmt becomes V_Amt; with no matching
                    ' row, V_Amt stays 0.
                    If Not VatEnable.Checked Then
                        Rst12.Open("select * from VchGSTSumItemWise where  VchCode = " & V_VchCode & " and itemsrno = " & Rst_GST.Fields!Srno.Value & "", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    ElseIf VatEnable.Checked Then
                        Rst12.Open("select * from VchVATSumItemWise where  VchCode = " & V_VchCode & " and itemsrno = " & Rst_GST.Fields!Srno.Value & "", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                    End If
                    If Rst12.RecordCount > 0 Then
                        V_Amt = Rst12.Fields!TaxableAmt.Value
                    End If
                    ''*******************GST TYPE INVOICE
                    If CTN_Series = "L/GST-TaxIncl." Or CTN_Series = "I/GST-TaxIncl." Or CTN_Series = "I/GST-18%" Or CTN_Series = "L/GST-18%" Then
                        If CTN_Series = "L/GST-TaxIncl." Or CTN_Series = "I/GST-TaxIncl." Then
                            Print(fileNumber2, "<ALLINVENTORYENTRIES.LIST>")
                            Print(fileNumber2, "<STOCKITEMNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") + "</STOCKITEMNAME>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>YES</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>YES</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISAUTONEGATE>No</ISAUTONEGATE>")
                            Print(fileNumber2, "<ISCUSTOMSCLEARANCE>No</ISCUSTOMSCLEARANCE>")
                            Print(fileNumber2, "<ISTRACKCOMPONENT>No</ISTRACKCOMPONENT>")
                            Print(fileNumber2, "<ISTRACKPRODUCTION>No</ISTRACKPRODUCTION>")
                            Print(fileNumber2, "<ISPRIMARYITEM>No</ISPRIMARYITEM>")
                            Print(fileNumber2, "<ISSCRAP>No</ISSCRAP>")

                            ' With V_Rate1 90 and CTN_Name2 Box, RATE reads 90/Box.
                            Print(fileNumber2, "<RATE>" & V_Rate1 * 1 & "/" & CTN_Name2 & "</RATE>")
                            ' In this layout, amounts and quantities are both negated. V_Amt 900
                            ' and V1 10 give AMOUNT -900 and ACTUALQTY -10 Box, and the batch
                            ' allocation repeats them.
                            Print(fileNumber2, "<AMOUNT>" & V_Amt * -1 & "</AMOUNT>")
                            Print(fileNumber2, "<ACTUALQTY> " & Rst_GST.Fields!V1.Value * -1 & " " & CTN_Name2 & "</ACTUALQTY>")
                            Print(fileNumber2, "<BILLEDQTY> " & Rst_GST.Fields!V1.Value * -1 & " " & CTN_Name2 & "</BILLEDQTY>")
                            Print(fileNumber2, "<INCLVATRATE>" & Rst_GST.Fields!V2.Value & "/" & CTN_Name2 & "</INCLVATRATE>")

                            ' Every item goes to the same fixed godown and batch names; only
                            ' amounts and quantities vary.
                            Print(fileNumber2, "<BATCHALLOCATIONS.LIST>")
                            Print(fileNumber2, "<GODOWNNAME>Main Location</GODOWNNAME>")
                            Print(fileNumber2, "<BATCHNAME>Primary Batch</BATCHNAME>")
                            Print(fileNumber2, "<INDENTNO/>")
                            Print(fileNumber2, "<ORDERNO/>")
                            Print(fileNumber2, "<TRACKINGNUMBER/>")
                            Print(fileNumber2, "<DYNAMICCSTISCLEARED>No</DYNAMICCSTISCLEARED>")
                            Print(fileNumber2, "<AMOUNT>" & V_Amt * -1 * 1 & "</AMOUNT>")
                            Print(fileNumber2, "<ACTUALQTY> " & Rst_GST.Fields!V1.Value * -1 & " " & CTN_Name2 & "</ACTUALQTY>")
                            Print(fileNumber2, "<BILLEDQTY> " & Rst_GST.Fields!V1.Value * -1 & " " & CTN_Name2 & "</BILLEDQTY>")
                            Print(fileNumber2, "<ADDITIONALDETAILS.LIST>        </ADDITIONALDETAILS.LIST>")
                            Print(fileNumber2, "<VOUCHERCOMPONENTLIST.LIST>        </VOUCHERCOMPONENTLIST.LIST>")
                            Print(fileNumber2, "</BATCHALLOCATIONS.LIST>")

                            Print(fileNumber2, "<ACCOUNTINGALLOCATIONS.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")

                            If Rst126.State = ObjectStateEnum.adStateOpen Then Rst126.Close()
                            If Rst126.State = ObjectStateEnum.adStateOpen Then Rst126.Close()
                            Rst126.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                            If Rst126.State = ObjectStateEnum.adStateOpen Then Rst126.Close()
                            Rst126.Open("Select cm1,cm6 from Tran1 where  VchCode = " & V_VchCode & "", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                            If Rst126.Fields!CM6.Value > 0 Then
                                Print(fileNumber2, "<LEDGERNAME>Purchase</LEDGERNAME>")
                            Else
                                Print(fileNumber2, "<LEDGERNAME>Purchase</LEDGERNAME>")

                            End If
                            Print(fileNumber2, "<GSTCLASS/>")
                            ' A tax-type name starting with L is written as Purchase Taxable; any
                            ' other name is written as interstate.
                            If CTN_Series = "L/GST-TaxIncl." Or UCase(Strings.Left(CTN_Series, 1)) = "L" Then
                                Print(fileNumber2, "<GSTOVRDNNATURE>Purchase Taxable</GSTOVRDNNATURE>")
                            Else
                                Print(fileNumber2, "<GSTOVRDNNATURE>Interstate Sales Taxable</GSTOVRDNNATURE>")
                            End If
                            ' V_Total3 is V_Amt negated, and it is negated again when printed, so
                            ' the accounting AMOUNT equals V_Amt. With V_Amt 900, the inventory
                            ' lines show -900 and this line shows 900.
                            Dim V_Total3 As Object
                            V_Total3 = 0
                            V_Total3 = V_Amt * -1
                            If CTN_Series = "L/GST-TaxIncl." Then V_Total3 = V_Amt * -1
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<AMOUNT>" & V_Total3 * -1 & "</AMOUNT>")


                            ' Four RATEDETAILS.LIST entries name the integrated, central, state
                            ' and cess duty heads, with no rate inside. The same four are written
                            ' in every layout.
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
                        ElseIf CTN_Series = "I/GST-18%" Or CTN_Series = "L/GST-18%" Then
                            Print(fileNumber2, "<ALLINVENTORYENTRIES.LIST>")
                            Print(fileNumber2, "<STOCKITEMNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") + "</STOCKITEMNAME>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISAUTONEGATE>No</ISAUTONEGATE>")
                            Print(fileNumber2, "<ISCUSTOMSCLEARANCE>No</ISCUSTOMSCLEARANCE>")
                            Print(fileNumber2, "<ISTRACKCOMPONENT>No</ISTRACKCOMPONENT>")
                            Print(fileNumber2, "<ISTRACKPRODUCTION>No</ISTRACKPRODUCTION>")
                            Print(fileNumber2, "<ISPRIMARYITEM>No</ISPRIMARYITEM>")
                            Print(fileNumber2, "<ISSCRAP>No</ISSCRAP>")

                            Print(fileNumber2, "<RATE>" & V_Rate1 * 1 & "/" & CTN_Name2 & "</RATE>")

                            Print(fileNumber2, "<AMOUNT>" & Rst_GST.Fields!V5.Value * 1 & "</AMOUNT>")
                            Print(fileNumber2, "<ACTUALQTY> " & Rst_GST.Fields!V1.Value * 1 & " " & CTN_Name2 & "</ACTUALQTY>")
                            Print(fileNumber2, "<BILLEDQTY> " & Rst_GST.Fields!V1.Value * 1 & " " & CTN_Name2 & "</BILLEDQTY>")
                            Print(fileNumber2, "<INCLVATRATE>" & Rst_GST.Fields!V2.Value & "/" & CTN_Name2 & "</INCLVATRATE>")

                            Print(fileNumber2, "<BATCHALLOCATIONS.LIST>")
                            Print(fileNumber2, "<GODOWNNAME>Main Location</GODOWNNAME>")
                            Print(fileNumber2, "<BATCHNAME>Primary Batch</BATCHNAME>")
                            Print(fileNumber2, "<INDENTNO/>")
                            Print(fileNumber2, "<ORDERNO/>")
                            Print(fileNumber2, "<TRACKINGNUMBER/>")
                            Print(fileNumber2, "<DYNAMICCSTISCLEARED>No</DYNAMICCSTISCLEARED>")
                            Print(fileNumber2, "<AMOUNT>" & Rst_GST.Fields!V3.Value * -1 & "</AMOUNT>")
                            Print(fileNumber2, "<ACTUALQTY> " & Rst_GST.Fields!V1.Value * 1 & " " & CTN_Name2 & "</ACTUALQTY>")
                            Print(fileNumber2, "<BILLEDQTY> " & Rst_GST.Fields!V1.Value * 1 & " " & CTN_Name2 & "</BILLEDQTY>")
                            Print(fileNumber2, "<ADDITIONALDETAILS.LIST>        </ADDITIONALDETAILS.LIST>")
                            Print(fileNumber2, "<VOUCHERCOMPONENTLIST.LIST>        </VOUCHERCOMPONENTLIST.LIST>")
                            Print(fileNumber2, "</BATCHALLOCATIONS.LIST>")

                            Print(fileNumber2, "<ACCOUNTINGALLOCATIONS.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            If Rst126.State = ObjectStateEnum.adStateOpen Then Rst126.Close()
                            Rst126.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                            If Rst126.State = ObjectStateEnum.adStateOpen Then Rst126.Close()
                            Rst126.Open("Select cm1,cm6 from Tran1 where  VchCode = " & V_VchCode & "", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                            CTN_Name99 = ""
                            If Rst126.Fields!CM6.Value > 0 Then
                                Print(fileNumber2, "<LEDGERNAME>Purchase</LEDGERNAME>")
                            Else
                                Print(fileNumber2, "<LEDGERNAME>Purchase</LEDGERNAME>")
                            End If
                            Print(fileNumber2, "<GSTCLASS/>")
                            ' The nature rule is the same as in the TaxIncl layout: I/GST-18% is
                            ' written as interstate and L/GST-18% as Purchase Taxable.
                            If CTN_Series = "L/GST-TaxIncl." Or UCase(Strings.Left(CTN_Series, 1)) = "L" Then
                                Print(fileNumber2, "<GSTOVRDNNATURE>Purchase Taxable</GSTOVRDNNATURE>")
                            Else
                                Print(fileNumber2, "<GSTOVRDNNATURE>Interstate Sales Taxable</GSTOVRDNNATURE>")
                            End If
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>NO</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>NO</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISCAPVATTAXALTERED>NO</ISCAPVATTAXALTERED>")
                            Print(fileNumber2, "<ISCAPVATNOTCLAIMED>NO</ISCAPVATNOTCLAIMED>")

                            Print(fileNumber2, "<AMOUNT>" & Rst_GST.Fields!V3.Value & "</AMOUNT>")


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
                    Else

                        ' This is the fallback amount when no summary row gave a TaxableAmt. V_Amt
                        ' becomes V1 times V2, negated, so V1 10 and V2 50 give -500, and the
                        ' inventory AMOUNT lines below print 500. A TaxableAmt that is exactly 0
                        ' is also replaced this way.
                        If V_Amt = 0 Then
                            V_Amt = Rst_GST.Fields!V1.Value * -1 * Rst_GST.Fields!V2.Value
                        End If
                        Print(fileNumber2, "<ALLINVENTORYENTRIES.LIST>")
                        Print(fileNumber2, "<STOCKITEMNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), Chr(34), " "), "<", " "), ">", " ") + "</STOCKITEMNAME>")
                        Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<ISAUTONEGATE>No</ISAUTONEGATE>")
                        Print(fileNumber2, "<ISCUSTOMSCLEARANCE>No</ISCUSTOMSCLEARANCE>")
                        Print(fileNumber2, "<ISTRACKCOMPONENT>No</ISTRACKCOMPONENT>")
                        Print(fileNumber2, "<ISTRACKPRODUCTION>No</ISTRACKPRODUCTION>")
                        Print(fileNumber2, "<ISPRIMARYITEM>No</ISPRIMARYITEM>")
                        Print(fileNumber2, "<ISSCRAP>No</ISSCRAP>")

                        ' Here RATE is V2 as stored, not V_Rate1, so V2 50 and a name Box give
                        ' 50/Box.
                        Print(fileNumber2, "<RATE>" & Rst_GST.Fields!V2.Value * 1 & "/" & CTN_Name2 & "</RATE>")

                        Print(fileNumber2, "<AMOUNT>" & V_Amt * -1 & "</AMOUNT>")
                        Print(fileNumber2, "<ACTUALQTY> " & Rst_GST.Fields!V1.Value * 1 & " " & CTN_Name2 & "</ACTUALQTY>")
                        Print(fileNumber2, "<BILLEDQTY> " & Rst_GST.Fields!V1.Value * 1 & " " & CTN_Name2 & "</BILLEDQTY>")
                        Print(fileNumber2, "<INCLVATRATE>" & Rst_GST.Fields!V2.Value & "/" & CTN_Name2 & "</INCLVATRATE>")

                        Print(fileNumber2, "<BATCHALLOCATIONS.LIST>")
                        Print(fileNumber2, "<GODOWNNAME>Main Location</GODOWNNAME>")
                        Print(fileNumber2, "<BATCHNAME>Primary Batch</BATCHNAME>")
                        Print(fileNumber2, "<INDENTNO/>")
                        Print(fileNumber2, "<ORDERNO/>")
                        Print(fileNumber2, "<TRACKINGNUMBER/>")
                        Print(fileNumber2, "<DYNAMICCSTISCLEARED>No</DYNAMICCSTISCLEARED>")
                        Print(fileNumber2, "<AMOUNT>" & V_Amt * -1 & "</AMOUNT>")
                        Print(fileNumber2, "<ACTUALQTY> " & Rst_GST.Fields!V1.Value * 1 & " " & CTN_Name2 & "</ACTUALQTY>")
                        Print(fileNumber2, "<BILLEDQTY> " & Rst_GST.Fields!V1.Value * 1 & " " & CTN_Name2 & "</BILLEDQTY>")
                        Print(fileNumber2, "<ADDITIONALDETAILS.LIST>        </ADDITIONALDETAILS.LIST>")
                        Print(fileNumber2, "<VOUCHERCOMPONENTLIST.LIST>        </VOUCHERCOMPONENTLIST.LIST>")
                        Print(fileNumber2, "</BATCHALLOCATIONS.LIST>")

                        Print(fileNumber2, "<ACCOUNTINGALLOCATIONS.LIST>")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=" & Chr(34) & "Number" & Chr(34) & ">")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                        Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                        If Rst126.State = ObjectStateEnum.adStateOpen Then Rst126.Close()
                        Rst126.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        If Rst126.State = ObjectStateEnum.adStateOpen Then Rst126.Close()
                        Rst126.Open("Select cm1,cm6 from Tran1 where  VchCode = " & V_VchCode & "", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                        ' The ledger name is fixed text, not looked up from the item, and this
                        ' layout writes no GSTOVRDNNATURE. The accounting AMOUNT is V_Amt as it
                        ' stands, opposite in sign to the inventory AMOUNT: V_Amt -500 prints 500
                        ' above and -500 here.
                        Print(fileNumber2, "<LEDGERNAME>Purchase</LEDGERNAME>")
                        Print(fileNumber2, "<GSTCLASS/>")
                        Print(fileNumber2, "")
                        Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                        Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                        Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                        Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<AMOUNT>" & V_Amt * 1 & "</AMOUNT>")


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
                    ' MoveNext advances to the next item row; each item row adds one
                    ' ALLINVENTORYENTRIES.LIST.
                    Rst_GST.MoveNext()
                End While

                ' The voucher and message are closed only after the last item, so every ledger and
                ' inventory entry of this voucher sits inside one VOUCHER element.
                Print(fileNumber2, "</VOUCHER>")
                Print(fileNumber2, "</TALLYMESSAGE>")


                ' Advancing here, after the closing tags, keeps the written vouchers in step with
                ' the header rows.
                Rst.MoveNext()
            End While


        End If
        ' Rst is closed whether or not any voucher was written; if the query never opened it, the
        ' error from Close is skipped by On Error Resume Next. fileNumber2 is left open for the
        ' caller.
        Rst.Close()
        If Rst125.State = ObjectStateEnum.adStateOpen Then Rst125.Close()
Loopend:
    End Function

End Class
