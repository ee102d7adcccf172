Imports System.Net
Imports System.Net.Sockets

' The device's own FTP server, driven through the Server screen and checked with an independent
' client (Mono's FtpWebRequest) and with the program's own client.
<Collection("Program")>
Public Class ServerTests

    ''' <summary>
    ''' Opens the Server screen, fills in port, home folder and user name, and starts the server;
    ''' the port is read back from the box so callers connect to what was typed.
    ''' </summary>
    Private Shared Function StartServer(ByVal form As DalderixClient, ByVal home As String) As Integer
        form.MenuItem4.PerformClick()
        form.TextBox101.Text = FreePort().ToString
        form.TextBox102.Text = home
        form.TextBox103.Text = "tester"
        form.MenuItem103.PerformClick()
        Return CInt(form.TextBox101.Text)
    End Function

    ''' <summary>
    ''' Every request logs in with password any, so these tests expect the server to accept or
    ''' refuse on the user name. KeepAlive is off so that each request closes its control
    ''' connection. The server turns a second concurrent client away with 421, so a connection kept
    ''' open would block the next request.
    ''' </summary>
    Private Shared Function Ftp(ByVal port As Integer, ByVal path As String, ByVal method As String, Optional ByVal user As String = "tester") As FtpWebRequest
        Dim Request = CType(WebRequest.Create("ftp://127.0.0.1:" & port & path), FtpWebRequest)
        Request.Method = method
        Request.Credentials = New NetworkCredential(user, "any")
        Request.KeepAlive = False
        Return Request
    End Function

    Private Shared Function Read(ByVal request As FtpWebRequest) As String
        Using Response = request.GetResponse(), Reader As New StreamReader(Response.GetResponseStream())
            Return Reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Returns CommandOK for any request that succeeds; otherwise it returns the status of the
    ''' server's error reply carried by the WebException.
    ''' </summary>
    Private Shared Function ReplyCode(ByVal request As FtpWebRequest) As FtpStatusCode
        Try
            request.GetResponse().Close()
            Return FtpStatusCode.CommandOK
        Catch ex As WebException
            Return CType(ex.Response, FtpWebResponse).StatusCode
        End Try
    End Function

    <Fact>
    Public Sub ServerListsDownloadsUploadsAndChangesFolder()
        Dim Home As String = NewFolder("a.txt", "sub/", "sub/inner.txt")
        Using Form = StartForm()
            Dim Port As Integer = StartServer(Form, Home)
            ' Once the server is running, the screen swaps the settings boxes for the log list.
            Assert.True(Form.ListBox101.Visible)
            Assert.False(Form.TextBox101.Visible)
            Try
                Dim Listing As String = Read(Ftp(Port, "/", WebRequestMethods.Ftp.ListDirectoryDetails))
                ' Listing lines end in CRLF, and with (?m) the $ matches just before the LF, so
                ' each pattern ends with \r. The folder's size reads 0, and a.txt's reads 16, the
                ' length of "content of a.txt".
                Assert.Matches("(?m)^drwxr-xr-x 1 owner group 0 \w{3} \d\d \d\d:\d\d sub\r$", Listing)
                Assert.Matches("(?m)^-rw-r--r-- 1 owner group 16 \w{3} \d\d \d\d:\d\d a\.txt\r$", Listing)
                Assert.Equal("content of a.txt", Read(Ftp(Port, "/a.txt", WebRequestMethods.Ftp.DownloadFile)))
                ' A path ending in a slash lists that subfolder.
                Assert.Contains("inner.txt", Read(Ftp(Port, "/sub/", WebRequestMethods.Ftp.ListDirectoryDetails)))

                Dim Upload = Ftp(Port, "/sub/up.txt", WebRequestMethods.Ftp.UploadFile)
                Using Stream = Upload.GetRequestStream()
                    Stream.Write(New Byte() {1, 2, 3}, 0, 3)
                End Using
                Upload.GetResponse().Close()
                ' The three bytes must arrive unchanged at the given path under the home folder.
                Assert.Equal(New Byte() {1, 2, 3}, File.ReadAllBytes(Path.Combine(Home, "sub", "up.txt")))

                ' An unknown user is refused with 530 (NotLoggedIn), and DELE gets 502
                ' (CommandNotImplemented) with the file left in place.
                Assert.Equal(FtpStatusCode.NotLoggedIn, ReplyCode(Ftp(Port, "/", WebRequestMethods.Ftp.ListDirectory, "intruder")))
                Assert.Equal(FtpStatusCode.CommandNotImplemented, ReplyCode(Ftp(Port, "/a.txt", WebRequestMethods.Ftp.DeleteFile)))
                Assert.True(File.Exists(Path.Combine(Home, "a.txt")))
                ' DoEvents lets pending form work run so that the log list holds the RETR line
                ' from the download.
                Application.DoEvents()
                Assert.Contains(Form.ListBox101.Items.Cast(Of String)(), Function(Line) Line.StartsWith("RETR "))
            Finally
                ' Stopping in Finally ends the server even when an assertion fails, so it does not
                ' keep listening on the port.
                Form.MenuItem104.PerformClick()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SecondClientGetsBusyReplyAndStopClosesThePort()
        Using Form = StartForm()
            Dim Port As Integer = StartServer(Form, NewFolder())
            ' The first client reads the 220 greeting and stays connected while the second one
            ' connects, so the 421 shows that only one client is served at a time.
            Using First As New TcpClient("127.0.0.1", Port), FirstReader As New StreamReader(First.GetStream())
                Assert.StartsWith("220 ", FirstReader.ReadLine())
                Using Second As New TcpClient("127.0.0.1", Port), SecondReader As New StreamReader(Second.GetStream())
                    Assert.StartsWith("421 ", SecondReader.ReadLine())
                End Using
            End Using
            ' Stop restores the settings boxes and closes the listener, so a fresh connection is
            ' refused.
            Form.MenuItem104.PerformClick()
            Assert.True(Form.TextBox101.Visible)
            Assert.False(Form.ListBox101.Visible)
            Assert.Throws(Of SocketException)(Sub() Call New TcpClient("127.0.0.1", Port).Close())
        End Using
    End Sub

    <Fact>
    Public Sub ExpiredTrialDoesNotRunTheServer()
        ' A trial started 30 days ago is past its 15 days, so Start only shows expired and nothing
        ' listens on the port.
        Using Form = StartForm(Now.AddDays(-30).ToString("yyyyMMdd"))
            Form.MenuItem4.PerformClick()
            Form.TextBox101.Text = FreePort().ToString
            Assert.Equal("expired|", Click(Form.MenuItem103))
            Assert.False(Form.ListBox101.Visible)
            Assert.Throws(Of SocketException)(Sub() Call New TcpClient("127.0.0.1", CInt(Form.TextBox101.Text)).Close())
        End Using
    End Sub

    <Fact>
    Public Sub HomeDirectoryAcceptTakesTheSelectedSubfolder()
        Dim Home As String = NewFolder("pick/")
        Using Form = StartForm()
            Form.MenuItem4.PerformClick()
            ' The Server screen opens with port 21 and user anonymous before anything is typed.
            Assert.Equal("21", Form.TextBox101.Text)
            Assert.Equal("anonymous", Form.TextBox103.Text)
            Form.TextBox102.Text = Home
            ' MenuItem105 browses the home box's folder under its own menu, MainMenu102; item 1 is
            ' the parent entry and item 2 the folder pick.
            Form.MenuItem105.PerformClick()
            Assert.Same(Form.MainMenu102, Form.Menu)
            Assert.Equal("..", Form.ListView101.Items(1).Text)
            Form.ListView101.Items(2).Selected = True
            ' Accepting writes the chosen folder's full path into the home box and restores
            ' MainMenu101; MenuItem101 then returns to the main screen.
            Form.MenuItem107.PerformClick()
            Assert.Equal(Path.Combine(Home, "pick"), Form.TextBox102.Text)
            Assert.Same(Form.MainMenu101, Form.Menu)
            Form.MenuItem101.PerformClick()
            Assert.True(Form.Panel1.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TheProgramsOwnClientListsItsOwnServer()
        Using Form = StartForm()
            Dim Port As Integer = StartServer(Form, NewFolder("mine.txt", "folder/"))
            Try
                LoginBoxes(Form, Port, "tester", "x")
                Module1.AryFile1 = New ArrayList
                ' The program's own client logs in as tester, and the listing of its own server is
                ' expected to be read as UnixServer 1, with mine.txt at row 1.
                Form.ReadHost(0)
                Assert.Equal(1S, Module1.UnixServer)
                Assert.Equal(1, RowOf(Module1.AryFile1, "fmine.txt"))
                Form.ChangDir("\folder", "folder")
                ' Entering the folder through ChangDir puts the parent entry at row 0.
                Assert.Equal(0, RowOf(Module1.AryFile1, "a.."))
            Finally
                Form.MenuItem104.PerformClick()
            End Try
        End Using
    End Sub

End Class
