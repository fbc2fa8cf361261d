' Holds the process-wide state that forms share: connection objects and strings, login details for
' the Busy and Dollar sides, and selection flags. The helpers do three jobs. They build date
' literals for SQL text, look up Master1 records by name or by code over the open connections, and
' append tab-separated lines to a log file. DollarConn or BusyConn must be opened before the
' lookups run, and ErrorLogFileName must be set before logging.
Imports System.Data.OleDb

Module Publicvariables
    Public g_Provider As Integer

    Public Const DB_JET = 1
    Public FormID As String = ""

    Public SoftwareID As Integer
    Public SoftwarePassword As String
    Public SoftwareDbExt As String
    Public SoftwareCompanyInfo As String
    Public SoftwareAppPath As String
    Public ImportMasterOpening As Boolean = False
    Public Structure TmpCompDets
        Public IsLogin As Boolean
        Public MainConnectionString As String
        Public DbConnectionString As String
        Public FinYr As String
        Public DbType As Integer
        Public LoginCompanyName As String
        Public LoginCompanyCode As String
        Public LoginUserName As String
        Public FinYrStartDate As Date
    End Structure
    ''' <summary>
    ''' One instance holds each side's login and connection details.
    ''' </summary>
    Public Busy_Comp_Dets, Dollar_Comp_Dets As TmpCompDets

    Public Const Busy = 1
    Public Const Dollar = 2
    Public MyAtConn, DollarConn, BusyConn As ADODB.Connection
    Public ExternalVchId, MyAtConn_ConnectionString, DollarDBConn_ConnectionString, DollarConn_ConnectionString, BusyConn_ConnectionString As String

    Public BusyUserName, DollarUserName, BusyCompanyName, BusyCompanyCode As String
    Public ErrorLogFileName As String = ""
    Public DierectTranssfer As Boolean
    Public DollarCompanyName, DollarCompanyCode As String
    Public YesNoID As Integer
    Public SelectedMasterCodes As String
    Public GSTMasterType As Integer
    Public Function GetDateQryStr(P_Date) As String
        ' If formatting fails, the error is swallowed and the function returns Nothing.
        On Error Resume Next
        ' Jet SQL needs dates wrapped in #; other providers get a quoted string. Both use the
        ' dd-MMM-yyyy form.
        If g_Provider = DB_JET Then
            GetDateQryStr = "#" & Format(P_Date, "dd-MMM-yyyy") & "#"
        Else
            GetDateQryStr = "'" & Format(P_Date, "dd-MMM-yyyy") & "'"
        End If

    End Function
    Public Function GetDateQryStrDollar(P_Date) As String
        On Error Resume Next
        If g_Provider = DB_JET Then
            ' CDate turns string input into a date under the current culture before it is
            ' formatted.
            GetDateQryStrDollar = "#" & Format(CDate(P_Date), "dd-MMM-yyyy") & "#"
        Else
            GetDateQryStrDollar = "'" & Format(CDate(P_Date), "dd-MMM-yyyy") & "'"
        End If

    End Function
    ''' <summary>
    ''' Expects day, numeric month and year, split by / or -. For example, "7/3/Y" becomes
    ''' "7-Mar-Y". With no error handler, input with fewer than three parts throws.
    ''' </summary>
    Public Function GetDateString(P_Date)
        P_Date = Replace(P_Date, "/", "-")
        Dim Day, Mnth, Year As Object
        Dim A = Split(P_Date, "-")
        Day = A(0)
        Mnth = Left(MonthName(A(1)), 3)
        Year = A(2)
        GetDateString = Day & "-" & Mnth & "-" & Year

    End Function
    Public Function DollarMasterName2Code(P_Name, MasterType) As String
        On Error Resume Next
        Dim DollarMCodeRs As New ADODB.Recordset
        ' Apostrophes are doubled so the name fits in the quoted literal. If no row matches,
        ' reading Code fails silently and the result stays Nothing.
        DollarMCodeRs.Open("Select Code From Master1  Where MasterType=" & CLng(MasterType) & " and Name='" & Replace(P_Name, "'", "''") & "'", DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        DollarMasterName2Code = DollarMCodeRs("Code").Value
        DollarMCodeRs.Close()
    End Function
    Public Function BusyMasterCode2Name(P_Code) As String
        On Error Resume Next
        Dim BusyMCodeRs As New ADODB.Recordset
        BusyMCodeRs.Open("Select Name From Master1  Where Code=" & CLng(P_Code), BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        BusyMasterCode2Name = BusyMCodeRs("Name").Value
        BusyMCodeRs.Close()
    End Function
    Public Sub SaveErrorToErrorLogFile(ByVal P_Error1 As String, Optional ByVal P_Error2 As String = "", Optional ByVal P_Error3 As String = "", Optional ByVal P_Error4 As String = "", Optional ByVal P_Error5 As String = "")
        On Error Resume Next
        ' Opens in append mode. Any failure, such as an unset file name, is ignored.
        Dim objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(ErrorLogFileName, True)
        objWriter.WriteLine(Now & vbTab & P_Error1 & vbTab & P_Error2 & vbTab & P_Error3 & vbTab & P_Error4 & vbTab & P_Error5)
        objWriter.Close()
    End Sub
End Module
