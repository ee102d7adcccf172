Option Explicit On

Imports System.Text
Imports PPCDalderixFTPClient.Module1
Imports OpenNETCF.Win32
Partial Public Class DalderixClient
    Inherits System.Windows.Forms.Form

    Public Function SetLanguage(ByVal NewLanguage As String)
        UncheckLanguages()

        ' Ticks the menu entry for the chosen code. A code not listed here ticks nothing, and the
        ' second Select below then leaves the language names as they were.
        Select Case NewLanguage
            Case "(E)"
                MenuItem55.Checked = True
            Case "(F)"
                MenuItem56.Checked = True
            Case "(G)"
                MenuItem57.Checked = True
            Case "(I)"
                MenuItem58.Checked = True
            Case "(S)"
                MenuItem59.Checked = True
            Case "(P)"
                MenuItem60.Checked = True
            Case "(J)"
                MenuItem61.Checked = True
            Case "(T)"
                MenuItem62.Checked = True
            Case "(C)"
                MenuItem63.Checked = True
        End Select

        ' The captions come from Translate with LanguageCode, not with NewLanguage, so
        ' LanguageCode must already hold the new code before this call or the captions will not
        ' match the ticked entry.
        MenuItem1.Text = Translate("Done", LanguageCode)
        MenuItem2.Text = Translate("Menu", LanguageCode)
        MenuItem18.Text = Translate("Connect", LanguageCode)
        MenuItem15.Text = Translate("About", LanguageCode)
        MenuItem53.Text = Translate("Language", LanguageCode)
        MenuItem21.Text = Translate("Register", LanguageCode)
        MenuItem4.Text = Translate("Run Server", LanguageCode)

        Label1.Text = Translate("Ip Address", LanguageCode)
        Label2.Text = Translate("Port", LanguageCode)
        Label3.Text = Translate("User ID", LanguageCode)
        Label4.Text = Translate("Pass Word", LanguageCode)

        ' MsgTitle is the caption used by every MsgBox on these screens, so it is translated here
        ' together with the menus.
        MsgTitle = Translate("Information", LanguageCode)

        ' The nine language names are written in the chosen language itself. For example, under
        ' "(G)" the Japanese entry reads "Japanisch".
        Select Case NewLanguage
            Case "(E)"
                MenuItem55.Text = "English"
                MenuItem56.Text = "French"
                MenuItem57.Text = "German"
                MenuItem58.Text = "Italian"
                MenuItem59.Text = "Spanish"
                MenuItem60.Text = "Portuguese"
                MenuItem61.Text = "Japanese"
                MenuItem62.Text = "Chinese(Traditional)"
                MenuItem63.Text = "Chinese(Simplified)"
            Case "(F)"
                MenuItem55.Text = "anglais"
                MenuItem56.Text = "français"
                MenuItem57.Text = "allemand"
                MenuItem58.Text = "italien"
                MenuItem59.Text = "espagnol"
                MenuItem60.Text = "portugais"
                MenuItem61.Text = "japonais"
                MenuItem62.Text = "chinois(traditionnel)"
                MenuItem63.Text = "chinois(simplifié)"
            Case "(G)"
                MenuItem55.Text = "Englisch"
                MenuItem56.Text = "Französisch"
                MenuItem57.Text = "Deutsch"
                MenuItem58.Text = "Italienisch"
                MenuItem59.Text = "Spanisch"
                MenuItem60.Text = "Portugiesisch"
                MenuItem61.Text = "Japanisch"
                MenuItem62.Text = "Chinesisch(traditionell)"
                MenuItem63.Text = "Chinesisch(vereinfacht)"
            Case "(I)"
                MenuItem55.Text = "Inglese"
                MenuItem56.Text = "Francese"
                MenuItem57.Text = "Tedesco"
                MenuItem58.Text = "Italiano"
                MenuItem59.Text = "Spagnolo"
                MenuItem60.Text = "Portoghese"
                MenuItem61.Text = "Giapponese"
                MenuItem62.Text = "Cinese(tradizionale)"
                MenuItem63.Text = "Cinese(semplificato)"
            Case "(S)"
                MenuItem55.Text = "inglés"
                MenuItem56.Text = "francés"
                MenuItem57.Text = "alemán"
                MenuItem58.Text = "italiano"
                MenuItem59.Text = "español"
                MenuItem60.Text = "portugués"
                MenuItem61.Text = "japonés"
                MenuItem62.Text = "chino(tradicional)"
                MenuItem63.Text = "chino(simplificado)"
            Case "(P)"
                MenuItem55.Text = "Inglês"
                MenuItem56.Text = "Francês"
                MenuItem57.Text = "Alemão"
                MenuItem58.Text = "Italiano"
                MenuItem59.Text = "Espanhol"
                MenuItem60.Text = "Português"
                MenuItem61.Text = "Japonês"
                MenuItem62.Text = "Chinês(Tradicional)"
                MenuItem63.Text = "Chinês (Simplificado)"
            Case "(J)"
                MenuItem55.Text = "英語(English)"
                MenuItem56.Text = "フランス語"
                MenuItem57.Text = "ドイツ語"
                MenuItem58.Text = "イタリア語"
                MenuItem59.Text = "スペイン語"
                MenuItem60.Text = "ポルトガル語"
                MenuItem61.Text = "日本語"
                MenuItem62.Text = "中国語（繁体）"
                MenuItem63.Text = "中国語（簡体）"
            Case "(T)"
                MenuItem55.Text = "英文(English)"
                MenuItem56.Text = "法文"
                MenuItem57.Text = "德文"
                MenuItem58.Text = "義大利文"
                MenuItem59.Text = "西班牙文"
                MenuItem60.Text = "葡萄牙文"
                MenuItem61.Text = "日文"
                MenuItem62.Text = "繁體中文"
                MenuItem63.Text = "簡體中文"
            Case "(C)"
                MenuItem55.Text = "英文(English)"
                MenuItem56.Text = "法文"
                MenuItem57.Text = "德文"
                MenuItem58.Text = "意大利语"
                MenuItem59.Text = "西班牙文"
                MenuItem60.Text = "葡萄牙语"
                MenuItem61.Text = "日文"
                MenuItem62.Text = "繁体中文"
                MenuItem63.Text = "简体中文"
        End Select

    End Function

    ''' <summary>
    ''' Opens the selected local file. The path is the directory field of the first AryFile record
    ''' plus the name from the selected record in EditFillerText. Images are scaled into
    ''' PictureBox4, listed text types go into TextBox6, and any other type is passed to OpenNETCF's
    ''' Process.Start.
    ''' </summary>
    Private Sub MenuItem8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        Call ShowWaitCursor()
        Dim List As ArrayList
        Dim Dot1 As Integer
        Dim Temp3, Temp4, Temp5, MFileName As String
        Dim ILen As Integer
        Dim wIB() As Byte
        Dim wostr As String
        Try
            ' Records begin with a type letter. An "a" record is the parent entry and carries the
            ' directory in field 3, so "a..^date^0^\My Documents^" gives "\My Documents".
            Temp4 = CStr(AryFile(0))
            Temp5 = Temp4.Substring(0, 1)
            List = New ArrayList
            ILen = Encoding.UTF8.GetBytes(Temp4).Length
            ReDim wIB(ILen)
            wIB = Encoding.UTF8.GetBytes(Temp4)
            List = SplitFields(wIB, 2)
            ' If the first record is not an "a" record, the directory is empty and the path
            ' becomes "\" plus the name, which is a root path.
            If Temp5 = "a" Then
                Temp4 = CStr(List(3))
            Else
                Temp4 = ""
            End If

            List.Clear()
            Call ShowWaitCursor()
            Dot1 = 0
            Temp3 = EditFillerText
            List = New ArrayList
            ILen = Encoding.UTF8.GetBytes(Temp3).Length
            ReDim wIB(ILen)
            wIB = Encoding.UTF8.GetBytes(Temp3)
            ' SplitFields only returns text that ends in "^", so field 0 is the type letter
            ' followed by the name.
            List = SplitFields(wIB, 2)
            Temp3 = CStr(List(0))
            Temp5 = Temp3.Substring(0, 1)
            ' Only "f" records give a file name. A folder or ".." record leaves Dot1 at 0 and ends
            ' in the "File not found" message.
            If Temp5 = "f" Then
                MFileName = Temp3.Substring(1)
                Temp4 = Temp4 & "\" & MFileName
                Dot1 = Dot1 + 1
            End If
            If Dot1 = 0 Then
                Call ShowWaitCursor1()
                Filler = Translate("File not found", LanguageCode) & "(" & Translate("Unseleted", LanguageCode) & ")"
                MsgBox(Filler, , MsgTitle)
                Exit Sub
            End If
            wostr = Temp4
            ' The checks look for the extension text anywhere after the first character, not only
            ' at the end, and image types are tested before text types.
            If wostr.ToLower.IndexOf(".jpg") > 0 Or wostr.ToLower.IndexOf(".bmp") > 0 Or wostr.ToLower.IndexOf(".png") > 0 Or wostr.ToLower.IndexOf(".2bp") > 0 Or wostr.ToLower.IndexOf(".gif") > 0 Then
                TextBox6.Visible = False
                PictureBox4.Visible = True
                PictureBox4.Image = ScaledPicture(PictureBox4.Width, PictureBox4.Height, Temp4)
            ElseIf wostr.ToLower.IndexOf(".ini") > 0 Or wostr.ToLower.IndexOf(".csv") > 0 Or wostr.ToLower.IndexOf(".cfg") > 0 Or wostr.ToLower.IndexOf(".log") > 0 Or wostr.ToLower.IndexOf(".txt") > 0 Then
                TextBox6.Visible = True
                PictureBox4.Visible = False
                ' Encoding.Default reads the file with the device's default code page, not UTF-8.
                Dim objIn As New System.IO.StreamReader(wostr, Encoding.Default) '讀取純文字檔，每行顯示檔案內容
                TextBox6.Text = objIn.ReadToEnd.ToString
                objIn.Close()
            Else
                OpenNETCF.Diagnostics.Process.Start(wostr)
            End If
            Call ShowWaitCursor1()
            Dim p As New Point
            p.X = 0
            p.Y = 0
            Panel5.Location = p
            Panel5.Visible = True
            MenuItem16.Text = Translate("Done", LanguageCode)
            Panel2.Visible = False
            ' OpenedBy = 8 makes MenuItem16_Click return to Panel2 and MainMenu4 instead of the
            ' login panel.
            OpenedBy = 8
            Menu = MainMenu5
        Catch ex As Exception
            Call ShowWaitCursor1()
            Filler = Translate("Cannot open file", LanguageCode)
            MsgBox(Filler, , MsgTitle)
        End Try
    End Sub
    ''' <summary>
    ''' Fits the image into a 240 by 264 area and keeps its aspect ratio. For 640x480, ScaleY is
    ''' 0.375 and the height becomes 180, which is not over 264, so the result is 240x180 placed at
    ''' y 42. For 300x600, the width scale gives a height of 480, so the height scale 0.44 is used
    ''' instead and the result is 132x264 at x 54. Small images are scaled up the same way. This
    ''' method also resizes and moves PictureBox4.
    ''' </summary>
    Public Function ScaledPicture(ByVal width As Integer, ByVal height As Integer, ByVal s1 As String) As Bitmap
        Dim ScaleY, ScaleH, ScaleRate As Single
        Dim DestRect, SourceRect As Rectangle
        Dim loadFile As New IO.FileStream(s1, IO.FileMode.Open, IO.FileAccess.Read)
        Dim ScaleImage As Graphics
        Dim orgWidth As Short
        Dim Scalebitmap As Bitmap
        Dim iBitmap As Bitmap = New Bitmap(CType(loadFile, IO.Stream))
        loadFile.Close()
        orgWidth = CShort(iBitmap.Width)
        ScaleY = CSng(240 / iBitmap.Width)
        ScaleH = CSng(264 / iBitmap.Height)
        Dim w1 As Single = CSng(iBitmap.Height * ScaleY)
        ' w1 is the height after scaling to the full width of 240. If that height overflows 264,
        ' the height scale is used instead.
        If w1 > 264 Then
            ScaleRate = ScaleH
        Else
            ScaleRate = ScaleY
        End If
        Scalebitmap = New System.Drawing.Bitmap(CInt(iBitmap.Width * ScaleRate), CInt(iBitmap.Height * ScaleRate))
        ScaleImage = Graphics.FromImage(Scalebitmap)
        DestRect = New System.Drawing.Rectangle(0, 0, CInt(iBitmap.Width * ScaleRate), CInt(iBitmap.Height * ScaleRate))
        SourceRect = New System.Drawing.Rectangle(0, 0, iBitmap.Width, iBitmap.Height)
        ScaleImage.DrawImage(iBitmap, DestRect, SourceRect, System.Drawing.GraphicsUnit.Pixel)
        Dim si As Size
        si.Height = CInt(iBitmap.Height * ScaleRate)
        si.Width = CInt(iBitmap.Width * ScaleRate)
        PictureBox4.Size = si
        Dim p As New Point
        ' The picture box is centred in the 240 by 264 area. One of the two offsets is always 0,
        ' because one dimension always fills its limit.
        p.X = CInt((240 - PictureBox4.Width) / 2)
        p.Y = CInt((264 - PictureBox4.Height) / 2)
        PictureBox4.Location = p
        ' The source bitmap and the drawing surface are disposed here. The returned bitmap belongs
        ' to the caller, which assigns it to PictureBox4.Image.
        ScaleImage.Dispose()
        iBitmap.Dispose()
        Return Scalebitmap
    End Function
    ''' <summary>
    ''' Shows the About panel. OpenedBy = 15 sends the shared Done item back to Panel1.
    ''' </summary>
    Private Sub MenuItem15_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem15.Click
        Dim p As New Point
        p.X = 0
        p.Y = 0
        PanelP2.Location = p
        PanelP2.Visible = True
        MenuItem16.Text = Translate("Done", LanguageCode)
        Panel1.Visible = False
        OpenedBy = 15
        Menu = MainMenu5
    End Sub
    ''' <summary>
    ''' Done handler shared by the About, translation-file and file-view panels. All three are
    ''' hidden, because any one of them may be showing. Only OpenedBy = 8 returns to the remote list
    ''' panel; every other value returns to the login panel.
    ''' </summary>
    Private Sub MenuItem16_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem16.Click
        PanelP2.Visible = False
        Panel3.Visible = False
        Panel5.Visible = False
        If OpenedBy = 8 Then
            Panel2.Visible = True
            Menu = MainMenu4
        Else
            Panel1.Visible = True
            Menu = MainMenu1
        End If
    End Sub
    Private Sub MenuItem17_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem17.Click
        Dim p As New Point
        Dim Temp1, Temp2 As String
        Temp1 = ""
        Temp2 = ""
        p.X = 0
        p.Y = 0
        Panel1.Visible = False
        ' Shows where the translation text file is expected, using OpenDataDirData.
        Label11.Text = "Folder: " & OpenDataDirData
        Label19.Text = "File: DalderixFTPTranslate.txt"
        Panel3.Location = p
        Panel3.Visible = True
        MenuItem16.Text = Translate("Done", LanguageCode)
        OpenedBy = 17
        Menu = MainMenu5
        Label11.Focus()
    End Sub
    ''' <summary>
    ''' Shows the registration panel. If the purchase file is missing, it is first created with a
    ''' single default line. Only the first line of the file is then displayed in Label7.
    ''' </summary>
    Private Sub MenuItem21_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem21.Click
        Dim ObjIn As IO.StreamWriter
        Dim s1 As String = OpenDataDirTemp & "\PurchaseEmail.txt"
        If Not (IO.File.Exists(s1.Replace("\", "/"))) Then
            ObjIn = New IO.StreamWriter(s1, False, Encoding.UTF8)
            ObjIn.WriteLine("www.ftpvendor.example")
            ObjIn.Close()
        End If
        Dim objOut As IO.StreamReader = New IO.StreamReader(s1, Encoding.UTF8)
        FillerSt = objOut.ReadLine.ToString
        objOut.Close()
        Label7.Text = FillerSt
        Label6.Text = Translate("Pocket Pc ID", LanguageCode)

        Dim p As New Point
        p.X = 0
        p.Y = 0
        PanelP1.Location = p
        PanelP1.Visible = True
        MenuItem7.Text = Translate("Done", LanguageCode)
        MenuItem9.Text = Translate("Submit", LanguageCode)
        Panel1.Visible = False
        Menu = MainMenu3
        TextBox15.Focus()
    End Sub
    ''' <summary>
    ''' Leaves registration without saving and returns to the login panel and MainMenu1.
    ''' </summary>
    Private Sub MenuItem7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        PanelP1.Visible = False
        Panel1.Visible = True
        Menu = MainMenu1
        TextBox1.Focus()
    End Sub
    ''' <summary>
    ''' Accepts the key typed in TextBox15 only if it is exactly ten decimal digits, differs from
    ''' OverSeqno, and equals a ten-digit code derived from the first eight characters of
    ''' TextBox5.Text. On a match, the key and today's date are stored under HKEY_CURRENT_USER and
    ''' the application exits.
    ''' </summary>
    Private Sub MenuItem9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        Dim A1(20) As Integer
        ' Line breaks are removed first, so a key pasted with a CRLF still passes the digit and
        ' length checks.
        TextBox15.Text = TextBox15.Text.Replace(vbCrLf, "")
        FillerMeText = Me.Text
        Dim Mi As Integer
        Dim Mdate As String
        Dim ThisYear1 As Integer = 1
        Dim IP As String = TextBox15.Text
        Dim AscCode As Integer
        ' The digit check uses character codes 48 to 57. An empty entry passes this loop but is
        ' then rejected by the length check.
        For Mi = 0 To IP.Length - 1
            AscCode = Asc(IP.Substring(Mi, 1))
            If AscCode < 48 Or AscCode > 57 Then
                IP = Translate("Only numeric character", LanguageCode)
                MsgBox(IP, , MsgTitle)
                Exit Sub
            End If
        Next Mi
        If IP.Length <> 10 Then
            IP = Translate("Only 10 numerics", LanguageCode)
            MsgBox(IP, , MsgTitle)
            Exit Sub
        End If
        Dim Keyin4 As String

        Dim Keyin5 As String
        Dim A3 As Long = 0

        Dim Temp3 As String
        Temp3 = TextBox15.Text

        If Temp3 = OverSeqno Then
            IP = Translate("the registration key was used", LanguageCode)
            MsgBox(IP, , MsgTitle)
            Exit Sub
        End If
        Dim C1 As Long = 0
        Dim A2 As Long
        A3 = 0



        ' TextBox5.Text must have at least eight characters, since indexes 0 to 7 are read. Each
        ' character code plus 12 is split into its first and second digit. For example, "A" is 65,
        ' plus 12 gives 77, so Keyin4 gets "7" and Keyin5 gets "7". A3 also adds the whole value
        ' 77.
        Do
            A2 = Asc(TextBox5.Text.Substring(CInt(C1), 1)) + 12

            Keyin4 = Keyin4 & A2.ToString.Substring(0, 1)
            Keyin5 = Keyin5 & A2.ToString.Substring(1, 1)

            A3 = A3 + A2
            C1 = C1 + 1
        Loop Until C1 > 7

        Dim Keyin6 As String
        Dim Keyin7 As String

        Dim Keyin8 As String

        Dim Keyin10 As String
        Dim Keyin11 As String
        Dim Keyin12 As String

        Keyin6 = ""
        Keyin7 = ""

        ' Repeats the digit split on the characters of Keyin5 with 9 added. The digit "7" has code
        ' 55, plus 9 gives 64, so Keyin6 gets "6" and Keyin7 gets "4".
        For C1 = 0 To Keyin5.Length - 1
            A2 = Asc(Keyin5.Substring(C1, 1)) + 9
            Keyin6 = Keyin6 & A2.ToString.Substring(0, 1)
            Keyin7 = Keyin7 & A2.ToString.Substring(1, 1)
        Next C1

        Keyin8 = ""

        Keyin10 = ""
        Keyin11 = ""
        Keyin12 = ""

        ' The same split is applied to the character codes of Keyin6's digits with no offset, and
        ' then again to Keyin10's digits. The digit "6" has code 54, which gives "5" and "4".
        For C1 = 0 To Keyin6.Length - 1
            A2 = Asc(Keyin6.Substring(C1, 1))
            Keyin8 = Keyin8 & A2.ToString.Substring(0, 1)
            Keyin10 = Keyin10 & A2.ToString.Substring(1, 1)
        Next C1
        For C1 = 0 To Keyin10.Length - 1
            A2 = Asc(Keyin10.Substring(C1, 1))
            Keyin11 = Keyin11 & A2.ToString.Substring(0, 1)
            Keyin12 = Keyin12 & A2.ToString.Substring(1, 1)
        Next C1

        ' Every digit string is read as a number and added to the running sum of the character
        ' values.
        A3 = A3 + CLng(Keyin4) + CLng(Keyin5) + CLng(Keyin6) + CLng(Keyin7) + CLng(Keyin8) + CLng(Keyin10) + CLng(Keyin11) + CLng(Keyin12)
        Temp3 = A3.ToString

        ' Only the last eight digits of the sum are kept, and they become the body of the expected
        ' key.
        If Temp3.Length > 8 Then
            Temp3 = Temp3.Substring(Temp3.Length - 8)
        End If
        A3 = 0
        ' The digit sum of those eight digits becomes a two-digit prefix. Over 99, its last two
        ' digits are kept; under 10, a "5" is put in front, so 7 becomes "57".
        For C1 = 0 To 7
            A3 = A3 + CInt(Temp3.Substring(C1, 1))
        Next C1

        If A3 > 99 Then
            Keyin5 = A3.ToString.Substring(A3.ToString.Length - 2)
        ElseIf A3 < 10 Then
            Keyin5 = "5" & A3.ToString
        Else
            Keyin5 = A3.ToString

        End If

        Keyin5 = Keyin5 & Temp3

        For C1 = 0 To Keyin5.Length - 1
            A1(C1) = CInt(Keyin5.Substring(C1, 1))

        Next C1

        ' The ten digits, prefix first, are rearranged in the order 1, 6, 8, 4, 0, 2, 5, 7, 3, 9
        ' to form the key the user must type.
        Temp3 = A1(1).ToString & A1(6).ToString & A1(8).ToString & A1(4).ToString & A1(0).ToString & A1(2).ToString & A1(5).ToString & A1(7).ToString & A1(3).ToString & A1(9).ToString
        A3 = 0
        ' Counts mismatched positions. Any mismatch at all sets NoReg to 1 and rejects the key.
        For C1 = 0 To Temp3.Length - 1
            If Not (Temp3.Substring(C1, 1) = TextBox15.Text.Substring(CInt(C1), 1)) Then
                A3 = A3 + 1
            End If
        Next C1

        If A3 > 0 Then
            NoReg = 1
        Else
            NoReg = 0
        End If

        If NoReg = 1 Then
            IP = Translate("Register incorrect", LanguageCode)
            MsgBox(IP, , MsgTitle)
            Exit Sub
        End If
        Dim RegSeqno As String
        RegSeqno = TextBox15.Text
        Try
            ' Builds the date as a year followed by a two-digit month and a two-digit day. For
            ' example, March 7 gives the month "03" and the day "07".
            If Now.Month > 9 Then
                Mdate = Now.Year & Now.Month
            Else
                Mdate = Now.Year & "0" & Now.Month
            End If
            If Now.Day > 9 Then
                Mdate = Mdate & Now.Day
            Else
                Mdate = Mdate & "0" & Now.Day
            End If
            Dim key, subkey As RegistryKey
            ' If exists, delete it all
            subkey = Registry.CurrentUser.CreateSubKey("Software\DalderixFTP\subkey")
            ' Any earlier "key" and "date" values are removed before the new ones are written.
            If Not subkey Is Nothing Then
                ' test for the value, delete if present
                If Not subkey.GetValue("key") Is Nothing Then
                    subkey.DeleteValue("key")
                End If
                If Not subkey.GetValue("date") Is Nothing Then
                    subkey.DeleteValue("date")
                End If
                subkey.Close()
            End If
            ' set/create the value
            key = Registry.CurrentUser.CreateSubKey("Software\DalderixFTP\subkey")
            'HKEY_CURRENT_USER\Software\DalderixFTP\subkey
            key.SetValue("key", RegSeqno)
            key.SetValue("date", Mdate)
            key.Close()
            NoReg = 0
            IP = Translate("Register successful", LanguageCode)
            MsgBox(IP, , MsgTitle)
            ' The application exits right after a successful save.
            Application.Exit()
        Catch ex As Exception
            ' Registry errors clear the entry and show the same message as a wrong key.
            TextBox15.Text = ""
            IP = Translate("Register incorrect", LanguageCode)
            MsgBox(IP, , MsgTitle)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the language code and the four login fields, then exits. The fields come from TextBox1
    ''' to TextBox4, in that order, each followed by "^". The trailing "^" matters because
    ''' SplitFields only returns fields that end in a separator, so this line reads back as four
    ''' fields.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Dim ObjIn As New IO.StreamWriter(OpenDataDirTemp & "\DalderixFTPClentSetLang.txt", False, Encoding.UTF8)
        ObjIn.WriteLine(LanguageCode)
        ObjIn.Close()
        ObjIn = New IO.StreamWriter(OpenDataDirTemp & "\DalderixFTPClentScreenset.txt", False, Encoding.UTF8)
        Dim StrS As String = TextBox1.Text & "^"
        StrS = StrS & TextBox2.Text & "^"
        StrS = StrS & TextBox3.Text & "^"
        StrS = StrS & TextBox4.Text & "^"
        ObjIn.WriteLine(StrS)
        ObjIn.Close()
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Splits a UTF-8 byte array at "," when Dot1 is 1, or at "^" when Dot1 is 2. For any other
    ''' value, s2 keeps its zero bytes and the split happens at byte 0. Text after the last
    ''' separator is dropped: "a^^b^" gives "a", "" and "b", while "a^b" gives only "a". Both
    ''' separators are single bytes below 128, so they never match part of a multi-byte UTF-8
    ''' character.
    ''' </summary>
    Public Function SplitFields(ByVal list() As Byte, ByVal Dot1 As Short) As ArrayList
        Dim I, IBLen, s2Len As Integer
        Dim s1 As String
        Dim s2(1) As Byte
        IBLen = list.Length
        ' The field buffer is as long as the whole input, so even a field with no separator cannot
        ' overrun it.
        Dim IB(IBLen) As Byte
        Dim s5 As New ArrayList
        If Dot1 = 1 Then
            s2 = Encoding.UTF8.GetBytes(",")
        ElseIf Dot1 = 2 Then
            s2 = Encoding.UTF8.GetBytes("^")
        End If
        s2Len = 0
        For I = 0 To list.Length - 1
            If list(CInt(I)) = CInt(s2(0)) Then
                If s2Len = 0 Then
                    s1 = ""
                    s5.Add(s1)
                Else
                    s1 = Encoding.UTF8.GetString(IB, 0, s2Len)
                    s5.Add(s1)
                End If

                s2Len = 0
            Else
                IB(s2Len) = list(CInt(I))
                s2Len = s2Len + 1

            End If
        Next
        Return s5
    End Function

    ''' <summary>
    ''' PickListFor records which login field the pick list fills: 101 for the address list, 103 for
    ''' user IDs and 104 for passwords. Each code goes with its own history file in OpenDataDirTemp.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        PickListFor = 101

        Dim FileName As String = OpenDataDirTemp & "\ClientIPAddressData.txt"
        Dim wType As String = "IPAddress"
        Call ShowPickList(FileName, wType)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        PickListFor = 103

        Dim FileName As String = OpenDataDirTemp & "\ClientUserIDData.txt"
        Dim wType As String = "UserID"
        Call ShowPickList(FileName, wType)

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        PickListFor = 104

        Dim FileName As String = OpenDataDirTemp & "\ClientPasswordData.txt"
        Dim wType As String = "Password"
        Call ShowPickList(FileName, wType)
    End Sub

    ''' <summary>
    ''' Pressing Enter in the address box opens the same list as Button1. The two KeyDown handlers
    ''' below do the same for the user ID and password lists.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            PickListFor = 101

            Dim FileName As String = OpenDataDirTemp & "\ClientIPAddressData.txt"
            Dim wType As String = "IPAddress"
            Call ShowPickList(FileName, wType)
        End If
    End Sub

    Private Sub TextBox3_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        If e.KeyCode = Keys.Enter Then
            PickListFor = 103

            Dim FileName As String = OpenDataDirTemp & "\ClientUserIDData.txt"
            Dim wType As String = "UserID"
            Call ShowPickList(FileName, wType)

        End If
    End Sub

    Private Sub TextBox4_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        If e.KeyCode = Keys.Enter Then
            PickListFor = 104

            Dim FileName As String = OpenDataDirTemp & "\ClientPasswordData.txt"
            Dim wType As String = "Password"
            Call ShowPickList(FileName, wType)
        End If
    End Sub

End Class
