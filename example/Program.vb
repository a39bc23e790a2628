''' <summary>
''' Does the host web application's part, then calls both libraries. Run it from its folder:
''' that folder is the application's physical path and holds App_Data.
''' </summary>
Module Program

    Sub Main()
        Dim appPath As String = Environment.CurrentDirectory & Path.DirectorySeparatorChar
        Directory.CreateDirectory(appPath & "App_Data")
        Serve(appPath)

        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Primary, False, False)
        Console.WriteLine("ImportBaseConfiguration: " & Queries.CheckDB.ImportBaseConfiguration)
        Queries.CheckDB.CheckDefaultConfig()
        Queries.CheckDB.CheckDefaultAgent()
        Console.WriteLine("First agent: " & Queries.GlobalQueries.GetFirstAgentGUID())
        For Each dt As DataTable In Queries.GlobalQueries.GetPollData().Tables
            Dim table As New UI.WebControls.Table()
            HTML.Table.DataTable_To_TableControl(table, dt)
            Console.WriteLine(dt.TableName & ": " & HTML.RenderControl(table))
        Next
        Console.WriteLine("Processors:" & vbLf & HardwareInfo.Processors.List(vbLf))
    End Sub

    ''' <summary>
    ''' A request to the application at appPath, as ASP.NET would make it, with App_Data as
    ''' |DataDirectory|. Mono's System.Web, started outside an ASP.NET host, reads the configuration
    ''' of a web application that isn't there; this program's app.config is put back in its place.
    ''' </summary>
    Private Sub Serve(appPath As String)
        AppDomain.CurrentDomain.SetData("DataDirectory", appPath & "App_Data")
        AppDomain.CurrentDomain.SetData(".appPath", appPath)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        Dim configSystem As FieldInfo = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim configuration As Object = configSystem?.GetValue(Nothing)
        HttpContext.Current = New HttpContext(New Hosting.SimpleWorkerRequest("/", appPath, "default.aspx", "", New StringWriter()))
        Console.WriteLine("Application path: " & HttpContext.Current.Request.PhysicalApplicationPath)
        configSystem?.SetValue(Nothing, configuration)
    End Sub

End Module
