Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Partial Public Class DalderixClient
    Inherits System.Windows.Forms.Form

#Region "Server"

    ' The user name the server accepts, and whether "anonymous" is accepted too; they are read
    ' from the screen when the server starts.
    Private ServerUser As String
    Private ServerAnonymous As Boolean

    ''' <summary>
    ''' The Server screen. The boxes get their first values on the first opening only.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        ' The main panel is swapped for the server panel and the menu captions are translated
        ' again on each opening, so a change of LanguageCode shows the next time the screen opens.
        Panel1.Visible = False
        Panel101.Location = New Point(0, 0)
        Panel101.Visible = True
        MenuItem101.Text = Translate("Done", LanguageCode)
        MenuItem102.Text = Translate("Menu", LanguageCode)
        MenuItem103.Text = Translate("Run Server", LanguageCode)
        MenuItem104.Text = Translate("Stop Server", LanguageCode)
        MenuItem105.Text = Translate("Home Directory", LanguageCode)
        MenuItem106.Text = Translate("Done", LanguageCode)
        MenuItem107.Text = Translate("Accept", LanguageCode)
        Me.Menu = MainMenu101
        ' Loopback stays on the label when the host lookup throws or the host has no IPv4 address;
        ' otherwise the first IPv4 address found replaces it.
        Label101.Text = "127.0.0.1"
        Try
            For Each Ip As IPAddress In Dns.GetHostEntry(Dns.GetHostName()).AddressList
                If Ip.AddressFamily = AddressFamily.InterNetwork Then
                    Label101.Text = Ip.ToString
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
        ' ServerListPort is still zero only until the first opening or the first start, so the
        ' defaults fill the boxes once and later openings keep what the user typed.
        If ServerListPort = 0 Then
            ServerListPort = 21
            TextBox101.Text = "21"
            TextBox103.Text = "anonymous"
            TextBox102.Text = OpenDataDirServer
        End If
        ' The folder picker and the log are hidden so the settings boxes are what shows.
        ListView101.Visible = False
        ListBox101.Visible = False
    End Sub

    ''' <summary>
    ''' Home Directory: the folder in TextBox102, its parent as ".." and its subfolders.
    ''' </summary>
    Private Sub MenuItem105_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem105.Click, Button4.Click
        ' An empty, malformed or missing path, or a folder that cannot be read, ends in the catch
        ' with a "File not found" message and the picker stays hidden.
        Try
            ListView101.Columns.Clear()
            ListView101.FullRowSelect = True
            ListView101.Columns.Add(New ColHeader(Translate("Home Directory", LanguageCode), 238, HorizontalAlignment.Left, True))
            ListView101.Items.Clear()
            ' Item 0 must stay the full current folder and item 1 the ".." entry, because Accept
            ' reads item 0 to find the parent when ".." is picked.
            ListView101.Items.Add(Path.GetFullPath(TextBox102.Text))
            ListView101.Items.Add("..")
            For Each Dir1 As String In Directory.GetDirectories(Path.GetFullPath(TextBox102.Text))
                ListView101.Items.Add(Dir1)
            Next
            ListView101.Visible = True
            ListView101.BringToFront()
            ' MainMenu102 replaces the screen's menu while the picker is open; Accept and Done put
            ' MainMenu101 back.
            Me.Menu = MainMenu102
        Catch ex As Exception
            Filler = Translate("File not found", LanguageCode)
            MsgBox(Filler, , MsgTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Accept: picking ".." moves TextBox102 to the parent of item 0, and at a drive root GetParent
    ''' returns Nothing so the box is unchanged. Any other item, item 0 included, is taken as it is.
    ''' With nothing selected the box is left alone, and the picker closes in every case.
    ''' </summary>
    Private Sub MenuItem107_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem107.Click
        If ListView101.SelectedItems.Count > 0 Then
            If ListView101.SelectedItems(0).Text = ".." Then
                Dim Parent As DirectoryInfo = Directory.GetParent(ListView101.Items(0).Text)
                If Not Parent Is Nothing Then
                    TextBox102.Text = Parent.FullName
                End If
            Else
                TextBox102.Text = ListView101.SelectedItems(0).Text
            End If
        End If
        ListView101.Visible = False
        Me.Menu = MainMenu101
    End Sub

    ''' <summary>
    ''' Done in the picker closes it without touching the home directory box.
    ''' </summary>
    Private Sub MenuItem106_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem106.Click
        ListView101.Visible = False
        Me.Menu = MainMenu101
    End Sub

    ''' <summary>
    ''' Run Server: listens on TextBox101's port on the background thread and shows the log.
    ''' </summary>
    Private Sub MenuItem103_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem103.Click
        ' While NoReg is 2 the server will not start and the translated "expired" message is shown
        ' instead.
        If NoReg = 2 Then
            Filler = Translate("expired", LanguageCode)
            MsgBox(Filler, , MsgTitle)
            Exit Sub
        End If
        ' Only one listening thread may run; a Run click while it is alive does nothing.
        If Not m_clsBackgroundThread Is Nothing AndAlso m_clsBackgroundThread.IsAlive Then Exit Sub
        Try
            ' The settings are copied into fields here, so edits made while the server runs take
            ' effect only on the next start. A non-numeric port fails in CInt, a bad folder in
            ' GetFullPath, and a port in use in Bind; each lands in the catch and no thread is
            ' started.
            ServerListPort = CInt(TextBox101.Text)
            HostDir = Path.GetFullPath(TextBox102.Text)
            ServerUser = TextBox103.Text
            ServerAnonymous = CheckBox101.Checked
            ' The cancel flag is cleared so a thread started after an earlier Stop does not leave
            ' its loop at once.
            m_boolCancelRequested = False
            ServerSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            ServerSocket.Bind(New IPEndPoint(IPAddress.Any, ServerListPort))
            ServerSocket.Listen(5)
        Catch ex As Exception
            Filler = Translate("Network connect fail", LanguageCode)
            MsgBox(Filler, , MsgTitle)
            Exit Sub
        End Try
        ' ServerListen blocks in Accept, so it needs its own thread; as a background thread it
        ' does not keep the process alive after the form closes.
        m_clsBackgroundThread = New Thread(AddressOf ServerListen)
        m_clsBackgroundThread.IsBackground = True
        m_clsBackgroundThread.Start()
        ' Every settings control is hidden, then only the address label and a cleared log are
        ' shown.
        For Each Ctl As Control In Panel101.Controls
            Ctl.Visible = False
        Next
        Label101.Visible = True
        ListBox101.Items.Clear()
        ListBox101.Visible = True
    End Sub

    ''' <summary>
    ''' Stop Server: closes the sockets, lets the thread end and shows the settings again.
    ''' </summary>
    Private Sub MenuItem104_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem104.Click
        ' Closing the listening socket makes the blocked Accept in ServerListen throw, which ends
        ' its loop; closing the control and data sockets cuts off any client being served. The
        ' session's own FreeSession clears the ServerSocket1 field when it ends.
        m_boolCancelRequested = True
        For Each Sock As Socket In New Socket() {ServerSocket, ServerSocket1, ServerSocket2}
            If Not Sock Is Nothing Then
                Sock.Close()
            End If
        Next
        If Not m_clsBackgroundThread Is Nothing Then
            ' Only the listening thread is waited for, and for at most three seconds; session
            ' threads are not joined.
            m_clsBackgroundThread.Join(3000)
        End If
        For Each Ctl As Control In Panel101.Controls
            Ctl.Visible = True
        Next
        ListView101.Visible = False
        ListBox101.Visible = False
    End Sub

    Private Sub MenuItem101_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem101.Click
        ' Leaving the screen while the server runs goes through Stop Server first, so no listener
        ' outlives the panel.
        If Not m_clsBackgroundThread Is Nothing AndAlso m_clsBackgroundThread.IsAlive Then
            MenuItem104.PerformClick()
        End If
        Panel101.Visible = False
        Panel1.Visible = True
        Me.Menu = MainMenu1
    End Sub

    ''' <summary>
    ''' The background thread: accepts connections, serving one at a time; a second client gets
    ''' 421 while one is served.
    ''' </summary>
    Private Sub ServerListen()
        ' The flag is checked only between accepts; Stop ends a blocked Accept by closing
        ' ServerSocket, which the catch turns into Exit Do.
        Do While Not m_boolCancelRequested
            Dim Client As Socket
            Try
                Client = ServerSocket.Accept()
            Catch ex As Exception
                Exit Do
            End Try
            ' ComeIps keeps the endpoint of the latest client as "address:port", logged even when
            ' the client is refused.
            ComeIps = Client.RemoteEndPoint.ToString
            ServerLog(ComeIps)
            ' ServerSocket1 is the single session slot: it is filled here on the listening thread
            ' and emptied by FreeSession, and the new worker picks up its socket from this field.
            If ServerSocket1 Is Nothing Then
                ServerSocket1 = Client
                Dim Worker As New Thread(AddressOf ServerSession)
                Worker.IsBackground = True
                Worker.Start()
            Else
                ' While a session holds the slot, a new client gets 421 and is closed without
                ' disturbing the session.
                ServerSend(Client, "421 Allow one connection only")
                Client.Close()
            End If
        Loop
    End Sub

    Private Sub ServerSession()
        ' The socket is kept in a local so the session still holds it after the shared field is
        ' cleared.
        Dim Client As Socket = ServerSocket1
        Dim User As String = Nothing
        Dim LoggedIn As Boolean = False
        Dim Line, Cmd, Arg As String
        ' DirString is shared by the session methods, and each session starts at the virtual root.
        DirString = "/"
        Try
            ServerSend(Client, "220 DalderixFTP server ready")
            Do
                Line = ReadLine(Client)
                ' ReadLine returning Nothing ends the loop by the same route as QUIT.
                If Line Is Nothing Then Exit Do
                Cmd = Line
                Arg = ""
                ' Only the first space splits: "RETR my file.txt" gives Cmd "RETR" and Arg "my
                ' file.txt", so names keep their spaces. A line starting with a space is taken
                ' whole as the command. Only the command is uppercased; the argument keeps its
                ' case.
                If Line.IndexOf(" ") > 0 Then
                    Cmd = Line.Substring(0, Line.IndexOf(" "))
                    Arg = Line.Substring(Line.IndexOf(" ") + 1)
                End If
                Cmd = Cmd.ToUpper
                ' The password argument is never written to the log.
                If Cmd = "PASS" Then
                    ServerLog("PASS ****")
                Else
                    ServerLog(Line)
                End If
                ' Each USER cancels any earlier login. The name must equal ServerUser exactly, or
                ' be "anonymous" in any case when that is allowed; with ServerUser "bob" and
                ' anonymous on, "ANONYMOUS" gets 331 and "Bob" gets 530.
                If Cmd = "USER" Then
                    LoggedIn = False
                    User = Nothing
                    If Arg = ServerUser Or (ServerAnonymous And Arg.ToLower = "anonymous") Then
                        User = Arg
                        ServerSend(Client, "331 Password required")
                    Else
                        ServerSend(Client, "530 Not logged in")
                    End If
                ElseIf Cmd = "PASS" Then
                    ' PASS counts only after a USER name was accepted.
                    If User Is Nothing Then
                        ServerSend(Client, "530 Not logged in")
                    Else
                        LoggedIn = True
                        ServerSend(Client, "230 User logged in")
                    End If
                ElseIf Cmd = "QUIT" Then
                    Exit Do
                ElseIf Not LoggedIn Then
                    ServerSend(Client, "530 Not logged in")
                Else
                    ServerCommand(Client, Cmd, Arg)
                End If
            Loop
            ' The connection is free again before 221 goes out, so a client that quits can connect
            ' again at once.
            FreeSession(Client)
            ServerSend(Client, "221 Goodbye")
        Catch ex As Exception
        Finally
            ' The Finally block also runs after a dropped or failed connection, whose exception
            ' the catch swallows, so the slot is freed and the listener can take a new client.
            ' After a normal QUIT this second FreeSession does nothing, because the slot no longer
            ' holds this socket.
            FreeSession(Client)
            Client.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The slot is cleared only while it still holds this socket, so an ended session cannot free a
    ''' newer one; the session's unused passive listener is closed with it.
    ''' </summary>
    Private Sub FreeSession(ByVal Client As Socket)
        If ServerSocket1 Is Client Then
            If Not ServerSocket2 Is Nothing Then
                ServerSocket2.Close()
                ServerSocket2 = Nothing
            End If
            ServerSocket1 = Nothing
        End If
    End Sub

    Private Sub ServerCommand(ByVal Client As Socket, ByVal Cmd As String, ByVal Arg As String)
        ' Each command resolves its argument, even one it ignores. VirtualPath always starts with
        ' "/", which Substring(1) drops so Path.Combine places the rest under HostDir: with
        ' DirString "/pub" and Arg "docs/a.txt", VirtualPath is "/pub/docs/a.txt" and LocalPath is
        ' HostDir joined with "pub/docs/a.txt".
        Dim VirtualPath As String = ServerPath(Arg)
        Dim LocalPath As String = Path.Combine(HostDir, VirtualPath.Substring(1))
        Select Case Cmd
            Case "SYST"
                ServerSend(Client, "215 UNIX Type: L8")
            Case "PWD", "XPWD"
                ServerSend(Client, "257 """ & DirString & """ is the current directory")
            Case "CWD", "CDUP"
                ' CDUP takes no argument, so ".." is resolved from the current folder; at "/" it
                ' stays "/".
                If Cmd = "CDUP" Then
                    VirtualPath = ServerPath("..")
                    LocalPath = Path.Combine(HostDir, VirtualPath.Substring(1))
                End If
                ' The current folder changes only when the target exists as a folder; a file or
                ' missing name gets 550.
                If Directory.Exists(LocalPath) Then
                    DirString = VirtualPath
                    ServerSend(Client, "250 Directory changed to " & DirString)
                Else
                    ServerSend(Client, "550 No such directory")
                End If
            Case "TYPE"
                ' TYPE is only acknowledged; transfers always copy raw bytes.
                ServerSend(Client, "200 Type set to " & Arg)
            Case "NOOP"
                ServerSend(Client, "200 OK")
            Case "PASV"
                ' A new PASV replaces any passive listener not yet used by a transfer.
                If Not ServerSocket2 Is Nothing Then
                    ServerSocket2.Close()
                End If
                ' The data listener is bound to the address the client reached, so the 227 reply
                ' names an address that client can use.
                Dim Local As IPAddress = CType(Client.LocalEndPoint, IPEndPoint).Address
                ServerSocket2 = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                ServerSocket2.Bind(New IPEndPoint(Local, ServerPortUse))
                ServerSocket2.Listen(1)
                PortIP = Local.ToString.Replace(".", ",") & "," & (ServerPortUse \ 256) & "," & (ServerPortUse Mod 256)
                ' Each PASV takes the next port, wrapping from ServerPortEnd back to
                ' ServerPortstart, so the range is used in turn.
                ServerPortUse += 1
                If ServerPortUse > ServerPortEnd Then
                    ServerPortUse = ServerPortstart
                End If
                ServerSend(Client, "227 Entering Passive Mode (" & PortIP & ")")
            Case "LIST", "NLST"
                ' Option arguments such as "-l", or no argument, list the current folder. Folders
                ' come first, then files; a path that is neither gives an empty listing that still
                ' ends with 226.
                If Arg.StartsWith("-") Or Arg = "" Then
                    LocalPath = Path.Combine(HostDir, DirString.Substring(1))
                End If
                Dim Listing As New StringBuilder
                If Directory.Exists(LocalPath) Then
                    For Each Dir1 As DirectoryInfo In New DirectoryInfo(LocalPath).GetDirectories()
                        Listing.Append(ServerListLine("drwxr-xr-x", 0, Dir1.LastWriteTime, Dir1.Name))
                    Next
                    For Each File1 As FileInfo In New DirectoryInfo(LocalPath).GetFiles()
                        Listing.Append(ServerListLine("-rw-r--r--", File1.Length, File1.LastWriteTime, File1.Name))
                    Next
                ElseIf File.Exists(LocalPath) Then
                    Dim File1 As New FileInfo(LocalPath)
                    Listing.Append(ServerListLine("-rw-r--r--", File1.Length, File1.LastWriteTime, File1.Name))
                End If
                ' NLST sends the same long-format lines as LIST.
                ServerData(Client, New MemoryStream(Encoding.UTF8.GetBytes(Listing.ToString)), True)
            Case "RETR"
                If File.Exists(LocalPath) Then
                    ' A missing file is refused with 550 before any data connection is opened.
                    ServerData(Client, New FileStream(LocalPath, FileMode.Open, FileAccess.Read), True)
                Else
                    ServerSend(Client, "550 File not found")
                End If
            Case "STOR"
                ' STOR creates or truncates the target before the data connection opens, and
                ' ServerData closes the stream in every path.
                ServerData(Client, New FileStream(LocalPath, FileMode.Create), False)
            Case Else
                ServerSend(Client, "502 Command not implemented")
        End Select
    End Sub

    ''' <summary>
    ''' Sends (or, for STOR, receives) one transfer on the passive data connection.
    ''' </summary>
    Private Sub ServerData(ByVal Client As Socket, ByVal Data As Stream, ByVal Sending As Boolean)
        Dim Buffer(8191) As Byte
        Dim Count As Integer
        ' Without a PASV there is no data listener, so the stream is closed and 425 is sent.
        If ServerSocket2 Is Nothing Then
            Data.Close()
            ServerSend(Client, "425 Use PASV first")
            Exit Sub
        End If
        ServerSend(Client, "150 Opening data connection")
        ' Accept waits for the client to connect to the passive port; the listener is closed at
        ' once, so each PASV serves one transfer.
        Dim DataSocket As Socket = ServerSocket2.Accept()
        ServerSocket2.Close()
        ServerSocket2 = Nothing
        Try
            If Sending Then
                ' The last Read returns 0, a zero-byte Send follows and the loop ends; on upload,
                ' Receive returns 0 when the client closes its side, which marks the end of the
                ' file.
                Do
                    Count = Data.Read(Buffer, 0, Buffer.Length)
                    DataSocket.Send(Buffer, Count, SocketFlags.None)
                Loop While Count > 0
            Else
                Do
                    Count = DataSocket.Receive(Buffer)
                    Data.Write(Buffer, 0, Count)
                Loop While Count > 0
            End If
        Finally
            ' The file and the data socket are closed even when the transfer throws; the exception
            ' then reaches ServerSession, which ends the session, and 226 is not sent.
            Data.Close()
            DataSocket.Shutdown(SocketShutdown.Both)
            DataSocket.Close()
        End Try
        ServerSend(Client, "226 Transfer complete")
    End Sub

    ''' <summary>
    ''' A file of 1024 bytes gives "-rw-r--r-- 1 owner group 1024 " followed by the month
    ''' abbreviation, two-digit day, 24-hour time, the name and CRLF; the invariant culture keeps
    ''' English month names whatever the system language.
    ''' </summary>
    Private Shared Function ServerListLine(ByVal Mode As String, ByVal Size As Long, ByVal Stamp As Date, ByVal Name As String) As String
        Return Mode & " 1 owner group " & Size & " " & _
            Stamp.ToString("MMM dd HH:mm", Globalization.CultureInfo.InvariantCulture) & " " & Name & vbCrLf
    End Function

    ''' <summary>
    ''' Resolves a "/" or "\" path against the current folder; ".." never climbs above the home
    ''' directory.
    ''' </summary>
    Private Function ServerPath(ByVal Arg As String) As String
        ' A relative argument starts from the parts of DirString, an absolute one from nothing.
        ' Empty parts from leading, doubled or trailing slashes, and ".", are dropped; ".."
        ' removes one part and is ignored at the root. With DirString "/pub/docs" and Arg
        ' "../../../etc" the result is "/etc"; an empty Arg gives the current folder.
        Dim Parts As New ArrayList
        Arg = Arg.Replace("\", "/")
        If Not Arg.StartsWith("/") Then
            Parts.AddRange(DirString.Split("/"c))
        End If
        Parts.AddRange(Arg.Split("/"c))
        Dim Result As New ArrayList
        For Each Part As String In Parts
            If Part = ".." Then
                If Result.Count > 0 Then
                    Result.RemoveAt(Result.Count - 1)
                End If
            ElseIf Part <> "" And Part <> "." Then
                Result.Add(Part)
            End If
        Next
        Return "/" & String.Join("/", CType(Result.ToArray(GetType(String)), String()))
    End Function

    Private Shared Sub ServerSend(ByVal Client As Socket, ByVal Reply As String)
        ' Each reply is one UTF-8 line ending in CRLF.
        Dim Bytes() As Byte = Encoding.UTF8.GetBytes(Reply & vbCrLf)
        Client.Send(Bytes, Bytes.Length, SocketFlags.None)
    End Sub

    ''' <summary>
    ''' Adds a line to the log through the form's thread.
    ''' </summary>
    Private Sub ServerLog(ByVal Text As String)
        Try
            ' BeginInvoke queues the Add on the form's thread, so worker threads never touch the
            ' list box directly; any exception, such as when the form has no window handle, is
            ' swallowed so logging cannot stop the server threads.
            Me.BeginInvoke(New Action(Of String)(AddressOf ListBox101.Items.Add), Text)
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
