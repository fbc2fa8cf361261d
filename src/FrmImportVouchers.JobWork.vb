' Builds the job-work reference rows kept in OpnItmInfo.udtItmJobIdRef for one imported voucher
' item, using three methods. GetJobIdDetails writes a single Method 1 row taken from the item and
' the voucher header. AdjustJobIDDetails writes one Method 2 row for each remaining row of a
' recordset the caller passes in, and gives each row the RefCode of a Method 1 row in
' VchJobDetails. AdjustFifoBase spreads the item's quantity over the open balances in
' VchJobDetails in RefCode order, and inserts an offsetting row for each share. Each method
' rewrites the array from index 0 and runs under On Error Resume Next, so a failing statement is
' skipped instead of raised.
Imports Microsoft.VisualBasic.ApplicationServices
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports DEN21

Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    Private Function GetErrorDetails(ByVal ex As Exception)

        On Error Resume Next

        Dim trace As String = ex.StackTrace
        Dim lineNumber As String = ""

        If String.IsNullOrEmpty(trace) = False Then
            Dim match As Match = Regex.Match(trace, "line (\d+)")
            If match.Success Then
                lineNumber = match.Groups(1).Value
            End If
        End If

        Return "Error at line no. " & lineNumber & " , Error : " & ex.Message
    End Function

    ''' <summary>
    ''' Starts from the current date and time and then converts the argument with VB's implicit
    ''' conversion. If the argument cannot be converted, for example "abc", the assignment is
    ''' skipped under On Error Resume Next and Now is returned.
    ''' </summary>
    Private Function ConvertStrToDate(ByVal P_Str) As Date

        On Error Resume Next

        Dim xDate As Date = Now
        xDate = P_Str
        ConvertStrToDate = xDate

    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal. For example, it's
    ''' becomes it''s.
    ''' </summary>
    Private Function KP_StringValue(ByVal P_Str) As String

        On Error Resume Next

        KP_StringValue = Replace(P_Str, "'", "''")

    End Function

    ''' <summary>
    ''' Runs a FIFO allocation. Open balances for the item, grouped by RefCode, JobID and
    ''' MasterCode1, are consumed lowest RefCode first until the item's main quantity is used up.
    ''' For example, with MainQty 10 and balances 4 then 8, the first row takes all 4 (TagQty -4,
    ''' remainder 6). The second row has 8, which is more than 6, so it takes 6 (TagQty -6,
    ''' remainder 0). The loop then exits at the next positive balance.
    ''' </summary>
    Private Sub AdjustFifoBase(ByVal GridRowIndex As Integer, ByVal vchData As InventryVoucherUDT.TranSaleVchHeaderDetails, ByVal Itemdata As InventryVoucherUDT.TranInvBodyDetails, ByRef OpnItmInfo As InventryVoucherUDT.udtVchItemMCBin)
        On Error Resume Next

        Dim rstJobVch As New ADODB.Recordset
        Dim mCntr As Integer = 0
        Dim mOriginalMQty As Double = 0
        Dim mItmMQty As Double = Itemdata.MainQty
        Dim mItmAQty As Double = Itemdata.AltQty

        rstJobVch.CursorLocation = CursorLocationEnum.adUseClient
        Dim CmdJob As New ADODB.Command
        CmdJob.ActiveConnection = MyAtConn
        CmdJob.CommandText = " Select RefCode,MasterCode1,JobID ,Sum(V1) as mQ,Sum(V2) as AQ  " & _
                " From VchJobDetails Where MasterCode1=? " & _
                " Group BY RefCode,JobID,MasterCode1 Having  Sum(V1) <>0   " & _
                " Order By RefCode"
        ' The item code binds to the single ? parameter, so the item code never goes into the SQL
        ' text.
        rstJobVch = CmdJob.Execute(Nothing, Itemdata.ItemCode)

        ' With a client-side cursor the RecordCount is known. When there are no open balances,
        ' OpnItmInfo is left exactly as the caller passed it.
        If rstJobVch.RecordCount = 0 Then Exit Sub

        Do While Not rstJobVch.EOF

            ' FormatNumber rounds mQ to 2 decimals and converts it back to Double. The rounded
            ' value is used only for the sign test; the allocation below uses the unrounded mQ.
            mOriginalMQty = FormatNumber(rstJobVch.Fields("mQ").Value.ToString, 2)

            If mOriginalMQty > 0 Then
                ' Allocation stops as soon as the main remainder reaches zero.
                If mItmMQty = 0 Then Exit Do
                ' ReDim Preserve grows the array by one for each allocated row and always keeps
                ' one spare slot after the last filled entry. Filling starts at index 0, so
                ' earlier entries in the caller's array are overwritten.
                ReDim Preserve OpnItmInfo.udtItmJobIdRef(0 To mCntr + 1)
                OpnItmInfo.udtItmJobIdRef(mCntr).Vchcode = vchData.VchCode
                OpnItmInfo.udtItmJobIdRef(mCntr).Vchtype = vchData.VchType
                OpnItmInfo.udtItmJobIdRef(mCntr).VchNo = vchData.Vchno

                OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode = Itemdata.ItemCode

                OpnItmInfo.udtItmJobIdRef(mCntr).ItemSrNo = GridRowIndex + 1
                OpnItmInfo.udtItmJobIdRef(mCntr).Method = 2
                OpnItmInfo.udtItmJobIdRef(mCntr).JobID = rstJobVch.Fields("JobID").Value.ToString.Trim
                OpnItmInfo.udtItmJobIdRef(mCntr).TrackingID = rstJobVch.Fields("JobID").Value
                OpnItmInfo.udtItmJobIdRef(mCntr).OpnJobID = ""
                OpnItmInfo.udtItmJobIdRef(mCntr).Refcode = rstJobVch.Fields("RefCode").Value.ToString
                OpnItmInfo.udtItmJobIdRef(mCntr).SrNo = mCntr + 1
                OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode1 = rstJobVch.Fields("MasterCode1").Value.ToString
                OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode2 = vchData.Party
                OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode3 = 0
                OpnItmInfo.udtItmJobIdRef(mCntr).DueDate = vchData.JobworkDate
                OpnItmInfo.udtItmJobIdRef(mCntr).ProcessID = 1443
                OpnItmInfo.udtItmJobIdRef(mCntr).TagUnit = Itemdata.GrdTag_Unit

                OpnItmInfo.udtItmJobIdRef(mCntr).MainUnit = Itemdata.MainUnit
                OpnItmInfo.udtItmJobIdRef(mCntr).ListPriceMU = Itemdata.ListPriceMU
                OpnItmInfo.udtItmJobIdRef(mCntr).ConFAU = Itemdata.ConFAU
                OpnItmInfo.udtItmJobIdRef(mCntr).ConFTypeAU = Itemdata.ConFTypeAU

                OpnItmInfo.udtItmJobIdRef(mCntr).AltUnit = Itemdata.AltUnit
                OpnItmInfo.udtItmJobIdRef(mCntr).ListPriceAU = Itemdata.ListPriceMU
                OpnItmInfo.udtItmJobIdRef(mCntr).ConFSU = Itemdata.ConFSU
                OpnItmInfo.udtItmJobIdRef(mCntr).ConFTypeSU = Itemdata.ConFTypeSU
                OpnItmInfo.udtItmJobIdRef(mCntr).SubUnit = Itemdata.SubUnit


                OpnItmInfo.udtItmJobIdRef(mCntr).WastagePer = 0
                OpnItmInfo.udtItmJobIdRef(mCntr).WastageQty = 0
                OpnItmInfo.udtItmJobIdRef(mCntr).WastageAmt = 0
                OpnItmInfo.udtItmJobIdRef(mCntr).ListPriceSU = Itemdata.ListPriceMU
                OpnItmInfo.udtItmJobIdRef(mCntr).Remarks = ""
                OpnItmInfo.udtItmJobIdRef(mCntr).Rectype = 0801
                OpnItmInfo.udtItmJobIdRef(mCntr).EnablePara = False
                OpnItmInfo.udtItmJobIdRef(mCntr).Par1 = ""
                OpnItmInfo.udtItmJobIdRef(mCntr).Par2 = ""
                OpnItmInfo.udtItmJobIdRef(mCntr).Par3 = ""
                OpnItmInfo.udtItmJobIdRef(mCntr).Par4 = ""
                OpnItmInfo.udtItmJobIdRef(mCntr).Par5 = ""

                ' If the group balance is larger than what remains, only the remainder is taken
                ' and both remainders drop to zero. Otherwise the whole balance is consumed.
                If rstJobVch.Fields("mQ").Value.ToString > mItmMQty Then
                    ' Allocations are stored as negative quantities, so they reduce the group
                    ' balance they are taken from.
                    OpnItmInfo.udtItmJobIdRef(mCntr).TagQty = mItmMQty * -1
                    OpnItmInfo.udtItmJobIdRef(mCntr).AltQty = mItmAQty * -1
                    mItmMQty = 0
                    mItmAQty = 0
                Else
                    OpnItmInfo.udtItmJobIdRef(mCntr).TagQty = rstJobVch.Fields("mQ").Value.ToString * -1
                    OpnItmInfo.udtItmJobIdRef(mCntr).AltQty = rstJobVch.Fields("aQ").Value.ToString * -1
                    ' The main and alternate remainders are reduced separately by the group's
                    ' summed V1 and V2.
                    mItmMQty = mItmMQty - rstJobVch.Fields("mQ").Value.ToString
                    mItmAQty = mItmAQty - rstJobVch.Fields("aQ").Value.ToString
                End If
                OpnItmInfo.udtItmJobIdRef(mCntr).MainQty = OpnItmInfo.udtItmJobIdRef(mCntr).TagQty
                OpnItmInfo.udtItmJobIdRef(mCntr).SubQty = OpnItmInfo.udtItmJobIdRef(mCntr).AltQty
                ' TotalAmt is the negative main quantity times the main-unit list price, so it is
                ' negative as well.
                OpnItmInfo.udtItmJobIdRef(mCntr).TotalAmt = OpnItmInfo.udtItmJobIdRef(mCntr).MainQty * OpnItmInfo.udtItmJobIdRef(mCntr).ListPriceMU
                ' This insert lists no columns, so it depends on the table's column order matching
                ' RefCode, 2, MasterCode1, JobID, then the two quantities. The negative quantities
                ' make the group's Sum(V1) fall by the allocated amount on the next query. If the
                ' insert fails, the in-memory row is still kept.
                MyAtConn.Execute("Insert Into  VchJobDetails " & _
                                  " Values (" & rstJobVch.Fields("RefCode").Value.ToString & ",2," & rstJobVch.Fields("MasterCode1").Value.ToString & ",'" & KP_StringValue(rstJobVch.Fields("JobID").Value.ToString) & "'," & _
                                        "" & OpnItmInfo.udtItmJobIdRef(mCntr).MainQty & "," & OpnItmInfo.udtItmJobIdRef(mCntr).AltQty & ") ")
                ' mCntr advances only for groups with a positive balance, so SrNo numbers the
                ' allocated rows 1, 2, 3 with no gaps.
                mCntr = mCntr + 1
            End If
            rstJobVch.MoveNext()
        Loop
    End Sub

    ''' <summary>
    ''' Reads P_RS from its current position to EOF and leaves it at EOF. C3 supplies the JobID,
    ''' Value1 and Value2 the quantities (negated), Value3 the amount, and D6 the price used for all
    ''' three unit prices.
    ''' </summary>
    Private Sub AdjustJobIDDetails(ByVal P_RS As ADODB.Recordset, ByVal GridRowIndex As Integer, ByVal vchData As InventryVoucherUDT.TranSaleVchHeaderDetails, ByVal Itemdata As InventryVoucherUDT.TranInvBodyDetails, ByRef OpnItmInfo As InventryVoucherUDT.udtVchItemMCBin)

        On Error Resume Next

        Dim rstMaterialIssue As New ADODB.Recordset
        Dim mCntr As Integer = 0
        Dim RS As ADODB.Recordset
        Do While Not P_RS.EOF = True
            ReDim Preserve OpnItmInfo.udtItmJobIdRef(0 To mCntr + 1)
            OpnItmInfo.udtItmJobIdRef(mCntr).Vchcode = vchData.VchCode
            OpnItmInfo.udtItmJobIdRef(mCntr).Vchtype = vchData.VchType
            OpnItmInfo.udtItmJobIdRef(mCntr).VchNo = vchData.Vchno

            OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode = Itemdata.ItemCode

            OpnItmInfo.udtItmJobIdRef(mCntr).ItemSrNo = GridRowIndex + 1
            OpnItmInfo.udtItmJobIdRef(mCntr).Method = 2
            OpnItmInfo.udtItmJobIdRef(mCntr).JobID = P_RS.Fields("C3").Value.ToString.Trim
            OpnItmInfo.udtItmJobIdRef(mCntr).TrackingID = P_RS.Fields("C3").Value
            OpnItmInfo.udtItmJobIdRef(mCntr).OpnJobID = ""
            OpnItmInfo.udtItmJobIdRef(mCntr).SrNo = mCntr + 1
            ' The item code comes from CreateMasterAuto for the recordset's MasterCode1 value.
            ' That code also drives the RefCode lookup further down.
            OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode1 = CreateMasterAuto(P_RS.Fields("MasterCode1").Value.ToString, BusyMasterTypeEnum.Items)
            OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode2 = vchData.Party
            OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode3 = 0
            OpnItmInfo.udtItmJobIdRef(mCntr).DueDate = vchData.JobworkDate
            OpnItmInfo.udtItmJobIdRef(mCntr).ProcessID = 1443
            OpnItmInfo.udtItmJobIdRef(mCntr).TagQty = P_RS.Fields("Value1").Value.ToString * -1
            OpnItmInfo.udtItmJobIdRef(mCntr).TagUnit = Itemdata.GrdTag_Unit
            OpnItmInfo.udtItmJobIdRef(mCntr).MainQty = OpnItmInfo.udtItmJobIdRef(mCntr).TagQty
            OpnItmInfo.udtItmJobIdRef(mCntr).MainUnit = Itemdata.MainUnit
            OpnItmInfo.udtItmJobIdRef(mCntr).ListPriceMU = P_RS.Fields("D6").Value
            OpnItmInfo.udtItmJobIdRef(mCntr).ConFAU = Itemdata.ConFAU
            OpnItmInfo.udtItmJobIdRef(mCntr).ConFTypeAU = Itemdata.ConFTypeAU
            OpnItmInfo.udtItmJobIdRef(mCntr).AltQty = P_RS.Fields("Value2").Value.ToString * -1
            OpnItmInfo.udtItmJobIdRef(mCntr).AltUnit = Itemdata.AltUnit
            OpnItmInfo.udtItmJobIdRef(mCntr).ListPriceAU = P_RS.Fields("D6").Value
            OpnItmInfo.udtItmJobIdRef(mCntr).ConFSU = Itemdata.ConFSU
            OpnItmInfo.udtItmJobIdRef(mCntr).ConFTypeSU = Itemdata.ConFTypeSU

            OpnItmInfo.udtItmJobIdRef(mCntr).SubQty = P_RS.Fields("Value2").Value.ToString * -1
            OpnItmInfo.udtItmJobIdRef(mCntr).SubUnit = Itemdata.SubUnit
            OpnItmInfo.udtItmJobIdRef(mCntr).TotalAmt = P_RS.Fields("Value3").Value.ToString
            OpnItmInfo.udtItmJobIdRef(mCntr).WastagePer = 0.0
            OpnItmInfo.udtItmJobIdRef(mCntr).WastageQty = 0
            OpnItmInfo.udtItmJobIdRef(mCntr).WastageAmt = 0
            OpnItmInfo.udtItmJobIdRef(mCntr).ListPriceSU = P_RS.Fields("D6").Value
            OpnItmInfo.udtItmJobIdRef(mCntr).Remarks = ""
            OpnItmInfo.udtItmJobIdRef(mCntr).Rectype = 0801
            OpnItmInfo.udtItmJobIdRef(mCntr).EnablePara = False
            OpnItmInfo.udtItmJobIdRef(mCntr).Par1 = ""
            OpnItmInfo.udtItmJobIdRef(mCntr).Par2 = ""
            OpnItmInfo.udtItmJobIdRef(mCntr).Par3 = ""
            OpnItmInfo.udtItmJobIdRef(mCntr).Par4 = ""
            OpnItmInfo.udtItmJobIdRef(mCntr).Par5 = ""
            ' Defaults to 0. It stays 0 when the lookup below finds no row or fails.
            OpnItmInfo.udtItmJobIdRef(mCntr).Refcode = 0

            RS = New ADODB.Recordset
            If RS.State = ObjectStateEnum.adStateOpen Then RS.Close()
            RS.CursorLocation = CursorLocationEnum.adUseClient
            ' This lookup uses DollarConn, while AdjustFifoBase uses MyAtConn. The query has no
            ' ORDER BY, so if several Method 1 rows exist, the RefCode comes from whichever row is
            ' returned first.
            RS.Open("Select RefCode From VchJobDetails Where Method=1 and  MasterCode1=" & OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode1, DollarConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            If RS.RecordCount > 0 Then
                OpnItmInfo.udtItmJobIdRef(mCntr).Refcode = RS.Fields("RefCode").Value.ToString
            End If
            RS.Close()

            ' A RefCode of 0 means no Method 1 row was found for the item. The JobID text is then
            ' replaced so the row is marked as unmatched.
            If OpnItmInfo.udtItmJobIdRef(mCntr).Refcode = 0 Then
                OpnItmInfo.udtItmJobIdRef(mCntr).JobID = "Not Found"
            End If
            mCntr = mCntr + 1
            P_RS.MoveNext()
        Loop
    End Sub

    ''' <summary>
    ''' Writes exactly one Method 1 row at index 0, taken from the voucher header's JobworkID and
    ''' date and the item's own quantities and prices. Quantities keep their sign here, unlike the
    ''' negated Method 2 rows. Method 1 is the value AdjustJobIDDetails looks for in VchJobDetails.
    ''' </summary>
    Private Sub GetJobIdDetails(ByVal GridRowIndex As Integer, ByVal vchData As InventryVoucherUDT.TranSaleVchHeaderDetails, ByVal Itemdata As InventryVoucherUDT.TranInvBodyDetails, ByRef OpnItmInfo As InventryVoucherUDT.udtVchItemMCBin)

        On Error Resume Next

        Dim rstMaterialIssue As New ADODB.Recordset
        Dim mCntr As Integer = 0
        ' Sizes the array to indexes 0 to 1. Only index 0 is filled, and any entries the caller
        ' had past index 1 are dropped.
        ReDim Preserve OpnItmInfo.udtItmJobIdRef(0 To mCntr + 1)
        OpnItmInfo.udtItmJobIdRef(mCntr).Vchcode = vchData.VchCode
        OpnItmInfo.udtItmJobIdRef(mCntr).Vchtype = vchData.VchType
        OpnItmInfo.udtItmJobIdRef(mCntr).VchNo = vchData.Vchno
        OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode = Itemdata.ItemCode
        ' RefCode and SrNo are fixed at 0 and 1 because this path always produces a single,
        ' unreferenced row.
        OpnItmInfo.udtItmJobIdRef(mCntr).Refcode = 0
        OpnItmInfo.udtItmJobIdRef(mCntr).ItemSrNo = GridRowIndex + 1
        OpnItmInfo.udtItmJobIdRef(mCntr).Method = 1
        OpnItmInfo.udtItmJobIdRef(mCntr).JobID = vchData.JobworkID
        OpnItmInfo.udtItmJobIdRef(mCntr).TrackingID = vchData.JobworkID
        OpnItmInfo.udtItmJobIdRef(mCntr).OpnJobID = ""
        OpnItmInfo.udtItmJobIdRef(mCntr).SrNo = 1
        OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode1 = Itemdata.ItemCode
        OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode2 = vchData.Party
        OpnItmInfo.udtItmJobIdRef(mCntr).MasterCode3 = 0
        OpnItmInfo.udtItmJobIdRef(mCntr).DueDate = vchData.JobworkDate
        OpnItmInfo.udtItmJobIdRef(mCntr).ProcessID = 1443
        ' TagQty comes from BillMainQty while MainQty comes from MainQty, so the two can differ
        ' for the same item.
        OpnItmInfo.udtItmJobIdRef(mCntr).TagQty = Itemdata.BillMainQty
        OpnItmInfo.udtItmJobIdRef(mCntr).TagUnit = Itemdata.GrdTag_Unit
        OpnItmInfo.udtItmJobIdRef(mCntr).MainQty = Itemdata.MainQty
        OpnItmInfo.udtItmJobIdRef(mCntr).MainUnit = Itemdata.MainUnit
        OpnItmInfo.udtItmJobIdRef(mCntr).ListPriceMU = Itemdata.ListPriceMU
        OpnItmInfo.udtItmJobIdRef(mCntr).ConFAU = Itemdata.ConFAU
        OpnItmInfo.udtItmJobIdRef(mCntr).ConFTypeAU = Itemdata.ConFTypeAU

        OpnItmInfo.udtItmJobIdRef(mCntr).AltQty = Itemdata.AltQty
        OpnItmInfo.udtItmJobIdRef(mCntr).AltUnit = Itemdata.AltUnit
        ' The alternate-unit price takes the main-unit list price, while the sub-unit price below
        ' uses the item's own ListPriceSU.
        OpnItmInfo.udtItmJobIdRef(mCntr).ListPriceAU = Itemdata.ListPriceMU
        OpnItmInfo.udtItmJobIdRef(mCntr).ConFSU = Itemdata.ConFSU
        OpnItmInfo.udtItmJobIdRef(mCntr).ConFTypeSU = Itemdata.ConFTypeSU

        OpnItmInfo.udtItmJobIdRef(mCntr).SubQty = Itemdata.SubQty
        OpnItmInfo.udtItmJobIdRef(mCntr).SubUnit = Itemdata.SubUnit

        OpnItmInfo.udtItmJobIdRef(mCntr).TotalAmt = Itemdata.Amount
        OpnItmInfo.udtItmJobIdRef(mCntr).WastagePer = 0
        OpnItmInfo.udtItmJobIdRef(mCntr).WastageQty = 0
        OpnItmInfo.udtItmJobIdRef(mCntr).WastageAmt = 0
        OpnItmInfo.udtItmJobIdRef(mCntr).ListPriceSU = Itemdata.ListPriceSU
        OpnItmInfo.udtItmJobIdRef(mCntr).Remarks = ""
        OpnItmInfo.udtItmJobIdRef(mCntr).Rectype = 0801
        OpnItmInfo.udtItmJobIdRef(mCntr).EnablePara = False
        OpnItmInfo.udtItmJobIdRef(mCntr).Par1 = ""
        OpnItmInfo.udtItmJobIdRef(mCntr).Par2 = ""
        OpnItmInfo.udtItmJobIdRef(mCntr).Par3 = ""
        OpnItmInfo.udtItmJobIdRef(mCntr).Par4 = ""
        OpnItmInfo.udtItmJobIdRef(mCntr).Par5 = ""
    End Sub

End Class
