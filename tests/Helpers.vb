Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

' The form, Module1's globals, the registry and the Temp files are shared: one collection.
<CollectionDefinition("Program", DisableParallelization:=True)>
Public Class ProgramCollection
End Class

Public Module Helpers

    ''' <summary>
    ''' Starts the form as Sub Main does; Show runs Load. trialStart is the stored trial start
    ''' (yyyyMMdd), or Nothing for a first run.
    ''' </summary>
    Public Function StartForm(Optional ByVal trialStart As String = Nothing) As DalderixClient
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\DalderixFTP", False)
        If trialStart IsNot Nothing Then
            Dim Key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\DalderixFTP\subkey")
            Key.SetValue("key", "")
            Key.SetValue("date", trialStart)
            Key.Close()
        End If
        Dim Form As New DalderixClient()
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    ''' <summary>
    ''' Clicks a menu item and returns the texts of the message boxes it shows, each closed as it
    ''' appears.
    ''' </summary>
    Public Function Click(ByVal item As MenuItem) As String
        Return Showing(AddressOf item.PerformClick)
    End Function

    ''' <summary>
    ''' Runs an action and returns the texts of the message boxes it shows, each closed as it
    ''' appears.
    ''' </summary>
    Public Function Showing(ByVal action As Action) As String
        Dim Shown As String = ""
        Dim Watch As New Timer With {.Interval = 100}
        AddHandler Watch.Tick, Sub()
                                   For Each Box As Form In Application.OpenForms
                                       If Box.GetType.Name.Contains("MessageBox") Then
                                           Shown &= CStr(Box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box)) & "|"
                                           Box.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        Watch.Start()
        Try
            action()
        Finally
            Watch.Dispose()
        End Try
        Return Shown
    End Function

    ''' <summary>
    ''' A tap on a row (0 to 5) of a file list picture.
    ''' </summary>
    Public Sub Tap(ByVal box As PictureBox, ByVal row As Integer)
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(box, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 10, 25 + 19 * row, 0)})
    End Sub

    Public Function RowOf(ByVal list As ArrayList, ByVal record As String) As Integer
        For I As Integer = 0 To list.Count - 1
            If CStr(list(I)).StartsWith(record & "^") Then Return I
        Next
        Return -1
    End Function

    Public Function FreePort() As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
    End Function

    Public Function NewFolder(ParamArray files() As String) As String
        Dim Dir1 As String = Path.Combine(Path.GetTempPath(), "ftptest-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Dir1)
        For Each Name As String In files
            If Name.EndsWith("/") Then
                Directory.CreateDirectory(Path.Combine(Dir1, Name))
            Else
                File.WriteAllText(Path.Combine(Dir1, Name), "content of " & Name)
            End If
        Next
        Return Dir1
    End Function

    ''' <summary>
    ''' Points the login screen at a server on this machine.
    ''' </summary>
    Public Sub LoginBoxes(ByVal form As DalderixClient, ByVal port As Integer, ByVal user As String, ByVal password As String)
        form.TextBox1.Text = "127.0.0.1"
        form.TextBox2.Text = port.ToString
        form.TextBox3.Text = user
        form.TextBox4.Text = password
    End Sub

    ''' <summary>
    ''' A started form connected to the server through Menu > Connect.
    ''' </summary>
    Public Function Connected(ByVal server As FtpServer) As DalderixClient
        Connected = StartForm()
        LoginBoxes(Connected, server.Port, "user", "pass")
        Click(Connected.MenuItem18)
    End Function

End Module

''' <summary>
''' A real FTP server on loopback (Debian's pyftpdlib) over a folder, user "user", password "pass".
''' </summary>
Public Class FtpServer
    Implements IDisposable

    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly Root As String
    Private ReadOnly Server As Process

    Public Sub New(ByVal root As String, Optional ByVal writable As Boolean = True, Optional ByVal totalLine As Boolean = False)
        Me.Root = root
        Dim Args As String = "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -d " & root & " -u user -P pass"
        If writable Then Args &= " -w"
        If totalLine Then
            ' Every listing starts with a "total" line, as ls -l writes it.
            Args = Args.Replace("-m pyftpdlib", "-c ""import pyftpdlib.filesystems as f, pyftpdlib.__main__ as m; o = f.AbstractedFS.format_list; " &
                "f.AbstractedFS.format_list = lambda *a: iter([b'total 1\r\n', *o(*a)]); m.main()""")
        End If
        Server = Process.Start(New ProcessStartInfo("/usr/bin/python3", Args) With {.UseShellExecute = False, .RedirectStandardError = True})
        AddHandler Server.ErrorDataReceived, Sub(s, e)
                                             End Sub
        Server.BeginErrorReadLine()
        For Try1 As Integer = 1 To 100
            Try
                Using Client As New TcpClient("127.0.0.1", Port)
                End Using
                Exit Sub
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("pyftpdlib did not start")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Server.HasExited Then Server.Kill()
        Server.WaitForExit()
    End Sub
End Class
