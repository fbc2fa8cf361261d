' Stands in for the target program's add-on library (DEN21): writing a voucher's header into Tran1
' and its lines into Tran2 of the target company, shared by the accounting and inventory savers.

Friend Module Vouchers

    ''' <summary>
    ''' One Tran2 line. Ledger rows (RecType 1): Value1 the amount, credit positive. Item rows
    ''' (RecType 2): Value1/Value2 main/alternate quantity, Value3 the amount, D2 the price, CM3 the
    ''' unit. Bill sundry rows (RecType 3): Value1 percentage, Value2 base, Value3 the amount.
    ''' </summary>
    Friend Structure Line
        Public SrNo As Integer
        Public RecType As Integer
        Public MasterCode1 As Long
        Public MasterCode2 As Long
        Public Value1 As Double
        Public Value2 As Double
        Public Value3 As Double
        Public Price As Double
        Public Unit As Long
        Public Narration As String
    End Structure

    ''' <summary>
    ''' Writes the header under VchCode, a new code (the highest so far plus one) when 0, and
    ''' replaces its lines. Progress, when given, gets the percentage of lines written. Gives the
    ''' voucher's VchCode.
    ''' </summary>
    Friend Function Save(ByVal VchCode As Long, ByVal VchType As Integer, ByVal VchDate As Date, ByVal VchNo As String, ByVal AutoVchNo As Long,
                         ByVal ExternalVchId As String, ByVal SeriesCode As Long, ByVal Party As Long, ByVal MatCent As Long, ByVal Amount As Double,
                         ByVal Lines As List(Of Line), ByVal Progress As IProgress(Of Integer)) As Long
        Dim Dated As String = VchDate.ToString("yyyy-MM-dd")
        If VchNo Is Nothing Then VchNo = ""
        If ExternalVchId Is Nothing Then ExternalVchId = ""
        If VchCode = 0 Then VchCode = CLng(Scalar("Select IfNull(Max(VchCode), 0) + 1 From Tran1"))

        If Scalar("Select Count(*) From Tran1 Where VchCode = ?", VchCode) = 0 Then
            Exec("Insert Into Tran1 (VchCode) Values (?)", VchCode)
        End If
        Exec("Update Tran1 Set VchType = ?, Date = ?, Dated = ?, VchNo = ?, AutoVchNo = ?, ExternalVchId = ?, VchSeriesCode = ?, MasterCode1 = ?, MasterCode2 = ?, VchAmtBaseCur = ? Where VchCode = ?",
             VchType, Dated, Dated, VchNo, AutoVchNo, ExternalVchId, SeriesCode, Party, MatCent, Amount, VchCode)

        Exec("Delete From Tran2 Where VchCode = ?", VchCode)
        For I As Integer = 0 To Lines.Count - 1
            Dim L As Line = Lines(I)
            Exec("Insert Into Tran2 (VchCode, VchType, Date, Dated, VchNo, SrNo, RecType, MasterCode1, MasterCode2, Value1, Value2, Value3, D2, CM3, ShortNar) Values (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                 VchCode, VchType, Dated, Dated, VchNo, L.SrNo, L.RecType, L.MasterCode1, L.MasterCode2, L.Value1, L.Value2, L.Value3, L.Price, L.Unit, If(L.Narration, ""))
            If Progress IsNot Nothing Then Progress.Report(CInt((I + 1) * 100 / Lines.Count))
        Next
        Return VchCode
    End Function

End Module
