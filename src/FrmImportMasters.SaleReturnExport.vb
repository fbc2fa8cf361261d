Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum

Partial Public Class FrmImportMasters
    Inherits Form

    ''' <summary>
    ''' Writes one TALLYMESSAGE with a Credit Note voucher for each sales-return voucher dated
    ''' within the form's start and end dates. fileNumber2 must already be open for output, because
    ''' this function writes only these blocks to it.
    ''' </summary>
    Private Function XML_Inv_Sale_Return(ByVal V_Path As String)
        ' Under On Error Resume Next a failing statement is skipped and the next one runs. A
        ' failed query or field read leaves the recordset or variable as it was, and the XML is
        ' still written with whatever values it then holds.
        On Error Resume Next
        Dim I
        ' In VB.NET the As Double applies to both names, so J and K are both Double. J is the
        ' per-unit rate of one stock line and K is its amount. Both are reset to 0 at the start of
        ' each stock line, so no value carries over from the previous item.
        Dim J, K As Double
        ' Each name gets its own new Recordset. They are reused for every voucher, so each one is
        ' closed before it is opened again.
        Dim Rst, Rst1, Rst2, Rst3, Rst4, Rst5, Rst6, Rst7, Rst8, Rst9, Rst10, Rst11 As New ADODB.Recordset
        ' P_ID is a Long, so the Vchcode field is converted on assignment. It is then concatenated
        ' into each per-voucher SQL text as plain digits.
        Dim P_ID As Long

        Rst10.Close()
        ' A client-side cursor gives an exact RecordCount, which the status text and progress bar
        ' need. Recordsets opened with this cursor location behave as static snapshots whatever
        ' cursor type is requested.
        Rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' VchStartDate and VchEndDate are shared form fields, also set by XML_Inv_Sale and
        ' XML_AccVoucher. This function assigns them, but its own voucher query filters on TDATE
        ' and TDATE2.
        VchStartDate = Format(txtStartDateInv.Text, "dd-MM-yyyy")
        VchEndDate = Format(txtEndDateInv.Text, "dd-MM-yyyy")
        ' TDATE and TDATE2 are the strings GetDateString returns for the same two text boxes that
        ' XML_Inv_Sale parses with CDate. They are pasted into the voucher query as its lower and
        ' upper date bounds.
        TDATE = GetDateString(txtStartDateInv.Text)
        TDATE2 = GetDateString(txtEndDateInv.Text)

        If Rst.State = ADODB.ObjectStateEnum.adStateOpen Then Rst.Close()
        Rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rst.State = ADODB.ObjectStateEnum.adStateOpen Then Rst.Close()
        If Rst.State = ADODB.ObjectStateEnum.adStateOpen Then Rst.Close()

        ' Starting at 1 makes the first voucher show as "1 Out Of N" rather than 0.
        I = 1
        ' The progress bar is shown before the query runs. Its value is set inside the voucher
        ' loop from the share of vouchers already reached.
        ProgressBar1.Visible = True
        If Rst.State = ADODB.ObjectStateEnum.adStateOpen Then Rst1.Close()
        Rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The # delimiters are the Jet/Access date literal syntax. Every other database type gets
        ' the dates as quoted strings. Both forms include the start and end dates.
        If Dollar_Comp_Dets.DbType = 1 Then
            ' Trantype 0, SrNo 1 and VchType 3 give one header row per sales-return voucher. The
            ' vchno, vchcode ordering sets the order of the vouchers in the file.
            Rst.Open("select  *,(select narration1 from vchotherinfo where vchcode =  Tran2.VchCode ) as nar1 from Tran2 where " & _
                              " trantype = 0 " & _
                              "   and  srno = 1 " & _
                              "   and Vchtype = 3  and Dated>=#" & TDATE & "# And Dated<=#" & TDATE2 & "# order by vchno,vchcode", BusyConn, adOpenDynamic, adLockBatchOptimistic)
        Else
            Rst.Open("select  *,(select narration1 from vchotherinfo where vchcode =  Tran2.VchCode ) as nar1 from Tran2 where " & _
                              " trantype = 0 " & _
                              "   and  srno = 1 " & _
                              "   and Vchtype = 3  and Dated>='" & TDATE & "' And Dated<='" & TDATE2 & "' order by vchno,vchcode", BusyConn, adOpenDynamic, adLockBatchOptimistic)
        End If

        ' With no vouchers in the range, or when the query fails (as for a date it can't read),
        ' nothing is written, and the code goes straight to closing Rst.
        If Rst.State = ADODB.ObjectStateEnum.adStateOpen AndAlso (Not Rst.EOF And Not Rst.BOF) Then

            While Not Rst.EOF

                ' The voucher number comes from the Tran2 header row in Rst. With a client cursor
                ' RecordCount is the full count, so the third of twelve vouchers reads "(3 Out Of
                ' 12)".
                lblStatus.Text = "Please Wait Import Sale Return  " & Rst.Fields("Vchno").Value & " Voucher   (" & I & " Out Of " & Rst.RecordCount & ")"
                ' DoEvents lets the label and progress bar repaint during this long loop on the UI
                ' thread. It also lets other form events run while the export is still in
                ' progress.
                Application.DoEvents()
                Application.DoEvents()
                Application.DoEvents()
                ProgressBar1.Value = (I / CDbl(Rst.RecordCount)) * 100

                I = I + 1
                Application.DoEvents()
                Application.DoEvents()
                Application.DoEvents()

                ' P_ID is the voucher code. Every per-voucher query below is filtered on it by
                ' joining it into the SQL text as a number.
                P_ID = Rst.Fields("Vchcode").Value

                ' ADO raises an error when Open is called on a recordset that is already open.
                ' This State check (1 = open) followed by Close comes before every reopen in the
                ' loop.
                If Rst1.State = ADODB.ObjectStateEnum.adStateOpen Then Rst1.Close()
                ' ADO lets CursorLocation change only while a recordset is closed. That is why the
                ' open check and Close come before this assignment on every reopen in the loop.
                Rst1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst1.State = ADODB.ObjectStateEnum.adStateOpen Then Rst1.Close()
                Rst1.Open("Select * from Tran2 where (Trantype = 1) and VchCode = " & P_ID & " order by SrNo", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                If Rst9.State = ADODB.ObjectStateEnum.adStateOpen Then Rst9.Close()
                Rst9.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst9.State = ADODB.ObjectStateEnum.adStateOpen Then Rst9.Close()
                Rst9.Open("Select * from Tran2 where  VchCode = " & P_ID & "  and mastercode2 > 0 and srno = 1 order by srno", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                If Rst3.State = ADODB.ObjectStateEnum.adStateOpen Then Rst3.Close()
                Rst3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst3.State = ADODB.ObjectStateEnum.adStateOpen Then Rst3.Close()
                ' Rst3 holds the voucher's Tran1 row. Its VChno, V1, SeriesCode, Dated, Amount and
                ' V3 fields feed the header and the party line.
                Rst3.Open("Select * from Tran1 where  [VchCode] = " & P_ID, BusyConn, adOpenDynamic, adLockBatchOptimistic)


                If Rst7.State = ADODB.ObjectStateEnum.adStateOpen Then Rst7.Close()
                Rst7.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst7.State = ADODB.ObjectStateEnum.adStateOpen Then Rst7.Close()
                Rst7.Open("Select * from VchTransport where VchCode = " & P_ID, BusyConn, adOpenDynamic, adLockBatchOptimistic)

                ' Each voucher is its own TALLYMESSAGE block. It opens here and closes only after
                ' every party, tax, charge and stock entry, so each block in the file holds one
                ' complete voucher.
                Print(fileNumber2, "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">")

                ' REMOTEID and GUID are the same fixed prefix, then "0", then the voucher date as
                ' eight digits (yyyyMMdd), then the voucher code with no separator. The date part
                ' always has eight digits, so each date and code pair gives a distinct string, and
                ' re-exporting a voucher gives the same id. For example, code 4512 is appended
                ' straight after the eight date digits.
                Print(fileNumber2, "<VOUCHER REMOTEID=""de623080-fc75-4b74-905f-88845fe78909-0" & Format(Rst.Fields("Dated").Value, "yyyyMMdd") & Rst.Fields("Vchcode").Value & """" & " VCHKEY=""" & "de623080-fc75-4b74-905f-88845fe78909-0000a301:00000018" & """" & " VCHTYPE=""Credit Note" & """" & " ACTION=""Create" & """" & " OBJVIEW=""Invoice Voucher View" & """" & ">")
                ' An OLDAUDITENTRYIDS list holding -1 heads the voucher and also each ledger entry
                ' and accounting allocation below. It is written identically every time and
                ' depends on no data.
                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")

                ' DATE and GUID take Dated from the Tran2 header row in Rst. EFFECTIVEDATE and the
                ' invoice date-time fields take it from the Tran1 row in Rst3. Both rows belong to
                ' the same voucher code.
                Print(fileNumber2, "<DATE>" & Format(Rst.Fields("Dated").Value, "yyyyMMdd") & "</DATE>")
                Print(fileNumber2, "<GUID>de623080-fc75-4b74-905f-88845fe78909-0" & Format(Rst.Fields("Dated").Value, "yyyyMMdd") & Rst.Fields("Vchcode").Value & "</GUID>")


                If Rst5.State = ADODB.ObjectStateEnum.adStateOpen Then Rst5.Close()
                Rst5.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst5.State = ADODB.ObjectStateEnum.adStateOpen Then Rst5.Close()
                ' The state is found through the party master's V10 code. When nothing is found it
                ' is an empty string, which is still passed to V_StateName. The same value is
                ' written as both STATENAME and PLACEOFSUPPLY.
                Rst5.Open("select name from master1 where code = (select V10 from master1 as M1 where m1.Code = (select V1  from tran1 where vchcode = " & P_ID & "))", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                Dim V_State As String
                ' With a client cursor RecordCount is exact. A count of zero means the chain from
                ' voucher to party to state master found no row.
                If Rst5.RecordCount > 0 Then
                    V_State = Rst5.Fields("Name").Value
                Else
                    V_State = ""
                End If
                V_State = V_StateName(V_State)
                Print(fileNumber2, "<STATENAME>" & V_State & "</STATENAME>")

                ' LTrim drops only leading spaces from the voucher number, so a stored "  42"
                ' becomes "Being Bill No.42" and any trailing spaces stay. VOUCHERNUMBER and
                ' REFERENCE use the same LTrim value.
                Print(fileNumber2, "<NARRATION>Being Bill No." & LTrim(Rst3.Fields("VChno").Value) & "</NARRATION>")

                CTN_Name = ""
                ' The party is the Tran1 V1 master code, turned into a name by V_MSCode_Name.
                ' CTN_Name is cleared first, so if the lookup raises an error under On Error
                ' Resume Next it stays empty rather than keeping the previous voucher's name.
                CTN_Name = V_MSCode_Name(Rst3.Fields("V1").Value)

                ' &, < and > cannot appear unescaped in XML text, and the name is written as
                ' element text, so these characters and both quote characters become spaces and
                ' colons are removed. Running the same replacements again later on the same string
                ' changes nothing.
                CTN_Name = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), """", " "), "'", " "), """", " "), "<", " "), ">", " "), ":", ""), "", "")
                ' Two further characters become spaces after the XML replacements. For stock item
                ' names the same two characters are removed rather than replaced.
                CTN_Name = Replace(Replace(CTN_Name, "Ø", " "), "±", " ")
                CTN_Series = ""
                ' CTN_Series is cleared first for the same reason as CTN_Name. The series master's
                ' name becomes VOUCHERTYPENAME, so the voucher type comes from the series while
                ' the VCHTYPE attribute stays fixed.
                CTN_Series = V_MSCode_Name(Rst3.Fields("SeriesCode").Value)

                ' PARTYNAME, PARTYLEDGERNAME, BASICBASEPARTYNAME, BASICBUYERNAME and the party
                ' LEDGERNAME all come from the same cleaned name, so they always match.
                Print(fileNumber2, "<PARTYNAME>" & Replace(CTN_Name, "&", " ") & "</PARTYNAME>")
                Print(fileNumber2, "<VOUCHERTYPENAME>" & CTN_Series & "</VOUCHERTYPENAME>")
                Print(fileNumber2, "<VOUCHERNUMBER>" & LTrim(Rst3.Fields("Vchno").Value) & "</VOUCHERNUMBER>")
                Print(fileNumber2, "<REFERENCE>" & LTrim(Rst3.Fields("Vchno").Value) & "</REFERENCE>")
                Print(fileNumber2, "<PARTYLEDGERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), """", " "), "<", " "), ">", " ") & "</PARTYLEDGERNAME>")

                Print(fileNumber2, "<BASICBASEPARTYNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), """", " "), "<", " "), ">", " ") & "</BASICBASEPARTYNAME>")

                ' These fixed flags and empty elements are written the same way for every voucher
                ' and depend on no field. The leading spaces before CSTFORMISSUETYPE are
                ' whitespace between elements, not part of any value.
                Print(fileNumber2, "       <CSTFORMISSUETYPE/>")
                Print(fileNumber2, "<CSTFORMRECVTYPE/>")
                Print(fileNumber2, "<FBTPAYMENTTYPE>Default</FBTPAYMENTTYPE>")
                Print(fileNumber2, "<PERSISTEDVIEW>Invoice Voucher View</PERSISTEDVIEW>")
                Print(fileNumber2, "<PLACEOFSUPPLY>" & V_State & "</PLACEOFSUPPLY>")
                Print(fileNumber2, "<BASICBUYERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), """", " "), "<", " "), ">", " ") & "</BASICBUYERNAME>")
                ' The invoice and removal date-times are the Tran1 date in yyyyMMdd form followed
                ' by the fixed text " at 11:26". Every voucher therefore gets the same time of
                ' day, for example a date of 20240115 gives "20240115 at 11:26".
                Print(fileNumber2, "<BASICDATETIMEOFINVOICE>" & Format(Rst3.Fields("Dated").Value, "yyyyMMdd") & " at 11:26" & "</BASICDATETIMEOFINVOICE>")
                Print(fileNumber2, "<BASICDATETIMEOFREMOVAL>" & Format(Rst3.Fields("Dated").Value, "yyyyMMdd") & " at 11:26" & "</BASICDATETIMEOFREMOVAL>")
                Print(fileNumber2, "<VCHGSTCLASS/>")
                Print(fileNumber2, "<DIFFACTUALQTY>No</DIFFACTUALQTY>")
                Print(fileNumber2, "<AUDITED>No</AUDITED>")
                Print(fileNumber2, "<FORJOBCOSTING>No</FORJOBCOSTING>")
                Print(fileNumber2, "<ISOPTIONAL>No</ISOPTIONAL>")
                Print(fileNumber2, "<EFFECTIVEDATE>" & Format(Rst3.Fields("Dated").Value, "yyyyMMdd") & "</EFFECTIVEDATE>")
                Print(fileNumber2, "<ISFORJOBWORKIN>No</ISFORJOBWORKIN>")
                Print(fileNumber2, "<ALLOWCONSUMPTION>No</ALLOWCONSUMPTION>")
                Print(fileNumber2, "<USEFORINTEREST>No</USEFORINTEREST>")
                Print(fileNumber2, "<USEFORGAINLOSS>No</USEFORGAINLOSS>")
                Print(fileNumber2, "<USEFORGODOWNTRANSFER>No</USEFORGODOWNTRANSFER>")
                Print(fileNumber2, "<USEFORCOMPOUND>No</USEFORCOMPOUND>")
                Print(fileNumber2, "<EXCISEOPENING>No</EXCISEOPENING>")
                Print(fileNumber2, "<USEFORFINALPRODUCTION>No</USEFORFINALPRODUCTION>")
                Print(fileNumber2, "<ISCANCELLED>No</ISCANCELLED>")
                Print(fileNumber2, "<HASCASHFLOW>Yes</HASCASHFLOW>")
                Print(fileNumber2, "<ISPOSTDATED>No</ISPOSTDATED>")
                Print(fileNumber2, "<USETRACKINGNUMBER>No</USETRACKINGNUMBER>")
                Print(fileNumber2, "<ISINVOICE>Yes</ISINVOICE>")
                Print(fileNumber2, " <MFGJOURNAL>No</MFGJOURNAL>")
                Print(fileNumber2, "<HASDISCOUNTS>No</HASDISCOUNTS>")
                Print(fileNumber2, "<ASPAYSLIP>No</ASPAYSLIP>")
                Print(fileNumber2, "<ISCOSTCENTRE>No</ISCOSTCENTRE>")
                Print(fileNumber2, "<ISSTXNONREALIZEDVCH>No</ISSTXNONREALIZEDVCH>")
                Print(fileNumber2, "<ISEXCISEMANUFACTURERON>No</ISEXCISEMANUFACTURERON>")
                Print(fileNumber2, "<ISBLANKCHEQUE>No</ISBLANKCHEQUE>")
                Print(fileNumber2, "<ISDELETED>No</ISDELETED>")
                Print(fileNumber2, "<ASORIGINAL>No</ASORIGINAL>")
                Print(fileNumber2, "<VCHISFROMSYNC>No</VCHISFROMSYNC>")
                ' MASTERID and VOUCHERKEY are the same literal values in every voucher written.
                ' The per-voucher identity is carried only by REMOTEID and GUID.
                Print(fileNumber2, "<MASTERID> 180159</MASTERID>")
                Print(fileNumber2, "<VOUCHERKEY>178838143238152</VOUCHERKEY>")

                ' The party entry is the first ledger entry of the voucher. It stays open until
                ' every bill allocation for the party has been written inside it.
                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                Print(fileNumber2, "<LEDGERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), """", " "), "<", " "), ">", " ") & "</LEDGERNAME>")
                Print(fileNumber2, "<GSTCLASS/>")
                ' The party line is marked not deemed positive and carries the Tran1 Amount with
                ' its stored sign, since the * 1 changes nothing. XML_Inv_Sale instead marks its
                ' party Yes and negates the amount.
                Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")

                ' These party flags use upper-case YES and NO, while most flags elsewhere in this
                ' function use Yes and No. The text is written exactly as given.
                Print(fileNumber2, "<ISPARTYLEDGER>YES</ISPARTYLEDGER>")
                Print(fileNumber2, "<ISCAPVATTAXALTERED>NO</ISCAPVATTAXALTERED>")
                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>YES</ISLASTDEEMEDPOSITIVE>")
                Print(fileNumber2, "<ISCAPVATNOTCLAIMED>NO</ISCAPVATNOTCLAIMED>")

                ' FormatNumber rounds to V_TXTDecimal places, with no digit grouping. For example,
                ' 12345.5 at 2 places gives 12345.50.
                Print(fileNumber2, "<AMOUNT>" & FormatNumber((CDbl(Rst3.Fields("Amount").Value) * 1), V_TXTDecimal, , , TriState.False) & "</AMOUNT>")

                Rst6.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst6.State = ADODB.ObjectStateEnum.adStateOpen Then Rst6.Close()
                ' Bill references for the party come from MasterOpening rows for this voucher with
                ' mastertype 0 and ItemSrno 0. All of them must be written before the party
                ' LEDGERENTRIES.LIST is closed.
                Rst6.Open("Select * from MasterOpening where mastertype = 0 and VchCode = " & P_ID & " and ItemSrno = 0  ", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                ' With no bill rows, the party entry closes with no allocations inside it. This
                ' MasterOpening query has no ORDER BY, unlike the one in XML_Inv_Sale, so
                ' allocations appear in whatever order the database returns them.
                If Rst6.RecordCount > 0 Then
                    While Not Rst6.EOF

                        ' A row with an empty No writes no bill allocation.
                        If Len(LTrim(Rst6.Fields("No").Value)) > 0 Then
                            ' The empty SERVICETAXDETAILS and BANKALLOCATIONS lists are written
                            ' before each bill allocation. A party with two bills therefore gets
                            ' two pairs of them inside the single party entry.
                            Print(fileNumber2, "<SERVICETAXDETAILS.LIST></SERVICETAXDETAILS.LIST>")
                            Print(fileNumber2, "<BANKALLOCATIONS.LIST></BANKALLOCATIONS.LIST>")
                            Print(fileNumber2, "<BILLALLOCATIONS.LIST>")
                            ' The test above reads the No column, but the Name written here is
                            ' Refno, trimmed on both sides. A row with a non-empty No and a blank
                            ' Refno therefore writes an empty Name element.
                            Print(fileNumber2, "<Name>" & Trim(Rst6.Fields("Refno").Value) & "</Name>")

                            ' Both "New Ref." and "Advance" map to New Ref and "Adj. Ref." maps to
                            ' Agst Ref. Any other method writes no BILLTYPE element.
                            If Rst6.Fields("Method").Value = "New Ref." Then
                                Print(fileNumber2, "<BILLTYPE>New Ref</BILLTYPE>")
                            ElseIf Rst6.Fields("Method").Value = "Adj. Ref." Then
                                Print(fileNumber2, "<BILLTYPE>Agst Ref</BILLTYPE>")
                            ElseIf Rst6.Fields("Method").Value = "Advance" Then
                                Print(fileNumber2, "<BILLTYPE>New Ref</BILLTYPE>")
                            End If

                            Print(fileNumber2, "<TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>")
                            ' The bill amount is negated, so a stored 500 is written as -500.
                            Print(fileNumber2, "<AMOUNT>" & Rst6.Fields("Amount").Value * -1 & "</AMOUNT>")
                            Print(fileNumber2, "<INTERESTCOLLECTION.LIST> </INTERESTCOLLECTION.LIST>")
                            Print(fileNumber2, "<STBILLCATEGORIES.LIST> </STBILLCATEGORIES.LIST>")
                            Print(fileNumber2, "</BILLALLOCATIONS.LIST>  ")
                        End If
                        ' MoveNext runs for skipped rows too, so a row with an empty No does not
                        ' stall the loop.
                        Rst6.MoveNext()
                    End While
                End If

                ' Closing the party entry only here, after the last bill row, keeps every
                ' allocation nested inside it.
                Print(fileNumber2, "</LEDGERENTRIES.LIST>")

                ' V_ItemName has no declared type, so it is an Object. It holds the sale type name
                ' used by the string tests below, and stays empty when the voucher's Tran1 row is
                ' not found.
                Dim V_ItemName
                V_ItemName = ""

                If Rst8.State = ADODB.ObjectStateEnum.adStateOpen Then Rst8.Close()
                Rst8.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst8.State = ADODB.ObjectStateEnum.adStateOpen Then Rst8.Close()
                ' V3 on the voucher's Tran1 row names the sale type. That name decides whether tax
                ' totals come from GSTSummary or from the d columns of Tran2 rows with RecType 2
                ' or 7.
                Rst8.Open("select * from tran1 where  VchCode = " & P_ID & "  ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                If Rst8.RecordCount > 0 Then
                    CTN_Name = ""
                    CTN_Name = V_MSCode_Name(Rst8.Fields("V3").Value)
                    V_ItemName = CTN_Name
                End If


                If Rst2.State = ADODB.ObjectStateEnum.adStateOpen Then Rst2.Close()
                Rst2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst2.State = ADODB.ObjectStateEnum.adStateOpen Then Rst2.Close()
                If Rst2.State = ADODB.ObjectStateEnum.adStateOpen Then Rst2.Close()

                ' Central-ItemWise and I/GST-ItemWise are the two sale types that later read
                ' IGSTTotal, and both are in this list. IGSTTotal is therefore read only when it
                ' comes from this GSTSummary query, since the Tran2 query in the Else branch has
                ' no such column.
                If V_ItemName = "L/GST-ItemWise" Or V_ItemName = "I/GST-ItemWise" Or V_ItemName = "Central-ItemWise" Or _
                V_ItemName = "GST SALES" Or V_ItemName = "I/GST-MultiRate EXP" Or V_ItemName = "I/GST-18% EXP" Or _
                V_ItemName = "GST-ItemWise" Or V_ItemName = "IGST-ItemWise" Then
                    ' The GSTSummary sums cover every row of this voucher. For example, SGST rows
                    ' of 45 and 45 give sgstTotal 90, which the CGST and SGST lines below both
                    ' use.
                    Rst2.Open("Select sum(Sgstamt ) as sgstTotal,sum(Cgstamt * 1) as CgstTotal," & _
                  "sum(IGSTAmt * 1) as IGSTTotal,sum(AcessAmt) as CessTotal," & _
                  "sum(SurchargeAmt) as VSurchamt from GSTSummary where " & _
                  " VchCode = " & P_ID & " ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                Else
                    ' For the other sale types, CgstTotal is sum(d14), sgstTotal is sum(d34) and
                    ' CessTotal adds d16 and d37 on each RecType 2 or 7 row. VSurchamt is sum(0),
                    ' so whenever rows match it is zero and the surcharge test below fails.
                    Rst2.Open("Select sum(d34) as sgstTotal,sum(d14) as CgstTotal," & _
                 "sum(d16 + d37) as CessTotal," & _
                 "sum(0) as VSurchamt from Tran2 where (RecType = 2 or rectype = 7 ) and VchCode = " & P_ID & " ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                End If

                ' Each query in this branch is a single aggregate with no GROUP BY, so it returns
                ' one row. The loop below therefore runs once per voucher.
                If Not Rst2.BOF Then
                    Rst2.MoveFirst()
                End If

                While Not Rst2.EOF
                    V_ItemName = ""

                    ' V_ItemName is cleared and reloaded from the same Tran1 row, so it has the
                    ' same value that chose the tax query above.
                    If Rst8.State = ADODB.ObjectStateEnum.adStateOpen Then Rst8.Close()
                    Rst8.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    If Rst8.State = ADODB.ObjectStateEnum.adStateOpen Then Rst8.Close()
                    Rst8.Open("select * from tran1 where  VchCode = " & P_ID & " ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                    If Rst8.RecordCount > 0 Then
                        CTN_Name = ""
                        CTN_Name = V_MSCode_Name(Rst8.Fields("V3").Value)
                        V_ItemName = CTN_Name
                    End If

                    CTN_Name2 = ""

                    ' CTN_Name2 is the sale type from the voucher header row in Rst3. It only
                    ' keeps the three listed names out of the CGST/SGST output.
                    CTN_Name2 = V_MSCode_Name(Rst3.Fields("V3").Value)

                    ' Only these eight sale type names take the CGST, SGST and IGST branch. Every
                    ' other name goes to the Else branch below, including GST SALES and
                    ' IGST-ItemWise from the GSTSummary list, and there CgstTotal is written under
                    ' the IGST ledger.
                    If V_ItemName = "L/GST-TaxIncl." Or V_ItemName = "I/GST-TaxIncl." Or _
                    V_ItemName = "L/GST-ItemWise" Or V_ItemName = "I/GST-ItemWise" Or _
                    V_ItemName = "Local-ItemWise" Or V_ItemName = "Central-ItemWise" Or _
                    V_ItemName = "I/GST-TaxIncl. V" Or V_ItemName = "I/GST-ItemWise V" Then

                        ' And binds tighter than Or here, so this reads as (sgstTotal > 0 and
                        ' CTN_Name2 is none of the three listed names) or V_ItemName is one of the
                        ' four item-wise names. The item-wise types therefore write tax lines even
                        ' when sgstTotal is zero.
                        If (CDbl(Rst2.Fields("sgstTotal").Value) > 0) And (CTN_Name2 <> "I/GST-TaxIncl.") And _
                        (CTN_Name2 <> "I/GST-5%") And (CTN_Name2 <> "I/GST-TaxIncl. V") Or _
                       V_ItemName = "L/GST-ItemWise" Or V_ItemName = "I/GST-ItemWise" Or _
                        V_ItemName = "Local-ItemWise" Or V_ItemName = "Central-ItemWise" Then

                            ' The CGST line is marked deemed positive. Like every tax line here
                            ' except the surcharge, it carries the fixed PREVINVTOTALNUM of " 10".
                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            Print(fileNumber2, "<LEDGERNAME>" & "CGST" & "</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>YES</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>YES</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                            ' Both AMOUNT and VATEXPAMOUNT come from sgstTotal. AMOUNT is negated
                            ' and VATEXPAMOUNT is not, so a total of 90 gives -90 and 90.
                            Print(fileNumber2, "<AMOUNT>" & CDbl(Rst2.Fields("sgstTotal").Value) * -1 & "</AMOUNT>")

                            Print(fileNumber2, "<VATEXPAMOUNT>" & CDbl(Rst2.Fields("sgstTotal").Value) * 1 & "</VATEXPAMOUNT>")

                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")


                            ' Inside this block, Central-ItemWise writes an IGST line from
                            ' IGSTTotal and every other type writes an SGST line. The Else branch
                            ' handles I/GST-ItemWise, which writes IGST from IGSTTotal as well.
                            If V_ItemName <> "I/GST-ItemWise" Then
                                ' The SGST line is written for every name in the eight-name list
                                ' except the two item-wise names handled separately,
                                ' Central-ItemWise and I/GST-ItemWise. For example, L/GST-TaxIncl.
                                ' with sgstTotal 90 writes CGST -90 and SGST -90.
                                If V_ItemName <> "Central-ItemWise" Then
                                    Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                    Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                    Print(fileNumber2, "<LEDGERNAME>" & "SGST" & "</LEDGERNAME>")
                                    Print(fileNumber2, "<GSTCLASS/>")
                                    Print(fileNumber2, "<ISDEEMEDPOSITIVE>YES</ISDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                    Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                    Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                    Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>YES</ISLASTDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                                    Print(fileNumber2, "<AMOUNT>" & CDbl(Rst2.Fields("sgstTotal").Value) * -1 & "</AMOUNT>")

                                    Print(fileNumber2, "<VATEXPAMOUNT>" & CDbl(Rst2.Fields("sgstTotal").Value) & "</VATEXPAMOUNT>")

                                    Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                                ElseIf V_ItemName = "Central-ItemWise" Then
                                    Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                    Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                    Print(fileNumber2, "<LEDGERNAME>" & "IGST" & "</LEDGERNAME>")
                                    Print(fileNumber2, "<GSTCLASS/>")
                                    Print(fileNumber2, "<ISDEEMEDPOSITIVE>YES</ISDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                    Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                    Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                    Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>YES</ISLASTDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                                    Print(fileNumber2, "<AMOUNT>" & Rst2.Fields("IGSTTotal").Value * -1 & "</AMOUNT>")
                                    Print(fileNumber2, "<VATEXPAMOUNT>" & Rst2.Fields("IGSTTotal").Value & "</VATEXPAMOUNT>")
                                    Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                                End If

                            Else
                                If V_ItemName = "I/GST-ItemWise" Or V_ItemName = "I/GST-5%" Or V_ItemName = "Central-ItemWise" Then
                                    ' The I/GST-ItemWise IGST line differs from the
                                    ' Central-ItemWise one only in marking ISDEEMEDPOSITIVE and
                                    ' ISLASTDEEMEDPOSITIVE as No. Both write the negated
                                    ' IGSTTotal, so 180 becomes AMOUNT -180 with VATEXPAMOUNT 180.
                                    Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                    Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                    Print(fileNumber2, "<LEDGERNAME>" & "IGST" & "</LEDGERNAME>")
                                    Print(fileNumber2, "<GSTCLASS/>")
                                    Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                    Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                    Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                    Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                                    Print(fileNumber2, "<AMOUNT>" & Rst2.Fields("IGSTTotal").Value * -1 & "</AMOUNT>")

                                    Print(fileNumber2, "<VATEXPAMOUNT>" & Rst2.Fields("IGSTTotal").Value & "</VATEXPAMOUNT>")
                                    Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                                End If
                            End If


                            ' The Cess line is written only for a positive total, and its amount
                            ' keeps its sign. For example, a CessTotal of 12 is written as 12.
                            If CDbl(Rst2.Fields("CessTotal").Value) > 0 Then
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>" & "Cess" & "</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                                Print(fileNumber2, "<AMOUNT>" & Rst2.Fields("CessTotal").Value * 1 & "</AMOUNT>")

                                Print(fileNumber2, "<VATEXPAMOUNT>" & Rst2.Fields("CessTotal").Value & "</VATEXPAMOUNT>")
                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            End If
                            ' The surcharge line is written only for a positive total, and it is
                            ' negated and formatted. For example, 7 at 2 places gives -7.00.
                            If CDbl(Rst2.Fields("VSurchamt").Value) > 0 Then
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>" & "Add. Cess on GST Input" & "</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                ' In the surcharge line, PREVINVTOTALNUM carries the negated,
                                ' formatted surcharge instead of the fixed 10 used on the other
                                ' tax lines.
                                Print(fileNumber2, "<PREVINVTOTALNUM>" & FormatNumber(Rst2.Fields("VSurchamt").Value * -1, V_TXTDecimal, , , TriState.False) & "</PREVINVTOTALNUM>")
                                Print(fileNumber2, "<AMOUNT>" & FormatNumber(Rst2.Fields("VSurchamt").Value * -1, V_TXTDecimal, , , TriState.False) & "</AMOUNT>")
                                Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(Rst2.Fields("VSurchamt").Value * -1, V_TXTDecimal, , , TriState.False) & "</VATEXPAMOUNT>")
                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            End If
                        End If

                    Else
                        ' For sale types outside the eight names, a positive CgstTotal writes a
                        ' single IGST line with AMOUNT -CgstTotal and VATEXPAMOUNT CgstTotal. The
                        ' Cess and surcharge lines are nested inside this test, so when CgstTotal
                        ' is zero neither is written, even if positive.
                        If Rst2.Fields("CgstTotal").Value > 0 Then
                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            Print(fileNumber2, "<LEDGERNAME>" & "IGST" & "</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>YES</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>YES</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                            Print(fileNumber2, "<AMOUNT>" & Rst2.Fields("CgstTotal").Value * -1 & "</AMOUNT>")

                            Print(fileNumber2, "<VATEXPAMOUNT>" & Rst2.Fields("CgstTotal").Value & "</VATEXPAMOUNT>")

                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            ' Unlike the Cess line in the branch above, this one is negated. A
                            ' CessTotal of 12 gives AMOUNT -12 and VATEXPAMOUNT 12, and the line
                            ' is marked not deemed positive.
                            If Rst2.Fields("CessTotal").Value > 0 Then
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>" & "Cess" & "</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                                Print(fileNumber2, "<AMOUNT>" & Rst2.Fields("CessTotal").Value * -1 & "</AMOUNT>")

                                Print(fileNumber2, "<VATEXPAMOUNT>" & Rst2.Fields("CessTotal").Value & "</VATEXPAMOUNT>")
                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            End If
                            ' This is the same formatted, negated surcharge line as in the branch
                            ' above. Here it is reached only when CgstTotal is also positive.
                            If CDbl(Rst2.Fields("VSurchamt").Value) > 0 Then

                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>" & "Add. Cess on GST Input" & "</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>Yes</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM>" & FormatNumber(Rst2.Fields("VSurchamt").Value * -1, V_TXTDecimal, , , TriState.False) & "</PREVINVTOTALNUM>")
                                Print(fileNumber2, "<AMOUNT>" & FormatNumber(Rst2.Fields("VSurchamt").Value * -1, V_TXTDecimal, , , TriState.False) & "</AMOUNT>")
                                Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(Rst2.Fields("VSurchamt").Value * -1, V_TXTDecimal, , , TriState.False) & "</VATEXPAMOUNT>")
                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            End If
                        End If
                    End If

                    ' The aggregate query has one row, so this MoveNext reaches EOF and the tax
                    ' loop ends.
                    Rst2.MoveNext()
                End While

                ' A Dim with New inside the loop body runs on every pass. Each voucher therefore
                ' gets a fresh Rst12, which is closed again before the next voucher.
                Dim Rst12 As New ADODB.Recordset
                Rst12.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst12.State = ADODB.ObjectStateEnum.adStateOpen Then Rst12.Close()
                ' Charges are the Tran2 rows with TranType 2 and a non-zero V26 for this voucher,
                ' and the ledger name is the first Master1 name for MasterCode1. When there are no
                ' rows, no charge lines are written.
                Rst12.Open("Select MasterCode1,(Select Top 1 Name From Master1  Where Code=MasterCode1) as BsName,V3  From Tran2 Where Trantype =2  and V26<>0 and VchCode=" & P_ID, BusyConn, adOpenDynamic, adLockBatchOptimistic)
                ' An empty If branch is all the zero-row case needs: it skips the loop and no
                ' charge line is written.
                If Rst12.RecordCount = 0 Then
                Else
                    While Rst12.EOF = False
                        ' A charge with a negative V3 is marked not deemed positive with AMOUNT
                        ' -V3. For example, V3 = -25 gives AMOUNT 25.00 and VATEXPAMOUNT -25.00.
                        ' Charges use a fixed two decimals, not V_TXTDecimal.
                        If Rst12.Fields("V3").Value < 0 Then

                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            ' BsName is written as Master1 holds it, without the character
                            ' replacements applied to the party and item names.
                            Print(fileNumber2, "<LEDGERNAME>" & Rst12.Fields("BsName").Value & "</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                            Print(fileNumber2, "<AMOUNT>" & FormatNumber(Rst12.Fields("v3").Value * -1, 2, , , TriState.False) & "</AMOUNT>")

                            Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(Rst12.Fields("v3").Value, 2, , , TriState.False) & "</VATEXPAMOUNT>")
                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                        Else
                            ' For V3 of zero or more, the minus sign is literal text before the
                            ' formatted value. V3 = 25 gives AMOUNT -25.00 and VATEXPAMOUNT 25.00,
                            ' and V3 = 0 gives -0.00. These lines are marked deemed positive.
                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            Print(fileNumber2, "<LEDGERNAME>" & Rst12.Fields("BsName").Value & "</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                            Print(fileNumber2, "<AMOUNT>-" & FormatNumber(Rst12.Fields("V3").Value, 2, , , TriState.False) & "</AMOUNT>")
                            Print(fileNumber2, "<VATEXPAMOUNT>" & FormatNumber(Rst12.Fields("V3").Value, 2, , , TriState.False) & "</VATEXPAMOUNT>")
                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                        End If
                        Rst12.MoveNext()

                    End While
                End If
                If Rst12.State = ADODB.ObjectStateEnum.adStateOpen Then Rst12.Close()

                ' Rst2 is reused for the charge query and must be closed before it can be opened
                ' with new SQL text.
                If Rst2.State = ADODB.ObjectStateEnum.adStateOpen Then Rst2.Close()
                Rst2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst2.State = ADODB.ObjectStateEnum.adStateOpen Then Rst2.Close()

                ' When SkipDiscount is ticked, the query also leaves out any mastertype 9 master
                ' named exactly 'Discount'. Otherwise only mastertype 9 masters with B6 = 0 are
                ' read.
                If SkipDiscount.Checked = False Then
                    ' negpos is the V1 of the charge's own master, read for each row by a
                    ' correlated subquery. The IN list keeps only charges whose master has
                    ' mastertype 9 and B6 = 0, in srno order.
                    Rst2.Open("select *,(select V1 from master1 where master1.code = tran2.mastercode1) as negpos  from Tran2 where Trantype = 2 and mastercode1 in (select code  from master1 where  mastertype = 9 and B6= 0) and VchCode = " & P_ID & "   order by srno", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                Else
                    Rst2.Open("select *,(select V1 from master1 where master1.code = tran2.mastercode1) as negpos  from Tran2 where Trantype = 2 and mastercode1 in (select code  from master1 where  mastertype = 9 and B6= 0) and VchCode = " & P_ID & " and mastercode1 Not in (select code  from master1 where  mastertype = 9 and Name = 'Discount')  order by srno", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                End If

                If Not Rst2.BOF Then Rst2.MoveFirst()
                While Not Rst2.EOF
                    CTN_Name = ""
                    CTN_Name = V_MSCode_Name(Rst2.Fields("MasterCode1").Value)
                    Dim V_Val As Double
                    ' The charge name gets the same cleaning as the party name. This keeps
                    ' XML-special characters out of LEDGERNAME and makes the exact-name tests
                    ' below compare against cleaned text.
                    CTN_Name = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), """", " "), "'", " "), """", " "), "<", " "), ">", " "), ":", ""), "", "")
                    CTN_Name = Replace(Replace(CTN_Name, "Ø", " "), "±", " ")
                    ' Lines for "TDS (on Sale of Goods)" are never written. The name is compared
                    ' after cleaning, which leaves this name unchanged.
                    If CTN_Name <> "TDS (on Sale of Goods)" Then
                        V_Val = 0
                        V_Val = Rst2.Fields("V3").Value
                        If V_Val < 0 Then V_Val = V_Val * -1

                        ' A negpos of 1 (V1 on the charge's master) writes the charge with its
                        ' sign flipped. For example, V3 = 50 gives AMOUNT and PREVAMOUNT -50 and
                        ' PREVINVTOTALAMT 50.
                        If Rst2.Fields("negpos").Value = 1 Then

                            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            ' These five Replace calls repeat part of the cleaning above and
                            ' change nothing, so LEDGERNAME is the cleaned master name.
                            Print(fileNumber2, "<LEDGERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), """", " "), "<", " "), ">", " ") & "</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>YES</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISCAPVATTAXALTERED>No</ISCAPVATTAXALTERED>")
                            Print(fileNumber2, "<ISCAPVATNOTCLAIMED>No</ISCAPVATNOTCLAIMED>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>YES</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                            Print(fileNumber2, "<AMOUNT>" & Rst2.Fields("V3").Value * -1 & "</AMOUNT>")
                            Print(fileNumber2, "<PREVAMOUNT>" & Rst2.Fields("V3").Value * -1 & "</PREVAMOUNT>")
                            ' PREVINVTOTALAMT keeps the stored sign of V3, while AMOUNT and
                            ' PREVAMOUNT are negated.
                            Print(fileNumber2, "<PREVINVTOTALAMT>" & Rst2.Fields("V3").Value & "</PREVINVTOTALAMT>")

                            Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                        Else

                            ' A positive charge is written with a positive amount unless its name
                            ' is exactly "Discount". A positive "Discount" line is not written at
                            ' all.
                            If Rst2.Fields("V3").Value > 0 Then
                                If CTN_Name <> "Discount" Then
                                    Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                    Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                    Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")

                                    Print(fileNumber2, "<LEDGERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), """", " "), "<", " "), ">", " ") & "</LEDGERNAME>")
                                    Print(fileNumber2, "<GSTCLASS/>")
                                    Print(fileNumber2, "<ISDEEMEDPOSITIVE>YES</ISDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                    Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                    Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")

                                    Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>YES</ISLASTDEEMEDPOSITIVE>")
                                    Print(fileNumber2, "<ISCAPVATTAXALTERED>NO</ISCAPVATTAXALTERED>")
                                    Print(fileNumber2, "<ISCAPVATNOTCLAIMED>NO</ISCAPVATNOTCLAIMED>")
                                    Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")
                                    Print(fileNumber2, "<AMOUNT>" & Rst2.Fields("V3").Value * 1 & "</AMOUNT>")

                                    ' VATEXPAMOUNT and PREVAMOUNT repeat V3 unchanged. This branch
                                    ' writes no PREVINVTOTALAMT.
                                    Print(fileNumber2, "<VATEXPAMOUNT>" & Rst2.Fields("V3").Value * 1 & "</VATEXPAMOUNT>")

                                    Print(fileNumber2, "<PREVAMOUNT>" & Rst2.Fields("V3").Value & "</PREVAMOUNT>")
                                    Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                                End If

                            Else
                                ' This branch takes V3 of zero or below for charges whose negpos
                                ' is not 1, and that includes lines named Discount. The Discount
                                ' exclusion above applies only to positive V3.
                                Print(fileNumber2, "<LEDGERENTRIES.LIST>")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                                Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                                Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                                Print(fileNumber2, "<LEDGERNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), "'", " "), """", " "), "<", " "), ">", " ") & "</LEDGERNAME>")
                                Print(fileNumber2, "<GSTCLASS/>")
                                Print(fileNumber2, "<ISDEEMEDPOSITIVE>YES</ISDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                                Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                                Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                                Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>YES</ISLASTDEEMEDPOSITIVE>")
                                Print(fileNumber2, "<PREVINVTOTALNUM> 10</PREVINVTOTALNUM>")

                                ' The minus sign is literal text placed before V3 * -1. For
                                ' example, V3 = -20 gives 20 and prints as -20, and V3 = 0 prints
                                ' as -0.
                                Print(fileNumber2, "<AMOUNT>" & "-" & Rst2.Fields("V3").Value * -1 & "</AMOUNT>")

                                ' PREVAMOUNT and PREVINVTOTALAMT keep V3's own sign. V3 = -20
                                ' therefore writes -20 in both, and AMOUNT also reads -20.
                                Print(fileNumber2, "<PREVAMOUNT>" & Rst2.Fields("V3").Value * 1 & "</PREVAMOUNT>")
                                Print(fileNumber2, "<PREVINVTOTALAMT>" & Rst2.Fields("V3").Value & "</PREVINVTOTALAMT>")
                                Print(fileNumber2, "</LEDGERENTRIES.LIST>")
                            End If

                        End If
                    End If
                    Rst2.MoveNext()
                End While
                ' Rst2 is closed after the charge loop so it can be reopened for the stock lines.
                ' The state checks that follow close it only if it is still open.
                Rst2.Close()

                If Rst2.State = ADODB.ObjectStateEnum.adStateOpen Then Rst2.Close()
                If Rst2.State = ADODB.ObjectStateEnum.adStateOpen Then Rst2.Close()
                Rst2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Rst2.State = ADODB.ObjectStateEnum.adStateOpen Then Rst2.Close()

                ' Item lines are the Tran2 rows with TranType 1 for this voucher, in srno order,
                ' so stock entries follow the bill's line order.
                Rst2.Open("Select  * ,(select T5 from master1 where master1.Code = Tran2.mastercode1 and Mastertype = 6) as VHSNCODE  from Tran2 where " & _
                  " VchCode = " & P_ID & " and Trantype = 1  " & _
                  " order by srno", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                ' Moving to the first row only when BOF is false avoids moving on an empty
                ' recordset. With no stock lines the loop body never runs.
                If Not Rst2.BOF Then
                    Rst2.MoveFirst()
                End If

                While Not Rst2.EOF
                    J = 0
                    ' V1 goes through CDbl before the comparison, so a quantity stored as text is
                    ' converted first.
                    If CDbl(Rst2.Fields("V1").Value) <> 0 Then
                        ' J is the per-unit value after removing V46, negated. For example, V3 =
                        ' 1000, V46 = 100 and V1 = 10 give J = ((1000 - 100) / 10) * -1 = -90.
                        ' When the quantity is zero, J stays 0 so there is no division.
                        J = ((CDbl(Rst2.Fields("V3").Value) - CDbl(Rst2.Fields("V46").Value)) / CDbl(Rst2.Fields("V1").Value)) * -1
                    End If
                    ' K starts at 0 for each line. This is what lets the zero test below fall back
                    ' to the line's V3.
                    K = 0


                    ' Rst8 still holds the voucher's Tran1 row from the tax section. Here it is
                    ' closed and reopened for each stock line against the item-wise summary table.
                    If Rst8.State = ADODB.ObjectStateEnum.adStateOpen Then Rst8.Close()
                    If Rst8.State = ADODB.ObjectStateEnum.adStateOpen Then Rst8.Close()
                    If Rst8.State = ADODB.ObjectStateEnum.adStateOpen Then Rst8.Close()

                    Rst8.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' VatEnable chooses the VAT summary table and its SaleAmt over the GST summary
                    ' table and its TaxableAmt. Both are matched on this voucher and this item
                    ' line's Srno.
                    If VatEnable.Checked = False Then
                        ' Srno of the current stock row links it to its summary row. If several
                        ' summary rows share one item serial, only the first is read into K.
                        Rst8.Open("select * from VchGSTSumItemWise where  VchCode = " & P_ID & " and itemsrno = " & Rst2.Fields("Srno").Value & "", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                    ElseIf VatEnable.Checked = True Then
                        Rst8.Open("select * from VchVATSumItemWise where  VchCode = " & P_ID & " and itemsrno = " & Rst2.Fields("Srno").Value & "", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                    End If

                    If Rst8.RecordCount > 0 Then
                        If VatEnable.Checked = False Then
                            K = Rst8.Fields("TaxableAmt").Value
                        ElseIf VatEnable.Checked = True Then
                            K = Rst8.Fields("SaleAmt").Value
                        End If
                    End If

                    ' K falls back to the line's own V3 when the summary table has no row for this
                    ' item serial or its amount is zero.
                    If K = 0 Then
                        ' For example, a line with V3 = 1000 and no summary row writes K = 1000.
                        ' If the summary row's TaxableAmt is 900, K is 900 instead.
                        K = Rst2.Fields("V3").Value
                    End If

                    CTN_Name = ""
                    ' CTN_Name here is the tax type name from V81, CTN_Name2 is the stock item
                    ' from MasterCode1, and CTN_Series is the unit from V137. The unit follows the
                    ' slash in the rate and the quantity in ACTUALQTY and BILLEDQTY.
                    CTN_Name = V_MSCode_Name(Rst2.Fields("V81").Value)
                    CTN_Name2 = ""
                    CTN_Name2 = V_MSCode_Name(Rst2.Fields("MasterCode1").Value)

                    ' None of the tax type names tested below contains a replaced character, so
                    ' cleaning does not stop a matching name from matching.
                    CTN_Name = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), """", " "), "'", " "), """", " "), "<", " "), ">", " "), ":", ""), "", "")

                    CTN_Name2 = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name2, "&", " "), """", " "), "'", " "), """", " "), "<", " "), ">", " "), ":", ""), "", "")
                    ' For item names the two extra characters are removed outright. For party and
                    ' charge names they are replaced with spaces.
                    CTN_Name2 = Replace(Replace(CTN_Name2, "Ø", ""), "±", "")

                    CTN_Series = ""
                    ' CTN_Series is cleared before the lookup, so a unit that fails to resolve
                    ' prints as nothing after the slash rather than as the previous line's unit.
                    CTN_Series = V_MSCode_Name(Rst2.Fields("V137").Value)

                    CTN_Name99 = V_MSCode_Name(Rst2.Fields("V149").Value)

                    CTN_Name = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Name, "&", " "), """", " "), "'", " "), """", " "), "<", " "), ">", " "), ":", ""), "", "")

                    ' The unit is cleaned because it is written after the slash in RATE and
                    ' INCLVATRATE and after the quantity in ACTUALQTY and BILLEDQTY.
                    CTN_Series = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CTN_Series, "&", " "), """", " "), "'", " "), """", " "), "<", " "), ">", " "), ":", ""), "", "")


                    ' The tax type name picks how the line is written. Tax-inclusive names use
                    ' rate J * -1 and amount K * -1. The 18% and 5% names use rate J and the raw
                    ' V3. All other names use rate V2 and amount K, with the Sales allocation
                    ' written as K * -1.
                    If CTN_Name = "L/GST-TaxIncl." Or CTN_Name = "I/GST-TaxIncl." Or CTN_Name = "I/GST-18%" Or CTN_Name = "L/GST-18%" Or CTN_Name = "I/GST-5%" Then

                        ' Take a tax-inclusive line with V3 = 1000, V46 = 100, V1 = 10 and K =
                        ' 900. It writes RATE 90 per unit, an inventory and batch AMOUNT of -900,
                        ' and an allocation of -900, and the stock entry is marked deemed
                        ' positive.
                        If CTN_Name = "L/GST-TaxIncl." Or CTN_Name = "I/GST-TaxIncl." Then
                            Print(fileNumber2, "<ALLINVENTORYENTRIES.LIST>")
                            Print(fileNumber2, "<STOCKITEMNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name2, "&", " "), "'", " "), """", " "), "<", " "), ">", " ") & "</STOCKITEMNAME>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>YES</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>YES</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISAUTONEGATE>No</ISAUTONEGATE>")
                            Print(fileNumber2, "<ISCUSTOMSCLEARANCE>No</ISCUSTOMSCLEARANCE>")
                            Print(fileNumber2, "<ISTRACKCOMPONENT>No</ISTRACKCOMPONENT>")
                            Print(fileNumber2, "<ISTRACKPRODUCTION>No</ISTRACKPRODUCTION>")
                            Print(fileNumber2, "<ISPRIMARYITEM>No</ISPRIMARYITEM>")
                            Print(fileNumber2, "<ISSCRAP>No</ISSCRAP>")
                            Print(fileNumber2, "<RATE>" & J * -1 & "/" & CTN_Series & "</RATE>")
                            Print(fileNumber2, "<AMOUNT>" & K * -1 & "</AMOUNT>")
                            Print(fileNumber2, "<ACTUALQTY> " & Rst2.Fields("V1").Value & " " & CTN_Series & "</ACTUALQTY>")
                            Print(fileNumber2, "<BILLEDQTY> " & Rst2.Fields("V1").Value & " " & CTN_Series & "</BILLEDQTY>")
                            ' INCLVATRATE carries V2 as stored, while RATE is the derived J * -1.
                            ' In the general branch both come from V2.
                            Print(fileNumber2, "<INCLVATRATE>" & Rst2.Fields("V2").Value & "/" & CTN_Series & "</INCLVATRATE>")
                            ' Each item gets one batch allocation in Main Location / Primary
                            ' Batch. It repeats the item's amount and quantities, so the batch
                            ' totals equal the item line.
                            Print(fileNumber2, "<BATCHALLOCATIONS.LIST>")
                            Print(fileNumber2, "<GODOWNNAME>Main Location</GODOWNNAME>")
                            Print(fileNumber2, "<BATCHNAME>Primary Batch</BATCHNAME>")
                            Print(fileNumber2, "<INDENTNO/>")
                            Print(fileNumber2, "<ORDERNO/>")
                            Print(fileNumber2, "<TRACKINGNUMBER/>")
                            Print(fileNumber2, "<DYNAMICCSTISCLEARED>No</DYNAMICCSTISCLEARED>")
                            Print(fileNumber2, "<AMOUNT>" & K * -1 & "</AMOUNT>")
                            Print(fileNumber2, "<ACTUALQTY> " & Rst2.Fields("V1").Value & " " & CTN_Series & "</ACTUALQTY>")
                            Print(fileNumber2, "<BILLEDQTY> " & Rst2.Fields("V1").Value & " " & CTN_Series & "</BILLEDQTY>")

                            Print(fileNumber2, "<ADDITIONALDETAILS.LIST>        </ADDITIONALDETAILS.LIST>")
                            Print(fileNumber2, "<VOUCHERCOMPONENTLIST.LIST>        </VOUCHERCOMPONENTLIST.LIST>")
                            Print(fileNumber2, "</BATCHALLOCATIONS.LIST>")
                            Print(fileNumber2, "<ACCOUNTINGALLOCATIONS.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")

                            If Rst11.State = ADODB.ObjectStateEnum.adStateOpen Then Rst11.Close()
                            Rst11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                            If Rst11.State = ADODB.ObjectStateEnum.adStateOpen Then Rst11.Close()

                            Rst11.Open("Select MasterCode1,cm1,cm6 from Tran1 where  VchCode = " & P_ID & "   ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                            CTN_Name3 = ""
                            CTN_Name3 = V_MSCode_Name(Rst11.Fields("cm6").Value)

                            ' The accounting allocation always goes to the Sales ledger.
                            Print(fileNumber2, "<LEDGERNAME>" & "Sales" & "</LEDGERNAME>")
                            Print(fileNumber2, "<GSTCLASS/>")
                            ' The nature is "Sales Taxable" when the tax type name starts with L
                            ' in either case, and "Interstate Sales Taxable" otherwise.
                            If CTN_Name = "L/GST-TaxIncl." Or UCase(Strings.Left(CTN_Name, 1)) = "L" Then
                                Print(fileNumber2, "<GSTOVRDNNATURE>Sales Taxable</GSTOVRDNNATURE>")
                            Else
                                Print(fileNumber2, "<GSTOVRDNNATURE>Interstate Sales Taxable</GSTOVRDNNATURE>")
                            End If

                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")

                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                            ' The Sales allocation uses the same -K as the inventory and batch
                            ' amounts, so the three agree for tax-inclusive lines.
                            Print(fileNumber2, "<AMOUNT>" & K * -1 & "</AMOUNT>")
                            ' The four duty heads are listed with no rates.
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
                        ElseIf CTN_Name = "I/GST-18%" Or CTN_Name = "L/GST-18%" Or CTN_Name = "I/GST-5%" Then
                            ' Stock entries with these three rate names are marked not deemed
                            ' positive, the opposite of the tax-inclusive names above.
                            Print(fileNumber2, "<ALLINVENTORYENTRIES.LIST>")
                            Print(fileNumber2, "<STOCKITEMNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name2, "&", " "), "'", " "), """", " "), "<", " "), ">", " ") & "</STOCKITEMNAME>")
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<ISAUTONEGATE>No</ISAUTONEGATE>")
                            Print(fileNumber2, "<ISCUSTOMSCLEARANCE>No</ISCUSTOMSCLEARANCE>")
                            Print(fileNumber2, "<ISTRACKCOMPONENT>No</ISTRACKCOMPONENT>")
                            Print(fileNumber2, "<ISTRACKPRODUCTION>No</ISTRACKPRODUCTION>")
                            Print(fileNumber2, "<ISPRIMARYITEM>No</ISPRIMARYITEM>")
                            Print(fileNumber2, "<ISSCRAP>No</ISSCRAP>")
                            ' With the earlier example (V3 = 1000, V46 = 100, V1 = 10), J is -90.
                            ' This branch writes it unnegated as RATE -90 per unit, while AMOUNT
                            ' is the raw V3 of 1000.
                            Print(fileNumber2, "<RATE>" & J & "/" & CTN_Series & "</RATE>")
                            ' This branch writes the line's own V3 even when the summary table
                            ' gave a different K. The summary amount is not used here.
                            Print(fileNumber2, "<AMOUNT>" & Rst2.Fields("V3").Value * 1 & "</AMOUNT>")
                            Print(fileNumber2, "<ACTUALQTY> " & Rst2.Fields("V1").Value & " " & CTN_Series & "</ACTUALQTY>")
                            Print(fileNumber2, "<BILLEDQTY> " & Rst2.Fields("V1").Value & " " & CTN_Series & "</BILLEDQTY>")
                            ' INCLVATRATE here comes from d2 rather than V2.
                            Print(fileNumber2, "<INCLVATRATE>" & Rst2.Fields("d2").Value & "/" & CTN_Series & "</INCLVATRATE>")
                            Print(fileNumber2, "<BATCHALLOCATIONS.LIST>")
                            Print(fileNumber2, "<GODOWNNAME>Main Location</GODOWNNAME>")
                            Print(fileNumber2, "<BATCHNAME>Primary Batch</BATCHNAME>")
                            Print(fileNumber2, "<INDENTNO/>")
                            Print(fileNumber2, "<ORDERNO/>")
                            Print(fileNumber2, "<TRACKINGNUMBER/>")
                            Print(fileNumber2, "<DYNAMICCSTISCLEARED>No</DYNAMICCSTISCLEARED>")
                            Print(fileNumber2, "<AMOUNT>" & Rst2.Fields("V3").Value * 1 & "</AMOUNT>")
                            ' ADO looks up field names without regard to case, so v1 reads the
                            ' same V1 column.
                            Print(fileNumber2, "<ACTUALQTY> " & Rst2.Fields("v1").Value & " " & CTN_Series & "</ACTUALQTY>")
                            Print(fileNumber2, "<BILLEDQTY> " & Rst2.Fields("V1").Value & " " & CTN_Series & "</BILLEDQTY>")
                            Print(fileNumber2, "<ADDITIONALDETAILS.LIST>        </ADDITIONALDETAILS.LIST>")
                            Print(fileNumber2, "<VOUCHERCOMPONENTLIST.LIST>        </VOUCHERCOMPONENTLIST.LIST>")
                            Print(fileNumber2, "</BATCHALLOCATIONS.LIST>")

                            Print(fileNumber2, "<ACCOUNTINGALLOCATIONS.LIST>")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                            Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                            Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")
                            If Rst11.State = ADODB.ObjectStateEnum.adStateOpen Then Rst11.Close()
                            If Rst11.State = ADODB.ObjectStateEnum.adStateOpen Then Rst11.Close()
                            Rst11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                            If Rst11.State = ADODB.ObjectStateEnum.adStateOpen Then Rst11.Close()
                            Rst11.Open("Select MasterCode1,cm1,cm6 from Tran1 where  VchCode = " & P_ID & "   ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                            CTN_Name3 = ""

                            Print(fileNumber2, "<LEDGERNAME>" & "Sales" & "</LEDGERNAME>")

                            Print(fileNumber2, "<GSTCLASS/>")
                            ' Of the three names in this branch, L/GST-18% gives Sales Taxable,
                            ' while I/GST-18% and I/GST-5% give Interstate Sales Taxable.
                            If CTN_Name = "L/GST-TaxIncl." Or UCase(Strings.Left(CTN_Name, 1)) = "L" Then
                                Print(fileNumber2, "<GSTOVRDNNATURE>Sales Taxable</GSTOVRDNNATURE>")
                            Else
                                Print(fileNumber2, "<GSTOVRDNNATURE>Interstate Sales Taxable</GSTOVRDNNATURE>")
                            End If
                            Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                            Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                            Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                            Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                            Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")

                            ' The allocation is the negated V3, so an inventory AMOUNT of 1000
                            ' pairs with a Sales allocation of -1000.
                            Print(fileNumber2, "<AMOUNT>" & Rst2.Fields("V3").Value * -1 & "</AMOUNT>")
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

                        ' A line in this general branch with V2 = 100, V1 = 10 and K = 900 writes
                        ' RATE 100 per unit, an inventory and batch AMOUNT of 900, and a Sales
                        ' allocation of -900. The entry is marked not deemed positive.
                        Print(fileNumber2, "<ALLINVENTORYENTRIES.LIST>")
                        Print(fileNumber2, "<STOCKITEMNAME>" & Replace(Replace(Replace(Replace(Replace(CTN_Name2, "&", " "), "'", " "), """", " "), "<", " "), ">", " ") & "</STOCKITEMNAME>")

                        Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<ISAUTONEGATE>No</ISAUTONEGATE>")
                        Print(fileNumber2, "<ISCUSTOMSCLEARANCE>No</ISCUSTOMSCLEARANCE>")
                        Print(fileNumber2, "<ISTRACKCOMPONENT>No</ISTRACKCOMPONENT>")
                        Print(fileNumber2, "<ISTRACKPRODUCTION>No</ISTRACKPRODUCTION>")
                        Print(fileNumber2, "<ISPRIMARYITEM>No</ISPRIMARYITEM>")
                        Print(fileNumber2, "<ISSCRAP>No</ISSCRAP>")

                        Print(fileNumber2, "<RATE>" & Rst2.Fields("V2").Value & "/" & CTN_Series & "</RATE>")
                        Print(fileNumber2, "<AMOUNT>" & K & "</AMOUNT>")

                        ' Multiplying by 1 prints the quantity as a number. It is preceded by a
                        ' space and followed by a space and the unit, as in the other branches.
                        Print(fileNumber2, "<ACTUALQTY> " & Rst2.Fields("V1").Value * 1 & " " & CTN_Series & "</ACTUALQTY>")
                        Print(fileNumber2, "<BILLEDQTY> " & Rst2.Fields("V1").Value * 1 & " " & CTN_Series & "</BILLEDQTY>")

                        Print(fileNumber2, "<INCLVATRATE>" & Rst2.Fields("V2").Value & "/" & CTN_Series & "</INCLVATRATE>")

                        Print(fileNumber2, "<BATCHALLOCATIONS.LIST>")
                        Print(fileNumber2, "<GODOWNNAME>Main Location</GODOWNNAME>")
                        Print(fileNumber2, "<BATCHNAME>Primary Batch</BATCHNAME>")
                        Print(fileNumber2, "<INDENTNO/>")
                        Print(fileNumber2, "<ORDERNO/>")
                        Print(fileNumber2, "<TRACKINGNUMBER/>")
                        Print(fileNumber2, "<DYNAMICCSTISCLEARED>No</DYNAMICCSTISCLEARED>")
                        Print(fileNumber2, "<AMOUNT>" & K & "</AMOUNT>")

                        Print(fileNumber2, "<ACTUALQTY> " & Rst2.Fields("V1").Value * 1 & " " & CTN_Series & "</ACTUALQTY>")
                        Print(fileNumber2, "<BILLEDQTY> " & Rst2.Fields("V1").Value * 1 & " " & CTN_Series & "</BILLEDQTY>")

                        Print(fileNumber2, "<ADDITIONALDETAILS.LIST>        </ADDITIONALDETAILS.LIST>")
                        Print(fileNumber2, "<VOUCHERCOMPONENTLIST.LIST>        </VOUCHERCOMPONENTLIST.LIST>")

                        Print(fileNumber2, "</BATCHALLOCATIONS.LIST>")
                        Print(fileNumber2, "<ACCOUNTINGALLOCATIONS.LIST>")

                        Print(fileNumber2, "<OLDAUDITENTRYIDS.LIST TYPE=""Number"">")
                        Print(fileNumber2, "<OLDAUDITENTRYIDS>-1</OLDAUDITENTRYIDS>")
                        Print(fileNumber2, "</OLDAUDITENTRYIDS.LIST>")

                        If Rst11.State = ADODB.ObjectStateEnum.adStateOpen Then Rst11.Close()

                        Rst11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        If Rst11.State = ADODB.ObjectStateEnum.adStateOpen Then Rst11.Close()

                        Rst11.Open("Select MasterCode1,cm1,cm6 from Tran1 where  VchCode = " & P_ID & "   ", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                        Print(fileNumber2, "<LEDGERNAME>" & "Sales" & "</LEDGERNAME>")

                        Print(fileNumber2, "<GSTCLASS/>")
                        ' Here CTN_Name is the tax type from V81. Any name whose first letter is L
                        ' in either case, such as L/GST-ItemWise, gives Sales Taxable; anything
                        ' else, including an empty name, gives Interstate.
                        If CTN_Name = "L/GST-TaxIncl." Or UCase(Strings.Left(CTN_Name, 1)) = "L" Then
                            Print(fileNumber2, "<GSTOVRDNNATURE>Sales Taxable</GSTOVRDNNATURE>")
                        Else
                            Print(fileNumber2, "<GSTOVRDNNATURE>Interstate Sales Taxable</GSTOVRDNNATURE>")
                        End If
                        ' This prints an empty line between elements, which an XML reader treats
                        ' as whitespace.
                        Print(fileNumber2, "")
                        Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<LEDGERFROMITEM>No</LEDGERFROMITEM>")
                        Print(fileNumber2, "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>")
                        Print(fileNumber2, "<ISPARTYLEDGER>No</ISPARTYLEDGER>")
                        Print(fileNumber2, "<ISLASTDEEMEDPOSITIVE>No</ISLASTDEEMEDPOSITIVE>")
                        Print(fileNumber2, "<AMOUNT>" & K * -1 & "</AMOUNT>")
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
                    ' The next stock line starts with J and K reset to 0 and the recordsets for it
                    ' reopened.
                    Rst2.MoveNext()
                End While

                ' The voucher is closed only after the party, tax, charge, discount and stock
                ' entries, which is also the order they appear in the file.
                Print(fileNumber2, "</VOUCHER>")
                ' Closing the TALLYMESSAGE here pairs with the opening tag written at the start of
                ' the voucher, so every voucher in the file is balanced.
                Print(fileNumber2, "</TALLYMESSAGE>")

                ' The next Tran2 header row starts the next voucher. The per-voucher recordsets
                ' are closed and reopened on that pass.
                Rst.MoveNext()
            End While
        End If
        ' The voucher list is closed here, and whichever of the per-voucher recordsets the last
        ' voucher left open.
        Rst.Close()
        ' Each listed recordset is closed only if it is open. One that was never opened, or is
        ' already closed, is passed over without an error.
        For Each R As ADODB.Recordset In {Rst1, Rst2, Rst3, Rst5, Rst6, Rst7, Rst8, Rst9, Rst11}
            If R.State = ADODB.ObjectStateEnum.adStateOpen Then R.Close()
        Next

    End Function

End Class
