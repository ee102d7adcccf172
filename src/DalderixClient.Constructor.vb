' Sets the form's fields to their starting values before the designer's controls are created, then
' builds the form.
Imports OpenNETCF.Net.Sockets
Imports System.Text
Imports System.Net.Sockets
Imports DalderixPhotoDll


Partial Public Class DalderixClient
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        ServerPortUse = ServerPortstart
        PortPasv = 0
        PortPasv1 = 0
        ' VB array bounds are inclusive upper indices, so the buffer holds BLOCK_SIZE + 1 bytes;
        ' for example, a BLOCK_SIZE of 4 gives 5 bytes.
        m_aBuffer = New Byte(BLOCK_SIZE) {}
        ASCII = Encoding.ASCII
        ComeIps = ""
        FillerPos = ""
        AButtomRecord = 0
        AButtomRecord6 = 0
        Count = 0
        Countd1 = 0
        ButtomRecord = 0
        ButtomRecord6 = 0
        UpButtom = 0
        UpButtom1 = 0
        CountdA1 = 0
        ButtomRecordA = 0
        UpButtomA = 0
        UpButtomA1 = 0
        Upbot = 0
        UpbotBoolen = 0
        WriteFileTextTrue = ""
        WriteFileText = ""
        WriteFileSeqno = 0
        WriteFileSize = 0
        WriteFileTotalSize = 0
        WriteFileTotalSize1 = 0
        ' Each array has 11 slots, indexed 0 to 10.
        DataDrawNo = New DataDraw1(10) {}
        DataDrawNo1 = New DataDraw2(10) {}
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only forwards to the base Form's disposal.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

End Class
