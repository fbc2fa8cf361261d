Imports System.Collections.Specialized
Imports System.Xml.Linq
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds fresh SQLite copies of the sample companies from stubs/samples and opens them the way
''' the start does, with the settings of src/App.config pointed at the copies.
''' </summary>
Module SampleCompanies
    Public Function OpenFreshSamples() As String
        ' A new GUID-named folder on each call keeps test runs from sharing database files.
        Dim Folder = Path.Combine(Path.GetTempPath(), "lanrizo-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Build(Path.Combine(Folder, "source.db"), "source.sql")
        Build(Path.Combine(Folder, "target.db"), "target.sql")
        Dim Settings As New NameValueCollection
        ' Every add element of App.config becomes a key and value pair.
        For Each Add In XDocument.Load(SamplePath("App.config")).Descendants("add")
            Settings(Add.@key) = Add.@value
        Next
        For Each Key In {"BusyConnectionString", "DollarConnectionString", "MyAtConnectionString"}
            ' The second semicolon-separated part of each connection string is taken to be Data
            ' Source with a bare file name, and it is rewritten to that file inside Folder.
            Dim Parts = Settings(Key).Split(";"c)
            Parts(1) = "Data Source=" & Path.Combine(Folder, Parts(1).Replace("Data Source=", ""))
            Settings(Key) = String.Join(";", Parts)
        Next
        ' The settings must be loaded before the connections open.
        StartModule.LoadSettings(Settings)
        StartModule.OpenConnections()
        Return Folder
    End Function

    ''' <summary>Once a modal dialog of type T shows, hands it to Answer.</summary>
    Public Sub WhenShown(Of T As Form)(ByVal Answer As Action(Of T))
        ' A Windows Forms timer ticks on the UI thread even while a modal loop runs. That lets it
        ' find the dialog opened by a later click, checking every 50 ms for one that is modal and
        ' visible. It stops before answering, so Answer runs only once.
        Dim Tick As New Timer With {.Interval = 50}
        AddHandler Tick.Tick, Sub()
                                  Dim Dialog = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(F) F.Modal And F.Visible)
                                  If Dialog IsNot Nothing Then Tick.Stop() : Answer(Dialog)
                              End Sub
        Tick.Start()
    End Sub

    Private Function SamplePath(ByVal Name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "samples", Name)
    End Function

    Private Sub Build(ByVal DbFile As String, ByVal DataFile As String)
        Using Conn As New SqliteConnection("Data Source=" & DbFile & ";Version=3")
            Conn.Open()
            ' The schema is applied first and then the company's data, each file run as one
            ' command.
            For Each SqlFile In {"schema.sql", DataFile}
                Using Cmd = Conn.CreateCommand()
                    Cmd.CommandText = File.ReadAllText(SamplePath(SqlFile))
                    Cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub
End Module
