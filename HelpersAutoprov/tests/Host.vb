' The tests share one database of each type and the shared state of Queries.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Does the host web application's part for the tests: its configuration names the database
''' (app.config: MariaDB; a child AppDomain gets a copy naming SQLite or the OleDB stand-in), and
''' a request gives the application's physical path.
''' </summary>
Friend Module Host

    ''' <summary>
    ''' The application's folder, which holds App_Data: one for each AppDomain.
    ''' </summary>
    Friend ReadOnly AppPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
        "app-" & Path.GetFileNameWithoutExtension(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)) & Path.DirectorySeparatorChar

    Private ReadOnly ConfigSystem As FieldInfo = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)

    ''' <summary>
    ''' Starts a request to the application at AppPath. Mono's System.Web, once started outside
    ''' an ASP.NET host, reads the configuration of a web application that isn't there; the
    ''' test's own configuration is put back in its place, as the host's configuration.
    ''' </summary>
    Friend Sub Serve()
        Directory.CreateDirectory(AppPath & "App_Data")
        AppDomain.CurrentDomain.SetData(".appPath", AppPath)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        Dim configuration As Object = ConfigSystem?.GetValue(Nothing)
        HttpContext.Current = New HttpContext(New Request())
        Assert.Equal(AppPath, HttpContext.Current.Request.PhysicalApplicationPath)
        ConfigSystem?.SetValue(Nothing, configuration)
    End Sub

    Private Class Request
        Inherits Hosting.SimpleWorkerRequest

        Public Sub New()
            MyBase.New("/", AppPath, "default.aspx", "", New StringWriter())
        End Sub

        Public Overrides Function MapPath(virtualPath As String) As String
            Return Path.Combine(AppPath, virtualPath.TrimStart("/"c))
        End Function
    End Class

    ''' <summary>
    ''' Starts a request and empties the configured database: drops MySQL's tables, deletes
    ''' SQLite's files.
    ''' </summary>
    Friend Sub EmptyDatabase()
        Serve()
        If SQL2.GetDbType() = SQL2.dbTypes.MySQL Then
            For Each table As String In Column("SELECT TABLE_NAME FROM information_schema.TABLES WHERE TABLE_SCHEMA=DATABASE()")
                SQL2.ExecuteCommand("DROP TABLE " & table)
            Next
        Else
            For Each file As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.sqlite")
                IO.File.Delete(file)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Calls CheckDbTables for a Primary server, as the host does.
    ''' </summary>
    Friend Sub CheckDbTables(licensingEnabled As Boolean, licensingUseInternRequest As Boolean)
        HelpersAutoprov.Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Primary, licensingEnabled, licensingUseInternRequest)
    End Sub

    ''' <summary>
    ''' An empty database with every table, the licence tables included.
    ''' </summary>
    Friend Sub NewDatabase()
        EmptyDatabase()
        CheckDbTables(True, True)
    End Sub

    Friend Function Column(sql As String) As List(Of String)
        Return SQL2.GetDataTable(New StringBuilder(sql)).Rows.Cast(Of DataRow)().Select(Function(r) Convert.ToString(r(0))).ToList()
    End Function

    ''' <summary>
    ''' The column names of a table, from the database's own catalogue, in their order.
    ''' </summary>
    Friend Function TableColumns(table As String) As List(Of String)
        If SQL2.GetDbType() = SQL2.dbTypes.MySQL Then
            Return Column("SELECT COLUMN_NAME FROM information_schema.COLUMNS WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='" & table & "' ORDER BY ORDINAL_POSITION")
        End If
        Return Column("SELECT name FROM pragma_table_info('" & table & "')")
    End Function

    Friend Function Tables() As List(Of String)
        Dim names As List(Of String) = Column(If(SQL2.GetDbType() = SQL2.dbTypes.MySQL,
            "SELECT TABLE_NAME FROM information_schema.TABLES WHERE TABLE_SCHEMA=DATABASE()", "SELECT name FROM sqlite_master WHERE type='table'"))
        Return names.OrderBy(Function(n) n, StringComparer.Ordinal).ToList()
    End Function

    ''' <summary>
    ''' Inserts a row given as name, value, name, value, ... with GUID among them.
    ''' </summary>
    Friend Sub Insert(table As String, ParamArray nameValues() As Object)
        Dim fields As New List(Of SQL2.FieldValue)
        For i As Integer = 0 To nameValues.Length - 1 Step 2
            fields.Add(New SQL2.FieldValue(nameValues(i), nameValues(i + 1)))
        Next
        Assert.True(SQL2.SaveRow(table, fields, "GUID", fields.First(Function(f) f.Name = "GUID").Value, True))
    End Sub

    ''' <summary>
    ''' Runs work in a new AppDomain whose configuration names the database type, with that
    ''' database emptied first, and returns what work left as the domain's data "result".
    ''' </summary>
    Friend Function RunIn(type As SQL2.dbTypes, work As CrossAppDomainDelegate) As Object
        Dim config As XDocument = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        config.Descendants("add").First(Function(e) e.@key = "DbType").@value = type.ToString()
        Dim setup As New AppDomainSetup With {
            .ApplicationBase = AppDomain.CurrentDomain.BaseDirectory,
            .ConfigurationFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, type.ToString() & ".config")}
        config.Save(setup.ConfigurationFile)
        Dim domain As AppDomain = AppDomain.CreateDomain(type.ToString(), Nothing, setup)
        Try
            domain.DoCallBack(AddressOf EmptyDatabase)
            domain.DoCallBack(work)
            Return domain.GetData("result")
        Finally
            AppDomain.Unload(domain)
        End Try
    End Function

    Friend Sub SetResult(value As Object)
        AppDomain.CurrentDomain.SetData("result", value)
    End Sub

End Module
