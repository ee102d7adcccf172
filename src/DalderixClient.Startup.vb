' Runs the form's startup work and the language menu. On load it takes a short device ID into
' TextBox5, creates Temp, Tracking, Server and Data folders beside the program, then reads or
' creates two settings files in Temp: a language code and the default connection fields. It then
' reads a registration key and a first-run date from the registry. From these it sets NoReg to
' registered (0), trial (1) or expired (2) and writes a matching window title. The order matters:
' LanguageCode must be loaded before SetLanguage and Translate run, and TextBox5 must be filled
' before the key is checked against it. Each language menu item sets LanguageCode and reapplies it
' through SetLanguage.
Imports OpenNETCF.IO
Imports OpenNETCF.IO.Serial
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsCE.Forms
Imports System.IO
Imports System.Text

Partial Public Class DalderixClient

    Inherits System.Windows.Forms.Form

#Region "Initial"

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths


    ''' <summary>
    ''' Builds the whole start state in order: device ID, folders, language file, connection file,
    ''' registry date and key, registration or trial status, then the login panel layout.
    ''' </summary>
    Private Sub DalderixClient_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ShowWaitCursor()
        ' Dim keeplip(20) gives 21 slots, which covers the ten digits the key check writes into
        ' it.
        LineNOB1 = 0
        Dim keeplip(20) As Integer
        Dim abc As String

        Try
            Dim Hd As String = GetDeviceID()
            Dim Hdl As Integer = Hd.Length
            ' IDs shorter than 8 characters are padded on the left with "X", so the 8-character
            ' Substring below cannot fail on a short ID.
            If Hdl < 8 Then
                For aa2 As Integer = Hdl To 7
                    Hd = "X" & Hd
                Next
            End If
            Hdl = Hd.Length
            ' An ID shorter than 21 characters makes this Substring throw. The Catch then leaves
            ' TextBox5 unchanged and abc unset, and abc is passed later to LoginPicture.
            abc = Hd.Substring(20, 1)
            ' A 33-character ID with "-" at index 20 keeps the 8 characters starting at index 10;
            ' any other ID keeps its last 8 characters.
            If Hdl = 33 And abc = "-" Then
                Hd = Hd.Substring(10, 8)
            Else
                Hd = Hd.Substring(Hd.Length - 8)
            End If
            TextBox5.Text = Hd
        Catch ex As Exception
        End Try

        ' CodeBase holds the assembly's path, and everything up to and including the last
        ' backslash is the program's folder, the base for all data folders.
        Dim URL As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase
        OpenDataDir = URL.Substring(0, URL.LastIndexOf("\") + 1)
        OpenDataDirTemp = OpenDataDir & "Temp"
        If System.IO.Directory.Exists(OpenDataDirTemp) = False Then
            System.IO.Directory.CreateDirectory(OpenDataDirTemp)
        End If
        OpenDataDirTracking = OpenDataDir & "Tracking"
        If System.IO.Directory.Exists(OpenDataDirTracking) = False Then
            System.IO.Directory.CreateDirectory(OpenDataDirTracking)
        End If
        OpenDataDirServer = OpenDataDir & "Server"
        If System.IO.Directory.Exists(OpenDataDirServer) = False Then
            System.IO.Directory.CreateDirectory(OpenDataDirServer)
        End If
        OpenDataDirData = OpenDataDir & "Data"
        If System.IO.Directory.Exists(OpenDataDirData) = False Then
            System.IO.Directory.CreateDirectory(OpenDataDirData)
        End If

        LocalDir = OpenDataDirTemp
        Dim file As System.IO.StreamWriter
        Dim filedir As StreamReader
        Dim tmptext As String


        Try
            '-----------Lang file config----------------
            If System.IO.File.Exists((OpenDataDirTemp & "\" & "DalderixFTPClentSetLang.txt").Replace("\", "/")) = False Then
                ' Runs only when the language file is missing, so the registry is read once and
                ' the saved code wins on later starts.
                file = New System.IO.StreamWriter(OpenDataDirTemp & "\" & "DalderixFTPClentSetLang.txt", False, System.Text.Encoding.UTF8)
                Dim regKey As OpenNETCF.Win32.RegistryKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey("MUI", False)
                If regKey Is Nothing Then
                    file.WriteLine("(E)")
                Else
                    Try
                        ' If SysLang is missing, GetValue returns Nothing and ToString throws, so
                        ' the Catch below writes "(E)"; the Nothing test after this line does not
                        ' see that case.
                        Dim regVal As String = regKey.GetValue("SysLang").ToString
                        If regVal Is Nothing Then
                            file.WriteLine("(E)")
                        Else
                            ' Each listed SysLang value maps to one parenthesised letter code, the
                            ' same codes the language menu items use; any other value falls back
                            ' to "(E)".
                            Select Case regVal
                                Case "1028"
                                    file.WriteLine("(T)")
                                Case "3076"
                                    file.WriteLine("(T)")
                                Case "2052"
                                    file.WriteLine("(C)")
                                Case "1041"
                                    file.WriteLine("(J)")
                                Case "1031"
                                    file.WriteLine("(G)")
                                Case "1034"
                                    file.WriteLine("(S)")
                                Case "1036"
                                    file.WriteLine("(F)")
                                Case "2070"
                                    file.WriteLine("(P)")
                                Case "1046"
                                    file.WriteLine("(P)")
                                Case "1040"
                                    file.WriteLine("(I)")
                                Case Else
                                    file.WriteLine("(E)")
                            End Select
                        End If
                    Catch ex As Exception
                        file.WriteLine("(E)")
                    End Try
                    regKey.Close()
                End If

                file.Close()
            End If
            filedir = New StreamReader(OpenDataDirTemp & "\" & "DalderixFTPClentSetLang.txt", System.Text.Encoding.UTF8)
            ' Only the first line is used. If reading fails, LanguageCode keeps its earlier value.
            LanguageCode = filedir.ReadLine.ToString
            filedir.Close()
        Catch ex As Exception
        End Try


        '-----------Screenset file config----------------
        If System.IO.File.Exists((OpenDataDirTemp & "\" & "DalderixFTPClentScreenset.txt").Replace("\", "/")) = False Then
            ' A missing connection file is created with a default line of four caret-terminated
            ' fields. This block is outside any Try, so an I/O error here ends the Load handler
            ' early.
            file = New System.IO.StreamWriter(OpenDataDirTemp & "\" & "DalderixFTPClentScreenset.txt", False, System.Text.Encoding.UTF8)
            file.WriteLine("192.168.1.2^21^anonymous^12345^")
            file.Close()
        End If
        filedir = New StreamReader(OpenDataDirTemp & "\" & "DalderixFTPClentScreenset.txt", System.Text.Encoding.UTF8)
        tmptext = filedir.ReadLine.ToString
        filedir.Close()
        Dim thisRecord As New ArrayList
        ' The array built from this length is replaced by GetBytes on the next line, so only the
        ' byte array GetBytes returns reaches SplitFields.
        Dim thisRecordlng As Int16 = System.Text.Encoding.UTF8.GetBytes(tmptext).Length
        Dim tmprecord(thisRecordlng) As Byte
        tmprecord = System.Text.Encoding.UTF8.GetBytes(tmptext)
        thisRecord = SplitFields(tmprecord, 2)
        ' Fields 0 to 3 fill TextBox1 to TextBox4 in order; extra fields are ignored, and missing
        ' fields leave their boxes as they were.
        For aa As Int16 = 0 To thisRecord.Count - 1
            Select Case aa
                Case 0
                    TextBox1.Text = thisRecord.Item(aa)
                Case 1
                    TextBox2.Text = thisRecord.Item(aa)
                Case 2
                    TextBox3.Text = thisRecord.Item(aa)
                Case 3
                    TextBox4.Text = thisRecord.Item(aa)
            End Select
        Next
        thisRecord.Clear()

        Dim tmpseqno As String
        Dim seqnoins As String
        SetLanguage(LanguageCode)

        Try
            ' A missing subkey, or a subkey with no "date" value, counts as a first run. The key
            ' is then reset to empty and today's date is stored as the trial start.
            Dim oRegKey As OpenNETCF.Win32.RegistryKey = OpenNETCF.Win32.Registry.CurrentUser.OpenSubKey("Software\DalderixFTP\subkey", False)
            If oRegKey Is Nothing Then
                ' Builds the date as yyyyMMdd with zero-padded month and day, for example month 3
                ' and day 5 give "03" and "05" after the four-digit year. The date parse below
                ' relies on this fixed width.
                If Now.Month > 9 Then
                    seqnoins = Now.Year & Now.Month
                Else
                    seqnoins = Now.Year & "0" & Now.Month
                End If
                If Now.Day > 9 Then
                    seqnoins = seqnoins & Now.Day
                Else
                    seqnoins = seqnoins & "0" & Now.Day
                End If
                Dim MyRegKey As OpenNETCF.Win32.RegistryKey = OpenNETCF.Win32.Registry.CurrentUser.CreateSubKey("Software\DalderixFTP\subkey")
                MyRegKey.SetValue("key", "")
                MyRegKey.SetValue("date", seqnoins)
                MyRegKey.Close()
                TextBox15.Text = ""
            Else
                Dim seqnokey As String = oRegKey.GetValue("key")
                Dim seqnodate As String = oRegKey.GetValue("date")

                If seqnodate Is Nothing Then
                    If Now.Month > 9 Then
                        seqnoins = Now.Year & Now.Month
                    Else
                        seqnoins = Now.Year & "0" & Now.Month
                    End If
                    If Now.Day > 9 Then
                        seqnoins = seqnoins & Now.Day
                    Else
                        seqnoins = seqnoins & "0" & Now.Day
                    End If
                    Dim MyRegKey As OpenNETCF.Win32.RegistryKey = OpenNETCF.Win32.Registry.CurrentUser.CreateSubKey("Software\DalderixFTP\subkey")
                    MyRegKey.SetValue("key", "")
                    MyRegKey.SetValue("date", seqnoins)
                    MyRegKey.Close()
                    TextBox15.Text = ""
                Else
                    TextBox15.Text = seqnokey
                    seqnoins = seqnodate
                    oRegKey.Close()
                End If
            End If
            ' NoReg starts at 0 (registered). An empty key, a key not 10 characters long, or any
            ' digit that differs from the expected one sets it to 1.
            NoReg = 0

            If TextBox15.Text = "" Then
                NoReg = 1
            Else
                Dim allone As Object
                allone = 0

                ' The expected key is worked out from the 8 characters of TextBox5. Repeated
                ' rounds turn character codes into digit strings, and their sum is cut to 8
                ' digits. A two-digit check value built from the digit sum is put in front, then
                ' the ten digits are reordered. If TextBox5 does not hold 8 characters, Substring
                ' throws and the outer Catch treats the device as a trial.
                If TextBox15.Text.Length = 10 Then

                    Dim intA As Integer
                    Dim intB As Integer = 0
                    Dim intc As Integer
                    Dim tmpc As String = ""
                    Dim tmpd As String = ""
                    For intA = 0 To 7
                        intc = Asc(TextBox5.Text.Substring(intA, 1)) + 12
                        tmpc = tmpc & intc.ToString.Substring(0, 1)
                        tmpd = tmpd & intc.ToString.Substring(1, 1)
                        intB = intB + intc
                    Next
                    Dim tmpe As String = ""
                    Dim tmpf As String = ""
                    For intA = 0 To tmpd.Length - 1
                        intc = Asc(tmpd.Substring(intA, 1)) + 9
                        tmpe = tmpe & intc.ToString.Substring(0, 1)
                        tmpf = tmpf & intc.ToString.Substring(1, 1)
                    Next
                    Dim tmpg As String = ""
                    Dim tmph As String = ""
                    For intA = 0 To tmpe.Length - 1
                        intc = Asc(tmpe.Substring(intA, 1))
                        tmpg = tmpg & intc.ToString.Substring(0, 1)
                        tmph = tmph & intc.ToString.Substring(1, 1)
                    Next
                    Dim tmpi As String = ""
                    Dim tmpj As String = ""
                    For intA = 0 To tmph.Length - 1
                        intc = Asc(tmph.Substring(intA, 1))
                        tmpi = tmpi & intc.ToString.Substring(0, 1)
                        tmpj = tmpj & intc.ToString.Substring(1, 1)
                    Next
                    intB = intB + Long.Parse(tmpc) + Long.Parse(tmpd) + Long.Parse(tmpe) + Long.Parse(tmpf) _
                    + Long.Parse(tmpg) + Long.Parse(tmph) + Long.Parse(tmpi) + Long.Parse(tmpj)
                    tmpseqno = intB.ToString
                    ' Keeps only the last 8 digits, so the loop below always reads exactly 8
                    ' positions.
                    If tmpseqno.Length > 8 Then
                        tmpseqno = tmpseqno.Substring(tmpseqno.Length - 8)
                    End If
                    intc = 0
                    For intA = 0 To 7
                        intc = intc + Integer.Parse(tmpseqno.Substring(intA, 1))
                    Next
                    If intc > 99 Then
                        tmpd = intc.ToString.Substring(intc.ToString.Length - 2)
                    Else
                        ' A one-digit sum is prefixed with "5", so the check part is always two
                        ' digits and the final string is ten digits long, matching the required
                        ' key length.
                        If intc < 10 Then
                            tmpd = "5" & intc.ToString
                        Else
                            tmpd = intc.ToString
                        End If
                    End If
                    tmpd = tmpd & tmpseqno
                    For intA = 0 To tmpd.Length - 1
                        keeplip(intA) = Integer.Parse(tmpd.Substring(intA, 1))
                    Next
                    ' Fixed reordering of the ten digits; the key typed in must follow this same
                    ' order.
                    Dim tmpsa(9) As String
                    tmpsa(0) = keeplip(1).ToString
                    tmpsa(1) = keeplip(6).ToString
                    tmpsa(2) = keeplip(8).ToString
                    tmpsa(3) = keeplip(4).ToString
                    tmpsa(4) = keeplip(0).ToString
                    tmpsa(5) = keeplip(2).ToString
                    tmpsa(6) = keeplip(5).ToString
                    tmpsa(7) = keeplip(7).ToString
                    tmpsa(8) = keeplip(3).ToString
                    tmpsa(9) = keeplip(9).ToString

                    tmpseqno = tmpsa(0) & tmpsa(1) & tmpsa(2) & tmpsa(3) & tmpsa(4) & tmpsa(5) & tmpsa(6) & tmpsa(7) & tmpsa(8) & tmpsa(9)

                    allone = 0

                    ' Counts differing positions one by one; a single mismatch is enough to mark
                    ' the key invalid.
                    For intA = 0 To tmpseqno.Length - 1
                        If tmpseqno.Substring(intA, 1) <> TextBox15.Text.Substring(intA, 1) Then
                            allone = allone + 1
                        End If
                    Next

                    If allone > 0 Then
                        NoReg = 1
                    End If

                Else
                    NoReg = 1
                End If
            End If
            ' Keeps the entered key, valid or not, in OverSeqno.
            OverSeqno = TextBox15.Text

            If NoReg = 1 Then
                Dim thistime3 As Date
                Try
                    ' The trial ends 15 days after the stored start date; a stored date that
                    ' cannot be parsed is treated as expired by the Catch.
                    thistime3 = CDate(seqnoins.Substring(0, 4) & "/" & seqnoins.Substring(4, 2) & "/" & seqnoins.Substring(6, 2))
                    thistime3 = DateAdd(DateInterval.Day, 15, thistime3)  '15 days
                    Dim thistime4 As Short
                    If Now.Date > thistime3 Then
                        NoReg = 2
                    End If
                    If NoReg = 2 Then
                        tmptext = Translate("expired", LanguageCode)
                        Me.Text = tmptext
                    Else
                        ' Days left until the trial ends. For example, 10 days after the start
                        ' this gives 5 and the title shows "(5 Day)". If the clock is set 10 days
                        ' before the start, it gives 25, which is above 20, so the trial is
                        ' treated as expired.
                        thistime4 = DateDiff(DateInterval.Day, Now.Date, thistime3)
                        If thistime4 > 20 Or thistime4 < -1 Then
                            NoReg = 2
                            tmptext = Translate("expired", LanguageCode)
                            Me.Text = tmptext
                        Else
                            tmptext = Translate("trial", LanguageCode) & "(" & thistime4 & " Day)"
                            Me.Text = tmptext
                        End If
                    End If
                Catch ex3 As Exception
                    NoReg = 2
                    tmptext = Translate("expired", LanguageCode)
                    Me.Text = tmptext
                End Try
            Else
                tmptext = Translate("DalderixFTP", LanguageCode)
                Me.Text = tmptext
            End If
            ' abc is the character read from index 20 of the device ID, or unset if that read
            ' failed.
            PictureBox1.Image = LoginPicture(abc)

            Dim np As New System.Drawing.Point
            np.X = 0
            np.Y = 0
            Panel1.Location = np

            Panel1.Visible = True
            ListView1.Visible = False
            ' Buttons 1 to 3 keep their width but take TextBox1's height, so each button lines up
            ' with its text box on the login panel.
            Dim tmpseqD As Size = TextBox1.Size
            Dim tmpseqDe As Size = Button1.Size
            tmpseqDe.Height = tmpseqD.Height
            Button1.Size = tmpseqDe
            Button2.Size = tmpseqDe
            Button3.Size = tmpseqDe
            WritePickLists()

            ' ShowWaitCursor1 is paired with ShowWaitCursor from the top of the handler and runs
            ' on both the normal path and the Catch path.
            ShowWaitCursor1()
        Catch ex As Exception
            ' Any failure in the registry or key steps leaves the device as a trial (NoReg = 1)
            ' with the trial title.
            ShowWaitCursor1()
            tmptext = Translate("trial", LanguageCode)
            Me.Text = tmptext
            NoReg = 1
        End Try
    End Sub


    ''' <summary>
    ''' Each language menu handler sets one fixed code and reapplies it at once; the saved language
    ''' file is not changed here.
    ''' </summary>
    Private Sub MenuItem55_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem55.Click
        LanguageCode = "(E)"
        SetLanguage(LanguageCode)
    End Sub

    Private Sub MenuItem56_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem56.Click
        LanguageCode = "(F)"
        SetLanguage(LanguageCode)
    End Sub

    Private Sub MenuItem57_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem57.Click
        LanguageCode = "(G)"
        SetLanguage(LanguageCode)
    End Sub

    Private Sub MenuItem58_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem58.Click
        LanguageCode = "(I)"
        SetLanguage(LanguageCode)
    End Sub

    Private Sub MenuItem59_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem59.Click
        LanguageCode = "(S)"
        SetLanguage(LanguageCode)
    End Sub

    Private Sub MenuItem60_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem60.Click
        LanguageCode = "(P)"
        SetLanguage(LanguageCode)
    End Sub

    Private Sub MenuItem61_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem61.Click
        LanguageCode = "(J)"
        SetLanguage(LanguageCode)
    End Sub

    Private Sub MenuItem62_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem62.Click
        LanguageCode = "(T)"
        SetLanguage(LanguageCode)
    End Sub

    Private Sub MenuItem63_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem63.Click
        LanguageCode = "(C)"
        SetLanguage(LanguageCode)
    End Sub

    ''' <summary>
    ''' Clears the check mark on all nine language menu items, MenuItem55 to MenuItem63.
    ''' </summary>
    Public Function UncheckLanguages()

        MenuItem55.Checked = False
        MenuItem56.Checked = False
        MenuItem57.Checked = False
        MenuItem58.Checked = False
        MenuItem59.Checked = False
        MenuItem60.Checked = False
        MenuItem61.Checked = False
        MenuItem62.Checked = False
        MenuItem63.Checked = False

    End Function

#End Region

End Class
