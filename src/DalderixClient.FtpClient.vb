Imports System.IO
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text

Partial Public Class DalderixClient
    Inherits System.Windows.Forms.Form

#Region "Device"

    ''' <summary>
    ''' Reads the DEVICE_ID from the HAL and returns it as hex text: preset ID, "-", platform ID.
    ''' The first call may report a bigger size in the structure's first field; the call is then
    ''' made again with that size.
    ''' </summary>
    Private Function GetDeviceID() As String
        Dim OutBuff(19) As Byte
        Dim BytesReturned As Integer = 0
        BitConverter.GetBytes(OutBuff.Length).CopyTo(OutBuff, 0)
        Do While Not KernelIoControl(IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, OutBuff, OutBuff.Length, BytesReturned)
            If Marshal.GetLastWin32Error() <> ERROR_INSUFFICIENT_BUFFER Then
                Throw New NotSupportedException("IOCTL_HAL_GET_DEVICEID")
            End If
            ReDim OutBuff(BitConverter.ToInt32(OutBuff, 0) - 1)
            BitConverter.GetBytes(OutBuff.Length).CopyTo(OutBuff, 0)
        Loop
        Dim PresetOffset As Integer = BitConverter.ToInt32(OutBuff, 4)
        Dim PresetBytes As Integer = BitConverter.ToInt32(OutBuff, 8)
        Dim PlatformOffset As Integer = BitConverter.ToInt32(OutBuff, 12)
        Dim PlatformBytes As Integer = BitConverter.ToInt32(OutBuff, 16)
        Return BitConverter.ToString(OutBuff, PresetOffset, PresetBytes).Replace("-", "") & "-" & _
            BitConverter.ToString(OutBuff, PlatformOffset, PlatformBytes).Replace("-", "")
    End Function

    ''' <summary>
    ''' The 240x68 picture of the login screen.
    ''' </summary>
    Public Function LoginPicture(ByVal abc As String) As Bitmap
        Dim Bmp As New Bitmap(240, 68)
        Dim G As Graphics = Graphics.FromImage(Bmp)
        G.Clear(Color.White)
        G.DrawString("DalderixFTP", New Font("Arial", 20, FontStyle.Bold), New SolidBrush(Color.DarkBlue), 8, 16)
        G.Dispose()
        Return Bmp
    End Function

#End Region

#Region "FTP client"

    ''' <summary>
    ''' Connects to m_sRemoteHost:m_iRemotePort and logs in. UnixServer becomes 1 when the server's
    ''' SYST reply names UNIX, so callers send "/" paths. On any failure it returns False with
    ''' the server's reply or the error in m_sMessageString.
    ''' </summary>
    Private Function Login() As Boolean
        m_bLoggedIn = False
        Try
            m_objClientSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            m_objClientSocket.Connect(m_sRemoteHost, m_iRemotePort)
            ReadReply()
            If m_iRetValue = 220 Then
                SendCommand("USER " & m_sRemoteUser)
            End If
            If m_iRetValue = 331 Then
                SendCommand("PASS " & m_sRemotePassword)
            End If
            If m_iRetValue <> 230 Then
                Throw New IOException(m_sReply)
            End If
            m_bLoggedIn = True
            SendCommand("SYST")
            UnixServer = 0
            If m_sReply.ToUpper.IndexOf("UNIX") >= 0 Then
                UnixServer = 1
            End If
            Return True
        Catch ex As Exception
            m_sMessageString = ex.Message
            If Not m_objClientSocket Is Nothing Then
                m_objClientSocket.Close()
                m_objClientSocket = Nothing
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists every entry of the current remote folder; one listing line an item.
    ''' </summary>
    Private Function GetDirFileList(ByVal sMask As String) As String()
        Dim DataSocket As Socket = CreateDataSocket()
        SendCommand("LIST")
        If m_iRetValue <> 125 And m_iRetValue <> 150 Then
            DataSocket.Close()
            Throw New IOException(m_sReply)
        End If
        Dim Ms As New MemoryStream
        Do
            m_iBytes = DataSocket.Receive(m_aBuffer, m_aBuffer.Length, SocketFlags.None)
            Ms.Write(m_aBuffer, 0, m_iBytes)
        Loop While m_iBytes > 0
        DataSocket.Close()
        ReadReply()
        If m_iRetValue <> 226 And m_iRetValue <> 250 Then
            Throw New IOException(m_sReply)
        End If
        Return Encoding.UTF8.GetString(Ms.ToArray).Split(Chr(10))
    End Function

    Private Sub ChangeDirectory(ByVal sDirName As String)
        SendCommand("CWD " & sDirName)
        If m_iRetValue <> 250 Then
            Throw New IOException(m_sReply)
        End If
    End Sub

    Private Sub RenameFile(ByVal sOldFileName As String, ByVal sNewFileName As String)
        SendCommand("RNFR " & sOldFileName)
        If m_iRetValue = 350 Then
            SendCommand("RNTO " & sNewFileName)
        End If
        If m_iRetValue <> 250 Then
            Refused = 1
        End If
    End Sub

    Private Sub CreateDirectory(ByVal sDirName As String)
        SendCommand("MKD " & sDirName)
        If m_iRetValue <> 257 Then
            Refused = 1
        End If
    End Sub

    Private Sub RemoveDirectory(ByVal sDirName As String)
        SendCommand("RMD " & sDirName)
        If m_iRetValue <> 250 Then
            Refused = 1
        End If
    End Sub

    ''' <summary>
    ''' Runs RETR (receiving into sLocalFile) or STOR (sending it) on a passive data connection.
    ''' </summary>
    Private Sub TransferFile(ByVal sCommand As String, ByVal sLocalFile As String, ByVal Sending As Boolean)
        Dim DataSocket As Socket = CreateDataSocket()
        SendCommand(sCommand)
        If m_iRetValue <> 125 And m_iRetValue <> 150 Then
            DataSocket.Close()
            Refused = 1
            Exit Sub
        End If
        If Sending Then
            Dim Input As New FileStream(sLocalFile, FileMode.Open, FileAccess.Read)
            Do
                m_iBytes = Input.Read(m_aBuffer, 0, m_aBuffer.Length)
                DataSocket.Send(m_aBuffer, m_iBytes, SocketFlags.None)
            Loop While m_iBytes > 0
            Input.Close()
            DataSocket.Shutdown(SocketShutdown.Both)
        Else
            Dim Output As New FileStream(sLocalFile, FileMode.Create)
            Do
                m_iBytes = DataSocket.Receive(m_aBuffer, m_aBuffer.Length, SocketFlags.None)
                Output.Write(m_aBuffer, 0, m_iBytes)
            Loop While m_iBytes > 0
            Output.Close()
        End If
        DataSocket.Close()
        ReadReply()
        If m_iRetValue <> 226 And m_iRetValue <> 250 Then
            Refused = 1
        End If
    End Sub

    Private Sub DeleteFile(ByVal sFileName As String)
        SendCommand("DELE " & sFileName)
        If m_iRetValue <> 250 Then
            Refused = 1
        End If
    End Sub

    Private Sub CloseConnection()
        If Not m_objClientSocket Is Nothing Then
            Try
                SendCommand("QUIT")
            Finally
                m_objClientSocket.Close()
                m_objClientSocket = Nothing
                m_bLoggedIn = False
            End Try
        End If
    End Sub

    Public ReadOnly Property MessageString() As String
        Get
            Return m_sMessageString
        End Get
    End Property

    Private Sub SendCommand(ByVal sCommand As String)
        Dim Cmd() As Byte = Encoding.UTF8.GetBytes(sCommand & vbCrLf)
        m_objClientSocket.Send(Cmd, Cmd.Length, SocketFlags.None)
        ReadReply()
    End Sub

    ''' <summary>
    ''' Reads one reply to its end: a reply of several lines starts with "nnn-" and ends with a
    ''' line starting "nnn ". The last line goes to m_sReply and m_sMessageString, its code to
    ''' m_iRetValue.
    ''' </summary>
    Private Sub ReadReply()
        m_sMes = ReadLine(m_objClientSocket) & ""
        If m_sMes.Length > 3 AndAlso m_sMes.Substring(3, 1) = "-" Then
            Dim Code As String = m_sMes.Substring(0, 3) & " "
            Do
                m_sMes = ReadLine(m_objClientSocket)
            Loop Until m_sMes Is Nothing OrElse m_sMes.StartsWith(Code)
            m_sMes &= ""
        End If
        m_sReply = m_sMes
        m_sMessageString = m_sReply
        m_iRetValue = CInt(Val(Strings.Left(m_sMes, 3)))
    End Sub

    ''' <summary>
    ''' Reads one line from a control connection, without its line end; Nothing once the other
    ''' side has closed. The client and the server both read with it.
    ''' </summary>
    Private Shared Function ReadLine(ByVal Sock As Socket) As String
        Dim Ms As New MemoryStream
        Dim One(0) As Byte
        Do
            If Sock.Receive(One, 1, SocketFlags.None) <= 0 Then
                Return Nothing
            End If
            If One(0) = 10 Then
                Exit Do
            End If
            Ms.WriteByte(One(0))
        Loop
        Return Encoding.UTF8.GetString(Ms.ToArray).TrimEnd(Chr(13))
    End Function

    ''' <summary>
    ''' Asks for passive mode and connects to the data port of the 227 reply; PortPasv and
    ''' PortPasv1 keep its two port bytes.
    ''' </summary>
    Private Function CreateDataSocket() As Socket
        SendCommand("TYPE I")
        SendCommand("PASV")
        If m_iRetValue <> 227 Then
            Throw New IOException(m_sReply)
        End If
        Dim Parts() As String = m_sReply.Substring(m_sReply.IndexOf("(") + 1).Split(","c, ")"c)
        PortPasv = CShort(Parts(4))
        PortPasv1 = CShort(Parts(5))
        Dim DataSocket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        DataSocket.Connect(Parts(0) & "." & Parts(1) & "." & Parts(2) & "." & Parts(3), PortPasv * 256 + PortPasv1)
        Return DataSocket
    End Function

#End Region

End Class
