Imports System.Collections.Specialized
Imports System.Configuration
Imports System.IO

''' <summary>
''' Reads App.config into global settings, opens the three ADODB connections and then runs one
''' import screen. Main calls LoadSettings before OpenConnections because OpenConnections uses the
''' connection strings that LoadSettings sets. Application.Run blocks until the screen closes, and
''' only then may the log dialog appear.
''' </summary>
Module StartModule
    ''' <summary>
    ''' Opens the source, target and tool-log companies named in App.config, runs the screen (the
    ''' voucher import when given the argument vouchers, else the masters screen), then
    ''' shows the run log when the screen set FrmErrorList.P_Type.
    ''' </summary>
    Public Sub Main()
        LoadSettings(ConfigurationManager.AppSettings)
        OpenConnections()
        ' Command() returns the whole argument text, and the comparison is exact and
        ' case-sensitive, so any other text opens the masters screen.
        If Command() = "vouchers" Then
            Application.Run(New FrmImportVouchers)
        Else
            Application.Run(New FrmImportMasters)
        End If
        If FrmErrorList.P_Type <> 0 Then FrmErrorList.ShowDialog()
    End Sub

    Public Sub LoadSettings(ByVal S As NameValueCollection)
        BusyConn_ConnectionString = S("BusyConnectionString")
        DollarConn_ConnectionString = S("DollarConnectionString")
        DollarDBConn_ConnectionString = S("DollarConnectionString")
        MyAtConn_ConnectionString = S("MyAtConnectionString")
        BusyCompanyCode = S("BusyCompanyCode")
        BusyCompanyName = S("BusyCompanyName")
        DollarCompanyCode = S("DollarCompanyCode")
        DollarCompanyName = S("DollarCompanyName")
        DollarUserName = S("DollarUserName")
        ' The Busy side logs in under the same user name as the Dollar side.
        BusyUserName = DollarUserName
        ExternalVchId = S("ExternalVchId")
        GSTMasterType = CInt(S("GSTMasterType"))
        ' This must come after DollarUserName is set, because CompDets copies DollarUserName into
        ' each company's LoginUserName.
        Busy_Comp_Dets = CompDets(BusyConn_ConnectionString, BusyCompanyCode, BusyCompanyName, S("BusyFinYrStartDate"), S("BusyDbType"))
        Dollar_Comp_Dets = CompDets(DollarConn_ConnectionString, DollarCompanyCode, DollarCompanyName, S("DollarFinYrStartDate"), S("DollarDbType"))
        g_Provider = Busy_Comp_Dets.DbType
        ErrorLogFileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")
        FormID = Guid.NewGuid.ToString
        ' The screens type and read dates as dd-MM-yyyy.
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("en-IN")
        ' DefaultThreadCurrentCulture affects only threads created later, so the running UI thread
        ' is given the culture here too.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.DefaultThreadCurrentCulture
    End Sub

    Private Function CompDets(ByVal ConnStr As String, ByVal Code As String, ByVal Name As String, ByVal FinYrStart As String, ByVal DbType As String) As TmpCompDets
        CompDets.IsLogin = True
        CompDets.MainConnectionString = ConnStr
        CompDets.DbConnectionString = ConnStr
        CompDets.LoginCompanyCode = Code
        CompDets.LoginCompanyName = Name
        CompDets.LoginUserName = DollarUserName
        ' ParseExact throws if the setting is missing or not in yyyy-MM-dd form, and the program
        ' then stops before any connection opens.
        CompDets.FinYrStartDate = Date.ParseExact(FinYrStart, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        ' FinYr is the start year and the following year joined by a hyphen.
        CompDets.FinYr = Year(CompDets.FinYrStartDate) & "-" & (Year(CompDets.FinYrStartDate) + 1)
        CompDets.DbType = CInt(DbType)
    End Function

    ''' <summary>
    ''' Opens the three connections and creates the tool log's tables when they are missing.
    ''' </summary>
    Public Sub OpenConnections()
        BusyConn = New ADODB.Connection
        BusyConn.Open(BusyConn_ConnectionString)
        DollarConn = New ADODB.Connection
        DollarConn.Open(DollarConn_ConnectionString)
        MyAtConn = New ADODB.Connection
        MyAtConn.Open(MyAtConn_ConnectionString)
        ' The script runs on every start, so its statements must be safe to run again. Blank
        ' pieces, such as the one after the last semicolon, are skipped.
        For Each Statement As String In File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ToolLog.sql")).Split(";"c)
            If Statement.Trim <> "" Then MyAtConn.Execute(Statement)
        Next
    End Sub
End Module
