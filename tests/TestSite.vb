<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A database the tests fill themselves, and the page processed as the site processes it.</summary>
Public Module TestSite
    ''' <summary>A new database from the schema with the test's rows; the schema's settings and panic limits stay.</summary>
    Public Sub FillDatabase(ByVal sql As String)
        ' The site's culture, and the test's folder as the hosted site's folder, with its Web.config and App_Data.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB")
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        AppDomain.CurrentDomain.SetData("DataDirectory", dir)
        AppDomain.CurrentDomain.SetData(".appPath", dir)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes")
        Dim file As String = Path.Combine(dir, "tpr-test.db")
        If IO.File.Exists(file) Then IO.File.Delete(file)
        Using con As New SqliteConnection("Data Source=" & file)
            con.Open()
            Using cmd As New SqliteCommand(IO.File.ReadAllText(Path.Combine(dir, "schema.sql")) & sql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Sets HttpContext.Current to a request of the page with the query, writing to output; with a signed-in user when userName is given.</summary>
    Public Function NewContext(ByVal query As String, ByVal output As TextWriter, Optional ByVal userName As String = "nurse") As HttpContext
        Dim context As New HttpContext(New WorkerRequest(query, output))
        Dim session As New HttpSessionStateContainer("test", New SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False)
        SessionStateUtility.AddHttpSessionStateToContext(context, session)
        If userName IsNot Nothing Then context.Session("UserName") = userName
        HttpContext.Current = context
        Return context
    End Function

    ''' <summary>The HTML of the page for the query, processed as the site processes it.</summary>
    Public Function ProcessPage(ByVal query As String, Optional ByVal userName As String = "nurse") As String
        Dim output As New StringWriter()
        Dim context As HttpContext = NewContext(query, output, userName)
        Dim page As New ASP.emr_tprchart_aspx()
        page.ProcessRequest(context)
        context.Response.Flush()
        Return output.ToString()
    End Function

    ''' <summary>A request of the page in the test's folder, which stands for the site's folder.</summary>
    Private Class WorkerRequest
        Inherits Hosting.SimpleWorkerRequest

        Public Sub New(ByVal query As String, ByVal output As TextWriter)
            MyBase.New("/", AppDomain.CurrentDomain.BaseDirectory, "EMR/TPRChart.aspx", query, output)
        End Sub

        Public Overrides Function GetRawUrl() As String
            Return "/EMR/TPRChart.aspx?" & GetQueryString()
        End Function

        Public Overrides Function MapPath(ByVal virtualPath As String) As String
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, virtualPath.TrimStart("/"c))
        End Function
    End Class
End Module
