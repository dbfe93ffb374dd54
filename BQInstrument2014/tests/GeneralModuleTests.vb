' The module keeps its state in shared gs_ fields and the registry: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance of this class for every test, so the constructor's cleanup runs
''' before each one.
''' </summary>
Public Class GeneralModuleTests

    Private Const App As String = "BQTests"

    ''' <summary>
    ''' Binding to port 0 makes the OS pick a free port. Stopping the listener releases it for the
    ''' FTP or HTTP server, though another process could take it in between.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' Fixed dates let the CSV and JSON assertions match exact text such as "3/4/2020".
    ''' </summary>
    Private Shared Sub RecordUsage(ByVal form As String, ByVal seconds As String, ByVal count As String)
        gf_SaveRegSetting(App & "\Usage", form, "Seconds", seconds)
        gf_SaveRegSetting(App & "\Usage", form, "Count", count)
        gf_SaveRegSetting(App & "\Usage", form, "FirstTimeStartDate", New Date(2020, 3, 4, 10, 0, 0).ToString)
        gf_SaveRegSetting(App & "\Usage", form, "EndDate", New Date(2020, 3, 5, 11, 0, 0).ToString)
    End Sub

    ''' <summary>
    ''' Removing the Usage keys and the CSV file gives each test an empty start. "P1" is the product
    ''' code the CSV and JSON rows are expected to carry.
    ''' </summary>
    Public Sub New()
        gp_DeleteKeys(App, "Usage")
        gs_AppCode = App
        gs_ProductCode = "P1"
        gs_CSVFileNamePath = Path.Combine(Path.GetTempPath(), "bqtests.csv")
        File.Delete(gs_CSVFileNamePath)
    End Sub

    <Fact>
    Public Sub SettingRoundTripsAndMissingOneGivesDefault()
        gf_SaveRegSetting(App, "frmMain", "Width", 640)
        ' The integer 640 is saved and read back as the string "640".
        Assert.Equal("640", gf_GetRegSetting(App, "frmMain", "Width", "1"))
        Assert.Equal("7", gf_GetRegSetting(App, "frmMain", "NoSuchKey", "7"))
        ' A missing form returns the default unchanged, spaces included.
        Assert.Equal(" 8 ", gf_GetRegSetting(App, "frmNoSuchForm", "Width", " 8 "))
    End Sub

    <Fact>
    Public Sub DeleteKeysRemovesTheFormsTree()
        gf_SaveRegSetting(App & "\frmGone\Deep", "Grid", "Col", 1)
        gp_DeleteKeys(App, "frmGone")
        ' Deleting the form also removed the nested Deep key beneath it.
        Assert.Null(Registry.CurrentUser.OpenSubKey("SOFTWARE\BRINOMEX\" & App & "\frmGone"))
        ' A second delete of a key that is already gone must not throw.
        gp_DeleteKeys(App, "frmGone")
    End Sub

    <Fact>
    Public Sub CleanFileNameRemovesIllegalCharactersAndSpaces()
        ' Each of \ / : * ? " < > | and the space is dropped, while the dot is kept.
        Assert.Equal("abcdefg.csv", gf_CleanFileNameString("a\b/c:d*e?f""<>| g.csv"))
    End Sub

    <Fact>
    Public Sub CsvHasHeaderAndARowPerFormAndAppendsWithoutASecondHeader()
        RecordUsage("frmOne", "10", "2")
        RecordUsage("frmTwo", "20", "3")
        gf_WriteRegistryToCSVFile()
        ' Two writes give 5 lines: one header plus two rows per write. So the second write appends
        ' to the file without adding a header.
        gf_WriteRegistryToCSVFile()
        Dim lines As String() = File.ReadAllLines(gs_CSVFileNamePath)
        Assert.Equal(5, lines.Length)
        Assert.StartsWith("ProductCode,ModuleID,Seconds,Count", lines(0))
        ' Form names come out lower-cased ("frmOne" becomes "frmone"), and every field is quoted.
        Assert.Contains(lines, Function(l) l.StartsWith("""P1"",""frmone"",""10"",""2"",""3/4/2020 "))
        Assert.Contains(lines, Function(l) l.StartsWith("""P1"",""frmtwo"",""20"",""3"","))
        Assert.Equal(1, Array.FindAll(lines, Function(l) l.StartsWith("ProductCode")).Length)
    End Sub

    <Fact>
    Public Sub DeleteCsvFileRemovesIt()
        File.WriteAllText(gs_CSVFileNamePath, "x")
        gp_DeleteCSVFile(App, "Usage")
        Assert.False(File.Exists(gs_CSVFileNamePath))
        ' Calling it again with no file present must not throw.
        gp_DeleteCSVFile(App, "Usage")
    End Sub

    <Fact>
    Public Sub FtpUploadArrivesInTheServersFolder()
        ' A GUID in the folder name keeps runs from sharing upload folders.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "bqftp" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllText(gs_CSVFileNamePath, "ProductCode" & vbCrLf & """P1""" & vbCrLf)
        Dim port As Integer = FreePort()
        ' pyftpdlib serves the folder on the free port with write access (-w) for user tester with
        ' password pw.
        Dim server As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & port & " -w -d " & folder & " -u tester -P pw") With {.UseShellExecute = False})
        Try
            Dim started As Date = Now
            ' This polls with TCP connects every 200 ms until the server accepts, and rethrows
            ' after 15 seconds.
            Do
                Try
                    Using probe As New Net.Sockets.TcpClient("127.0.0.1", port)
                    End Using
                    Exit Do
                Catch ex As Net.Sockets.SocketException
                    If Now > started.AddSeconds(15) Then Throw
                    Threading.Thread.Sleep(200)
                End Try
            Loop
            ' gf_UploadFTPFile takes its host and credentials from these shared fields.
            gs_FTPHost = "ftp://127.0.0.1:" & port & "/"
            gs_AuthUserID = "tester"
            gs_AuthPassword = "pw"
            Assert.True(gf_UploadFTPFile())
            Dim sent As String() = Directory.GetFiles(folder, "*.csv")
            Assert.Single(sent)
            Assert.Contains("""P1""", File.ReadAllText(sent(0)))
            gs_AuthPassword = "wrong"
            ' A failed login makes it return False rather than throw.
            Assert.False(gf_UploadFTPFile())
        Finally
            ' Kill runs even when an assertion fails, so no server is left running.
            server.Kill()
            server.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub UrlEncodeEncodesPercentFirst()
        ' % → %25, space → %20, $ → %24, & → %26, / → %2F, and letters stay as they are.
        Assert.Equal("100%25%20%24%26a%2Fb", MyUrlEncode("100% $&a/b"))
        Assert.Equal("", MyUrlEncode(Nothing))
    End Sub

    <Fact>
    Public Sub MakeUSDateShortAndLong()
        ' Fixing the culture keeps the date text stable. The long form adds the time with seconds
        ' and AM/PM.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Dim d As New Date(2003, 1, 13, 14, 5, 9)
        Assert.Equal("1/13/2003", MakeUSDATE(d))
        Assert.Equal("1/13/2003 2:05:09 PM", MakeUSDATE(d, True))
    End Sub

    <Fact>
    Public Sub JsonHasAMemberSetPerFormWithNumbersAndIsEmptyWithoutUsage()
        ' With no usage keys it returns an empty string, not "[]".
        Assert.Equal(String.Empty, gf_WriteRegistryToJSONStream())
        RecordUsage("frmOne", "10", "2")
        Dim json As String = gf_WriteRegistryToJSONStream()
        ' Seconds and Count are unquoted numbers and the dates are in short form. UserID is null
        ' because gs_UserID is not set here.
        Assert.StartsWith("[{""ProdCode"":""P1"",""ModuleID"":""frmone"",""Seconds"":10,""Count"":2,""StartDate"":""3/4/2020"",""EndDate"":""3/5/2020"",", json)
        Assert.EndsWith(",""UserID"":null}]", json)
    End Sub

    <Fact>
    Public Sub PostReachesTheListenerWithBodyAndBasicHeaderAndFailsWithError()
        Dim port As Integer = FreePort()
        Dim url As String = "http://127.0.0.1:" & port & "/usage/"
        Dim listener As New Net.HttpListener()
        listener.Prefixes.Add(url)
        listener.Start()
        Dim body As String = Nothing
        Dim auth As String = Nothing
        ' The task serves exactly one request, keeps its body and Authorization header, and
        ' answers "stored 1".
        Dim serve As Threading.Tasks.Task = Threading.Tasks.Task.Run(
            Sub()
                Dim context As Net.HttpListenerContext = listener.GetContext()
                body = New StreamReader(context.Request.InputStream).ReadToEnd()
                auth = context.Request.Headers("Authorization")
                Dim answer As Byte() = Text.Encoding.UTF8.GetBytes("stored 1")
                context.Response.OutputStream.Write(answer, 0, answer.Length)
                context.Response.Close()
            End Sub)
        Try
            ' The function returns the response body. The credentials travel as a Basic header of
            ' "u:p".
            Assert.Equal("stored 1", gf_POSTUsageDataUsingWebAPI(url, "[{""a"":1}]", UserName:="u", PassWord:="p", pTimeOut:=10000))
            ' Waiting ensures body and auth have been written before they are checked.
            serve.Wait()
            Assert.Equal("[{""a"":1}]", body)
            Assert.Equal("Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("u:p")), auth)
        Finally
            listener.Stop()
        End Try
        ' With the listener stopped, the POST returns "Error" instead of throwing.
        Assert.Equal("Error", gf_POSTUsageDataUsingWebAPI(url, "[]"))
    End Sub

End Class
