' Declares the state, native entry points and on-screen controls of the main Windows CE form, and
' Main starts the application by running that form. The native declarations fall into groups: a
' millisecond timer, power, memory and device-ID queries from coredll, FTP session calls from
' wininet, and focus and window-message helpers. The wininet calls chain through handles:
' InternetOpen yields a session handle, InternetConnect turns it into a connection handle, and the
' Ftp functions act on that connection. Sockets, text buffers and counters live in instance fields
' shared by all methods of the form, and the control fields are WithEvents so handlers can bind to
' them through Handles clauses.
Imports System
Imports System.Threading
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsCE.Forms
Imports System.Drawing.Color
Imports DalderixPhotoDll
Imports OpenNETCF.IO

Partial Public Class DalderixClient
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns milliseconds since system start. The native value is unsigned, but it is declared as
    ''' Integer here, so after about 24.8 days of uptime it reads as negative.
    ''' </summary>
    <DllImport("winmm.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function timeGetTime() As Integer
        ' The function is carried out by DLL
    End Function


    Dim camera As HtcCamera

    ''' <summary>
    ''' At class level Dim means Private, so these fields have the same access as the Private
    ''' declarations below.
    ''' </summary>
    Dim m_sRemoteHost As String
    Dim m_sRemotePath As String
    Dim m_sRemoteUser As String
    Dim m_sRemotePassword As String
    Dim m_sMess As String
    Dim m_iRemotePort As Integer
    Dim m_iBytes As Integer

    Private m_objClientSocket As Socket
    Private m_objClientSocket1 As Socket
    Private m_objClientSocket2 As Socket
    Private m_objClientSocket3 As Socket
    Private m_objClientSocket4 As Socket
    Private m_objClientSocket5 As Socket

    Private ServerSocket As Socket
    Private ServerSocket1 As Socket
    Private ServerSocket2 As Socket

    Private ServerSocket1A As Socket
    Private ServerSocket2A As Socket
    Private ServerSocket3A As Socket
    Private ServerSocket4A As Socket
    Private ServerSocket5A As Socket

    Dim PortIP As String

    ''' <summary>
    ''' Public Const values are compiled into any code that references them. Used as inclusive
    ''' bounds, they span 50000 - 40500 + 1 = 9501 ports.
    ''' </summary>
    Public Const ServerPortstart As Integer = 40500
    Public Const ServerPortEnd As Integer = 50000

    Public ServerPortUse As Integer

    Private m_iRetValue As Integer
    Private m_bLoggedIn As Boolean
    Private m_sMes As String

    Private m_sReply As String
    Public ServerListPort As Integer
    Dim SST1 As String
    Dim DirString As String
    Private HostDir As String
    Private PortPasv As Int16
    Private PortPasv1 As Int16

    ''' <summary>
    ''' Because this is a Public Const, referencing code keeps the value 512 until it is recompiled.
    ''' </summary>
    Public Const BLOCK_SIZE As Integer = 512

    Private m_aBuffer() As Byte
    ''' <summary>
    ''' Stays Nothing until it is assigned, so any GetBytes or GetString call made before then
    ''' throws NullReferenceException.
    ''' </summary>
    Private ASCII As Encoding
    Dim ComeIps As String

    Private m_sMessageString As String

    Private StartTime As DateTime
    Private OverTime As DateTime

    Public Const INDEX_TAG_DIR As Integer = 0        ' Directory
    Public Const INDEX_TAG_FILE As Integer = 1       ' File
    Public Const INDEX_TAG_LINK As Integer = 2       ' Link
    Private m_boolCancelRequested As Boolean

    Public m_clsBackgroundThread As System.Threading.Thread         ' Background thread instance.
    Dim SendNameSt As String

    Dim Sr25 As System.IO.StreamReader
    Dim Eclo4 As Int16

    Dim FillerPos As String
    Dim OpenTextDir2, OpenTextDir2b As String
    Dim DataLongA As Int32
    Dim AButtomRecord As Integer
    Dim AButtomRecord6 As Integer
    ''' <summary>
    ''' In VB.NET a trailing As clause applies to every name in the list, so both names here are
    ''' Integer. The same holds for each multi-name Dim below.
    ''' </summary>
    Dim Count, Countd1 As Integer
    Dim ButtomRecord As Integer
    Dim ButtomRecord6 As Integer
    Dim UpButtom, UpButtom1 As Integer
    Dim CountdA1 As Integer
    Dim ButtomRecordA As Integer
    Dim UpButtomA, UpButtomA1 As Integer
    Dim Ndate1, Ndate2, Ndate3 As Date

    Dim A1 As Long
    Dim SMSDelay As Integer
    Dim FillerSeqNotext, FillerSeqNoJpg As String
    Dim Tdate, Tdate1 As Date
    Dim Filler As String
    Dim FillerNow As String
    Dim FillerMeText1, FillerNew As String
    Dim FillerMeText As String
    Dim TimeOutFile As String
    Dim FillerSeq As String
    Dim RemoteTitle As String
    Dim FillerSort, FillerSort1, FillerSort2 As String
    Dim FillerSeqSearch As String
    Dim Tab2, Tab21 As Integer
    ''' <summary>
    ''' Fields without an As clause are typed Object, so code that reads them is late-bound and gets
    ''' its runtime type from whatever value was last stored.
    ''' </summary>
    Dim Tab4
    Dim Tab5
    Dim PickListFor
    Dim Tab8
    Dim Tab9
    Dim Dc1 As Integer
    Dim PAllcount, Pcount
    Dim DgId1 As Integer
    Dim PickedRow As Integer
    Dim LView2 As Integer
    Dim LView3 As Integer
    Dim LView4 As Integer
    Dim LGrid1 As Integer
    Dim LPos1 As Integer
    Dim Sitem3 As Integer

    Dim Buttonpress As Boolean
    Dim FillerSt, FillerS33 As String

    Dim Upbot As Int16
    Dim UpbotBoolen As Int16

    Dim Loading As Boolean
    Dim XRate As Double
    Dim YRate

    Dim SettingScroll As Int16
    Dim SendNo As Int16

    Dim OpenTextDir1a, OpenTextDir1b As String
    Dim FillerWriteSeqNo As String
    Dim ErrorST As String
    Dim MessageBody As String
    Dim FillerDirName As String
    Dim LocalDir As String
    Dim FillerDir0 As String
    Dim FillerDir1, FillerDir1a, FillerDir1b As String
    Dim LocalTitle As String
    Dim DirS2 As String
    Dim DirS0 As String
    Dim EditFillerText As String
    Dim EditFillerText1 As String
    Dim FillerSt3 As String
    Dim FillerSt4 As String
    Dim OpenTextDir1 As String
    Dim WriteSendText As String
    Dim WriteFileTextTrue As String
    Dim WriteFileText As String
    Dim WriteFileSeqno As Integer
    Dim WriteFileSize As Integer
    Dim WriteFileTotalSize As Integer
    Dim WriteFileTotalSize1 As Integer
    Dim Str As String
    Dim Dot4 As Int16
    Dim DataSeqNo As Int32
    Dim DataLong As Int32
    Dim DataSeqNo4 As Int32
    Dim DataLong4 As Int32
    Dim TimeT3 As Integer
    ''' <summary>
    ''' Both names are Byte arrays that start as Nothing, so they must be sized with ReDim or
    ''' assigned before any element is accessed.
    ''' </summary>
    Dim LocalMarks(), RemoteMarks() As Byte

    Dim Eclo11 As Int16
    Dim Sr23 As System.IO.StreamReader

    ''' <summary>
    ''' Win32 error code 50. After a native call fails with "not supported",
    ''' Marshal.GetLastWin32Error can return this value.
    ''' </summary>
    Private Const ERROR_NOT_SUPPORTED As Integer = 50
    ''' <summary>
    ''' Win32 error code 122. It is reported when an output buffer is too small, for example by
    ''' KernelIoControl or InternetGetLastResponseInfo.
    ''' </summary>
    Private Const ERROR_INSUFFICIENT_BUFFER As Int32 = 122

    Public DataDrawNo() As DataDraw1
    Public DataDrawNo1() As DataDraw2

    ''' <summary>
    ''' Fills the supplied power-status structure. Passing fUpdate True makes it fetch fresh values
    ''' from the driver rather than cached ones. A return of zero means failure.
    ''' </summary>
    <DllImport("coredll")> _
    Public Shared Function GetSystemPowerStatusEx(ByVal _
      lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX, ByVal _
      fUpdate As Boolean) As Int32
    End Function

    ''' <summary>
    ''' dwLen must give the byte size of the structure passed in. The return value is the number of
    ''' bytes copied, and zero means failure.
    ''' </summary>
    <DllImport("coredll")> _
    Public Shared Function GetSystemPowerStatusEx2(ByVal _
      lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX2, ByVal _
      dwLen As Int32, ByVal _
      fUpdate As Boolean) As Int32
    End Function

    Private Shared FILE_DEVICE_HAL As Integer = &H101
    Private Shared FILE_ANY_ACCESS As Integer = 0
    Private Shared METHOD_BUFFERED As Integer = 0
    ''' <summary>
    ''' Packs the code as device type shifted left 16, access shifted left 14, function shifted left
    ''' 2, then the method. With these values: 257 * 65536 = 16842752, access adds 0, &amp;H15 * 4 =
    ''' 84, and the method adds 0, giving 16842836 (&amp;H1010054).
    ''' </summary>
    Private Shared IOCTL_HAL_GET_DEVICEID As Integer = _
      ((FILE_DEVICE_HAL * 65536) Or _
      (FILE_ANY_ACCESS * 16384) Or (&H15 * 4) Or METHOD_BUFFERED)

    ''' <summary>
    ''' For the device-ID request, callers pass IntPtr.Zero and size 0 as input, and the output byte
    ''' array receives the result. lpBytesReturned reports how many bytes were written. If the array
    ''' is too small, the call returns False and, because SetLastError is True,
    ''' Marshal.GetLastWin32Error returns 122.
    ''' </summary>
    <DllImport("CoreDll.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function KernelIoControl( _
       ByVal dwIoControlCode As Integer, _
       ByVal lpInBuf As IntPtr, _
       ByVal nInBufSize As Integer, _
       ByVal lpOutBuf() As Byte, _
       ByVal nOutBufSize As Integer, _
       ByRef lpBytesReturned As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Changes the server's working directory for this connection handle, so later relative names
    ''' in FtpPutFile and FtpGetFile resolve against it. A return of False means the change was
    ''' refused.
    ''' </summary>
    <DllImport("wininet.dll", SetLastError:=True)> _
    Private Shared Function FtpSetCurrentDirectory( _
        ByVal hConnect As Int32, _
        ByVal lpszDirectory As String) As Boolean
    End Function

    ''' <summary>
    ''' Handles are declared as Int32, which matches the 32-bit pointer size of this platform.
    ''' dwService selects the protocol, and 1 is FTP. A return of zero means the connection failed.
    ''' The handle it returns is the one every Ftp function below takes.
    ''' </summary>
    <DllImport("wininet.dll", SetLastError:=True)> _
    Private Shared Function InternetConnect( _
        ByVal hInternet As Int32, _
        ByVal lpszServerName As String, _
        ByVal nServerPort As Int32, _
        ByVal lpszUserName As String, _
        ByVal lpszPassword As String, _
        ByVal dwService As Int32, _
        ByVal dwFlags As Int32, _
        ByVal dwContext As Int32) As Int32
    End Function

    ''' <summary>
    ''' Uploads a whole local file in a single call. dwFlags picks ASCII or binary transfer. A
    ''' return of False leaves the reason in the last Win32 error and in the server reply read by
    ''' InternetGetLastResponseInfo.
    ''' </summary>
    <DllImport("wininet.dll", SetLastError:=True)> _
    Private Shared Function FtpPutFile( _
        ByVal hFtpSession As Int32, _
        ByVal lpszLocalFile As String, _
        ByVal lpszRemoteFile As String, _
        ByVal dwFlags As Int32, _
        ByVal dwContext As Int32) As Boolean
    End Function

    ''' <summary>
    ''' Downloads to lpszNewFile. With fFailIfExists set to True, the call fails instead of
    ''' overwriting an existing local file.
    ''' </summary>
    <DllImport("wininet.dll", SetLastError:=True)> _
    Private Shared Function FtpGetFile( _
        ByVal hFtpSession As Int32, _
        ByVal lpszRemoteFile As String, _
        ByVal lpszNewFile As String, _
        ByVal fFailIfExists As Boolean, _
        ByVal dwFlagsAndAttributes As Int32, _
        ByVal dwFlags As Int32, _
        ByVal dwContext As Int32) As Boolean
    End Function

    ''' <summary>
    ''' lpdwBufferLength is both input and output: the caller sets it to the StringBuilder capacity,
    ''' and the call sets it to the length of the reply text. If the capacity is too small, the call
    ''' fails with error 122 and the length reports the size needed, so a larger buffer can be
    ''' tried.
    ''' </summary>
    <DllImport("wininet.dll", SetLastError:=True)> _
    Private Shared Function InternetGetLastResponseInfo( _
        ByRef lpdwError As Int32, _
        ByVal lpszBuffer As StringBuilder, _
        ByRef lpdwBufferLength As Int32) As Boolean
    End Function

    ''' <summary>
    ''' Closes any handle from InternetOpen or InternetConnect. Closing the connection handle before
    ''' the session handle releases them in the reverse order of their creation.
    ''' </summary>
    <DllImport("wininet.dll", SetLastError:=True)> _
    Private Shared Function InternetCloseHandle( _
        ByVal hInternet As Int32) As Boolean
    End Function

    ''' <summary>
    ''' Opens the root wininet session. lAccessType chooses between a direct connection and a proxy.
    ''' A return of zero means failure, and InternetConnect must be given a nonzero handle from this
    ''' call.
    ''' </summary>
    <DllImport("wininet.dll", SetLastError:=True)> _
    Private Shared Function InternetOpen( _
        ByVal sAgent As String, _
        ByVal lAccessType As Int32, _
        ByVal sProxyName As String, _
        ByVal sProxyBypass As String, _
        ByVal lFlags As Int32) As Int32
    End Function

    ''' <summary>
    ''' Fills lpBuffer with the current physical and virtual memory figures. It returns nothing, so
    ''' there is no failure result to check.
    ''' </summary>
    <DllImport("CoreDll.dll")> _
    Public Shared Sub GlobalMemoryStatus(ByVal lpBuffer As MEMORYSTATUS)
    End Sub
    ''' <summary>
    ''' Reports memory as page counts. Bytes equal pages multiplied by lpdwPageSize, so 4096 RAM
    ''' pages at a page size of 4096 come to 16,777,216 bytes.
    ''' </summary>
    <DllImport("CoreDll.dll")> _
    Public Shared Function GetSystemMemoryDivision _
    (ByRef lpdwStorePages As Integer, _
    ByRef lpdwRamPages As Integer, _
    ByRef lpdwPageSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns the window handle of the control that has keyboard focus on this thread. That handle
    ''' is the natural target for SendMessage below.
    ''' </summary>
    <DllImport("coredll.dll")> _
    Public Shared Function GetFocus() As IntPtr
    End Function

    ''' <summary>
    ''' Sends a message synchronously and returns the target window's result. wParam and lParam are
    ''' declared as Int32, so pointer-sized arguments must fit in 32 bits.
    ''' </summary>
    <DllImport("coredll.dll")> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Message As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
    End Function

    ''' <summary>
    ''' Application.Run creates the form, shows it and runs its message loop. It returns only when
    ''' that form closes, which ends the process.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New DalderixClient())
    End Sub

    ''' <summary>
    ''' A WithEvents field rebinds every Handles-clause handler whenever it is assigned. Replacing
    ''' one of these controls with a new instance therefore moves the event wiring to the new
    ''' object.
    ''' </summary>
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents ListBox101 As System.Windows.Forms.ListBox
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents ListView101 As System.Windows.Forms.ListView
    Friend WithEvents Label106 As System.Windows.Forms.Label
    Friend WithEvents Label101 As System.Windows.Forms.Label
    Friend WithEvents Label102 As System.Windows.Forms.Label
    Friend WithEvents Label103 As System.Windows.Forms.Label
    Friend WithEvents Label104 As System.Windows.Forms.Label
    Friend WithEvents Label105 As System.Windows.Forms.Label
    Friend WithEvents TextBox102 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox101 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox103 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox101 As System.Windows.Forms.TextBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Panel101 As System.Windows.Forms.Panel
    Friend WithEvents MenuItem105 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem104 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem103 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem102 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem101 As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu101 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem107 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem106 As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu102 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem30 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents MenuItem20 As MenuItem
    Friend WithEvents MainMenu4 As MainMenu
    Friend WithEvents MenuItem16 As MenuItem
    Friend WithEvents MainMenu5 As MainMenu
    Friend WithEvents MainMenu2 As MainMenu
    Friend WithEvents MenuItem28 As MenuItem
    Friend WithEvents MenuItem10 As MenuItem
    Friend WithEvents ListView1 As ListView
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents TextBox4 As TextBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents MenuItem17 As MenuItem
    Friend WithEvents MenuItem63 As MenuItem
    Friend WithEvents MenuItem62 As MenuItem
    Friend WithEvents MenuItem61 As MenuItem
    Friend WithEvents MenuItem60 As MenuItem
    Friend WithEvents MenuItem59 As MenuItem
    Friend WithEvents MenuItem58 As MenuItem
    Friend WithEvents MenuItem57 As MenuItem
    Friend WithEvents MenuItem56 As MenuItem
    Friend WithEvents MenuItem55 As MenuItem
    Friend WithEvents MenuItem53 As MenuItem
    Friend WithEvents MenuItem15 As MenuItem
    Friend WithEvents MenuItem21 As MenuItem
    Friend WithEvents MenuItem19 As MenuItem
    Friend WithEvents MenuItem18 As MenuItem
    Friend WithEvents MenuItem2 As MenuItem
    Friend WithEvents MenuItem1 As MenuItem
    Friend WithEvents MenuItem5 As MenuItem
    Friend WithEvents MenuItem7 As MenuItem
    Friend WithEvents MainMenu3 As MainMenu
    Friend WithEvents MenuItem9 As MenuItem
    Friend WithEvents TextBox5 As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents PanelP1 As Panel
    Friend WithEvents Label6 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents PanelP2 As Panel
    Friend WithEvents Label15 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Label7 As Label
    Friend WithEvents TextBox15 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents VScrollBar2 As VScrollBar
    Friend WithEvents HScrollBar1 As HScrollBar
    Friend WithEvents VScrollBar1 As VScrollBar
    Friend WithEvents TextBox6 As TextBox
    Friend WithEvents MenuItem34 As MenuItem
    Friend WithEvents MenuItem33 As MenuItem
    Friend WithEvents MenuItem32 As MenuItem
    Friend WithEvents MenuItem23 As MenuItem
    Friend WithEvents MenuItem24 As MenuItem
    Friend WithEvents MenuItem29 As MenuItem
    Friend WithEvents MenuItem26 As MenuItem
    Friend WithEvents MenuItem35 As MenuItem
    Friend WithEvents MenuItem36 As MenuItem
    Friend WithEvents MenuItem27 As MenuItem
    Friend WithEvents MainMenu6 As MainMenu
    Friend WithEvents TextBox9 As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
End Class
