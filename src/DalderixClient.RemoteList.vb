' Browses the remote directory of an FTP connection and draws it as a six-row list on a bitmap.
' ChangDir lists one server directory and turns each Unix-style listing line into a ^-separated
' record in AryFile1. Each caller then sorts AryFile1, resizes RemoteMarks to match, resets the
' scroll and highlight state and calls DrawRemoteList, which renders rows from entry CountdA1 with
' row UpButtomA highlighted. Taps on PictureBox2 move the highlight, toggle marks or change
' directory. Menu handlers mark or unmark all, rename a file, create a directory or remove an
' empty one, and each successful change ends with a fresh listing.
Imports System.Net.Sockets
Imports System.Text
Imports System.IO
Imports System.Threading
Imports System.Drawing.Graphics
Imports System.Drawing.Color
Imports System.Windows.Forms.Keys
Imports Microsoft.WindowsCE.Forms
Imports OpenNETCF.Net

Partial Public Class DalderixClient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to 29 or 32 when Panel4 opens. MenuItem36_Click treats 29 as rename and any other value
    ''' as create directory.
    ''' </summary>
    Dim OpenedBy As Object

    ''' <summary>
    ''' Lists the server directory Sno into a new AryFile1 and returns 0. Each record is
    ''' "type+name^date^size^Sno^", where type is "d" for a directory, "f" for anything else and "a"
    ''' for the ".." entry. AryFile1 is rebuilt unsorted, so callers sort it and resize RemoteMarks
    ''' afterwards.
    ''' </summary>
    Public Function ChangDir(ByVal Sno As String, _
                             ByVal Rs1 As String) As Int16

        ShowWaitCursor()
        AryFile1 = New System.Collections.ArrayList
        Dim A As Int32
        Dim B As Int32
        Dim C As Int32
        Dim D As Int32
        Dim F As Int32
        Dim ItmeObj As String()

        Dim Rt1 As String
        Dim T1 As String
        Dim Rt2 As String
        Dim T3A As String
        Dim ArrayList1 As System.Collections.ArrayList


        ' With UnixServer = 1 the server is sent forward slashes. The path kept in the records (Sno)
        ' stays in backslash form.
        If UnixServer = 1 Then
            T3A = Sno.Replace("\", "/")
        Else
            T3A = Sno
        End If

        ChangeDirectory(T3A)
        ItmeObj = GetDirFileList("*.*")


        ' Every directory below the root gets a leading ".." record whose size is 0 and whose path
        ' field is the directory itself. Other code reads the current directory from this record
        ' and walks up to the parent with it.
        If Sno <> "\" Then
            Rt1 = "a..^" & Now.Date.ToString & "^0^" & Sno & "^"
            AryFile1.Add(Rt1)
        End If

        Dim ItmeObj1(13) As String
        For A = 0 To ItmeObj.Length - 1
            T1 = ItmeObj(A).ToString
            ' Blank or very short lines, of 5 characters or fewer, are ignored without parsing.
            If T1.Length > 5 Then
                B = 0
                D = 1
                ' Counts runs of spaces rather than single spaces. Stopping at the eighth run
                ' leaves C on the space before the name, so a name that itself contains spaces
                ' stays whole in Rt1. A line with fewer runs, such as "total 12", is skipped.
                For C = 0 To T1.Length - 1
                    Rt1 = T1.Substring(C, 1)
                    If Rt1 = " " And D = 1 Then
                        B += 1
                        D = 0
                    Else
                        If Rt1 <> " " Then
                            D = 1
                        End If
                    End If
                    If B = 8 Then
                        Exit For
                    End If
                Next
                If B < 8 Then Continue For
                ' Example: "drwxr-xr-x  2 usr grp 4096 Jan 5 12:30 my dir" stops at the space
                ' after "12:30". That gives Rt1 = "my dir" and T1 = everything before it.
                Rt1 = Trim(T1.Substring(C + 1))
                T1 = Trim(T1.Substring(0, C))
                ' One pass of Replace can leave double spaces behind when a run has an odd length,
                ' so the loop repeats until none remain. The single spaces then become ^
                ' separators.
                Do
                    T1 = T1.Replace("  ", " ")
                    F = T1.IndexOf("  ")
                Loop While F >= 0
                T1 = T1.Replace(" ", "^")
                T1 = T1 & "^" & Rt1
                T1 = T1.Replace(vbCr, "")
                T1 = T1 & "^"

                C = System.Text.Encoding.UTF8.GetBytes(T1).Length
                Dim T3(C) As Byte
                T3 = System.Text.Encoding.UTF8.GetBytes(T1)
                ' For the example above the fields are 0 permissions, 4 size "4096", 5 "Jan", 6
                ' "5", 7 "12:30" and 8 "my dir". Only the first character of field 0 decides
                ' directory or file.
                ArrayList1 = SplitFields(T3, 2)
                T3A = ArrayList1(0)

                If T3A.Substring(0, 1) = "d" Then
                    T3A = "d"
                Else
                    T3A = "f"
                End If

                T1 = ArrayList1(7)
                ' A listing shows either a time or a year in field 7. A time means the entry is
                ' recent, so the current year is used. "Jan/5/12:30" therefore becomes "Jan/5/"
                ' plus this year.
                If T1.IndexOf(":") > 0 Then
                    Rt2 = ArrayList1(5) & "/" & ArrayList1(6) & "/" & Now.Year.ToString
                Else
                    Rt2 = ArrayList1(5) & "/" & ArrayList1(6) & "/" & ArrayList1(7)
                End If

                ' CDate parses with the device culture. A date it cannot read is recorded as today
                ' rather than failing the listing.
                Try
                    Tdate = CDate(Rt2)
                Catch ex As Exception
                    Tdate = Now.Date
                End Try


                ' The example becomes "dmy dir^<date>^4096^<Sno>^". The date is stored as the
                ' local DateTime string.
                Rt1 = T3A & ArrayList1(8) & "^" & Tdate.ToString & "^" & ArrayList1(4) & "^" & Sno & "^"
                AryFile1.Add(Rt1)
            End If
        Next
        Try
            GoTo EachOutLoop1010
        Catch ex As Exception
            ShowWaitCursor1()
            MessageBox.Show(ex.Message)
            MessageBox.Show("Message from FTP Server was:" & MessageString)
            CloseConnection()
            Return 1
        Finally
        End Try


EachOutLoop1010:
        ShowWaitCursor1()
        Return 0
    End Function

    Private Sub MenuItem20_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles MenuItem20.Click
        Try
            CloseConnection()
        Catch ex As Exception
        End Try
        Panel2.Visible = False
        Panel1.Visible = True
        Me.Menu = MainMenu1
    End Sub

    ''' <summary>
    ''' Builds the six visible row strings in RemoteRows(0..5), starting at entry CountdA1, and
    ''' draws them into Bmp2. RemoteRows(10) gets the "position/total" text of the highlighted
    ''' row.
    ''' </summary>
    Private Sub DrawRemoteList()

        Dim A As Int32
        Dim B As Int32

        Dim MyGraphics As System.Drawing.Graphics

        Dim T1 As String
        Dim T3 As String
        Dim T4 As String
        Dim R1 As Random = New Random
        Dim T10 As String
        Dim T11 As Int32


        B = 0
        A = 0

        ' Clears rows 0 to 6 so rows past the end of the list draw empty. RemoteRows(10) is
        ' rewritten below.
        Do While A <= 6
            RemoteRows(A) = ""
            A += 1
        Loop

        A = 0
        OverSeqGameNo = 1
        WideNO = 448
        SubWideNO = 128

        ' SettingScroll = 1 while the scrollbar is set keeps VScrollBar2_ValueChanged from calling
        ' back into this method.
        If AryFile1.Count > 0 Then
            SettingScroll = 1
            Me.VScrollBar2.Maximum = AryFile1.Count - 1
            ' ScrollBar.Value must lie within Minimum..Maximum, so CountdA1 has to be a valid
            ' index of AryFile1 when this runs. The listing callers reset it to 0 for that reason.
            Me.VScrollBar2.Value = CountdA1
            SettingScroll = 0
            VScrollBar2.BringToFront()
            T10 = AryFile1(CountdA1)
            T3 = T10

            ' The suffix becomes the last field of the row: "S" only for a marked file and "N"
            ' otherwise. A marked directory or ".." entry therefore draws unmarked.
            If RemoteMarks(CountdA1) = 1 Then
                If T3.Substring(0, 1) = "f" Then
                    T3 = T3 & "S"
                Else
                    T3 = T3 & "N"
                End If
            Else
                T3 = T3 & "N"
            End If

            ' Row 0 is the highlighted row when UpButtomA is 0. The highlighted row is the only
            ' one that updates FillerSeqNotext, EditFillerText1 and the position text. The rename
            ' handler reads EditFillerText1.
            If UpButtomA = 0 Then
                RemoteRows(A) = "B^" & T3 & "^"
                FillerSeqNotext = Trim(T10.Substring(0, T10.IndexOf("^") + 1))
                EditFillerText1 = T10
                RemoteRows(10) = RemoteTitle & ":" & (CountdA1 + 1).ToString & "/" & AryFile1.Count.ToString
                T4 = Trim(T10.Substring(0, T10.IndexOf("^")))
            Else
                RemoteRows(A) = "W^" & T3 & "^"
            End If
        Else
            ' With an empty list the scrollbar collapses to one position, and the position text
            ' reads "title:0/0".
            SettingScroll = 1
            Me.VScrollBar2.Maximum = 0
            Me.VScrollBar2.Value = CountdA1
            SettingScroll = 0
            VScrollBar2.BringToFront()
            T10 = ""
            RemoteRows(A) = ""
            FillerSeqNotext = ""
            EditFillerText1 = T10
            RemoteRows(10) = RemoteTitle & ":" & "0/" & AryFile1.Count.ToString
        End If


        ' Rows 1 to 5 are filled only while CountdA1 + A is still inside AryFile1. Near the end of
        ' the list the remaining rows stay empty.
        For A = 1 To 5
            If CountdA1 + A < AryFile1.Count Then
                T1 = ""
                T3 = ""
                T4 = ""

                RemoteRows(A) = ""

                T10 = AryFile1(CountdA1 + A)
                T11 = T10.IndexOf("^")

                T4 = Trim(T10.Substring(0, T10.IndexOf("^")))
                T1 = Trim(T10.Substring(0, T10.IndexOf("^")))

                T3 = T10

                If RemoteMarks(CountdA1 + A) = 1 Then
                    If T3.Substring(0, 1) = "f" Then
                        T3 = T3 & "S"
                    Else
                        T3 = T3 & "N"
                    End If
                Else
                    T3 = T3 & "N"
                End If

                If A = UpButtomA Then
                    RemoteRows(A) = "B^" & T3 & "^"
                    FillerSeqNotext = Trim(T10.Substring(0, T10.IndexOf("^") + 1))
                    EditFillerText1 = T10
                    ' Example: CountdA1 = 10, UpButtomA = 3 and 40 entries give "title:14/40".
                    RemoteRows(10) = RemoteTitle & ":" & (CountdA1 + 1 + UpButtomA).ToString & "/" & AryFile1.Count.ToString
                    T4 = Trim(T10.Substring(0, T10.IndexOf("^")))
                Else
                    RemoteRows(A) = "W^" & T3 & "^"
                End If

            End If
        Next

        Upbot = 0
        B = 0
        A = 0

        ' A new DataDraw2 draws the rows into Bmp2 through a Graphics that is disposed after the
        ' image is assigned to PictureBox2.
        DataDrawNo1(A) = New DataDraw2(A)
        DataDrawNo1(A).setLocation(0)
        MyGraphics = Graphics.FromImage(Bmp2)
        DataDrawNo1(A).draw(MyGraphics)

        PictureBox2.Image = Bmp2
        ' Keeps the highlight just drawn so the next tap can pass it on as Hz1, the previous row.
        UpButtomA1 = UpButtomA

        MyGraphics.Dispose()

    End Sub

    Private Sub PictureBox2_MouseDown(ByVal sender As Object, _
                                      ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox2.MouseDown
        Try
            If LineNOC1 = 1 Then Exit Sub
            Dim A As Int32
            Dim B As Int32
            Dim C As String
            Dim D As String
            Dim ItemList As System.Collections.ArrayList
            Dim Rt10 As String
            Dim Point1 As Int32
            Dim Point2 As Int32

            ' Rows start 20 pixels down and are about 19/1.06 pixels tall. Example: e.Y = 80 gives
            ' Int(60 * 1.06 / 19) = Int(3.35) = row 3. e.Y = 10 gives -1, which is clamped to 0,
            ' and anything past row 5 becomes 5.
            Point1 = e.Y - 20
            Point2 = Int(Point1 * 1.06 / 19)
            B = Int(e.X * 1.06 / 448)

            If B < 0 Then Exit Sub
            If Point2 < 0 Then Point2 = 0
            If Point2 >= 6 Then Point2 = 5
            If Point2 >= AryFile1.Count Then Exit Sub


            UpButtomA = Point2
            ' Each tap on a row flips its mark, including taps that then open a directory. A new
            ' listing clears the marks again.
            If RemoteMarks(CountdA1 + UpButtomA) = 0 Then
                RemoteMarks(CountdA1 + UpButtomA) = 1
            Else
                RemoteMarks(CountdA1 + UpButtomA) = 0
            End If

            C = RemoteRows(Point2)
            ItemList = New System.Collections.ArrayList
            A = System.Text.Encoding.UTF8.GetBytes(C).Length

            Dim T1(A) As Byte
            T1 = System.Text.Encoding.UTF8.GetBytes(C)
            ItemList = SplitFields(T1, 2)
            ' The rows of RemoteRows carry the "B"/"W" prefix. So here field 1 is type plus name and
            ' field 4 is the directory path, one position later than in AryFile1 records.
            D = ItemList(1)


            ' Before changing directory the tapped row is redrawn highlighted and held for 200 ms.
            ' This lets the selection show before the listing blocks the UI.
            If D.Substring(0, 1) = "d" Then

                Hz1 = UpButtomA1
                Hz2 = UpButtomA
                LineNOa1 = 2
                DrawRemoteList()
                PictureBox2.Refresh()
                Thread.Sleep(200)

                Rt10 = ItemList(4)
                ' At the root the name is appended without an extra backslash. Example: path
                ' "\pub" and row "dsrc" give "\pub\src", while path "\" and "dsrc" give "\src".
                If Rt10 = "\" Then
                    Rt10 = Rt10 & D.Substring(1)
                Else
                    Rt10 = Rt10 & "\" & D.Substring(1)
                End If
                Rt10 = Rt10.Replace(vbCr, "")
                ChangDir(Rt10, D.Substring(1))

                AryFile1.Sort()
                ' RemoteMarks must stay the same length as AryFile1, because DrawRemoteList
                ' indexes it by entry number. After every listing the list is sorted, the
                ' marks are rebuilt for the new count and the scroll position goes back to the
                ' top.
                ReDim RemoteMarks(AryFile1.Count - 1)
                DataLong = 0
                UpButtomA = 0
                CountdA1 = 0
                DataSeqNo = 0

                Bmp2 = Nothing
                Bmp2 = New System.Drawing.Bitmap(448, 128)
                LineNOa1 = 1

            Else

                If D.Substring(0, 1) = "a" Then

                    Hz1 = UpButtomA1
                    Hz2 = UpButtomA
                    LineNOa1 = 2

                    DrawRemoteList()
                    PictureBox2.Refresh()
                    Thread.Sleep(200)

                    Rt10 = ItemList(4)
                    ' Cuts the path at its last backslash to get the parent. Example: "\pub\src"
                    ' becomes "\pub". "\pub" has its backslash at index 0, so it becomes the root
                    ' "\".
                    B = Rt10.LastIndexOf("\")
                    If B = 0 Then
                        Rt10 = "\"
                    Else
                        Rt10 = Rt10.Substring(0, B)
                    End If
                    Rt10 = Rt10.Replace(vbCr, "")
                    ChangDir(Rt10, "..")
                    AryFile1.Sort()
                    ReDim RemoteMarks(AryFile1.Count - 1)
                    DataLong = 0
                    UpButtomA = 0
                    CountdA1 = 0
                    DataSeqNo = 0

                    Bmp2 = Nothing
                    Bmp2 = New System.Drawing.Bitmap(448, 128)
                    LineNOa1 = 1

                Else
                    ' A tapped file only moves the highlight. No server call is made.
                    Hz1 = UpButtomA1
                    Hz2 = UpButtomA
                    LineNOa1 = 2
                End If

            End If

            DrawRemoteList()

        Catch ex As Exception
            ShowWaitCursor1()
            Filler = Translate("Network connect fail", LanguageCode)
            MsgBox(Filler, , MsgTitle)
        End Try

    End Sub

    Private Sub VScrollBar2_ValueChanged(ByVal sender As Object, _
                                         ByVal e As System.EventArgs) Handles VScrollBar2.ValueChanged
        ' User scrolling moves the top entry. Changes made by DrawRemoteList itself are ignored
        ' while SettingScroll is 1.
        If SettingScroll = 0 Then
            CountdA1 = VScrollBar2.Value
            LineNOa1 = 1
            DrawRemoteList()
        End If
    End Sub

    Private Sub MenuItem34_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles MenuItem34.Click
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Marks every entry; DrawRemoteList still shows only files as marked.
        ReDim RemoteMarks(AryFile1.Count - 1)
        For A As Int32 = 0 To AryFile1.Count - 1
            RemoteMarks(A) = 1
        Next
        LineNOa1 = 1
        DrawRemoteList()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Private Sub MenuItem35_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles MenuItem35.Click
        ' ReDim without Preserve zeroes every element, so this clears all marks.
        ReDim RemoteMarks(AryFile1.Count - 1)
        LineNOa1 = 1
        DrawRemoteList()
    End Sub

    Private Sub MenuItem29_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles MenuItem29.Click
        Dim Bpoint As New System.Drawing.Point
        Dim A As Int16
        Dim B As Int32
        Dim T1 As String
        Dim T3 As String
        Dim Rt6 As String
        Dim ItemList As System.Collections.ArrayList

        A = 0
        ' EditFillerText1 is the record of the highlighted row as last drawn by DrawRemoteList.
        T1 = EditFillerText1
        ItemList = New System.Collections.ArrayList
        B = System.Text.Encoding.UTF8.GetBytes(T1).Length

        Dim T10(B) As Byte
        T10 = System.Text.Encoding.UTF8.GetBytes(T1)

        ItemList = SplitFields(T10, 2)
        ' An empty list has no highlighted entry to rename.
        If ItemList.Count = 0 Then Exit Sub
        Rt6 = ItemList(0)

        T1 = Rt6.Substring(0, 1)
        ' Only a file can be renamed here. A highlighted directory or ".." entry leaves the menu
        ' without opening Panel4.
        If T1 = "f" Then
            T3 = Rt6.Substring(1)
            Label10.Text = T3
            A = A + 1
        End If

        If A = 0 Then
            Exit Sub
        End If

        Bpoint.X = 0
        Bpoint.Y = 0
        Panel2.Visible = False
        Panel4.Location = Bpoint
        Panel4.Visible = True
        MenuItem27.Text = Translate("Done", LanguageCode)
        MenuItem36.Text = Translate("OK", LanguageCode)
        Label9.Text = Translate("New Name", LanguageCode) & "(" & Translate("ReName", LanguageCode) & ")"
        ' Label10 keeps the old name for MenuItem36_Click, while TextBox9 starts as a copy for the
        ' user to edit.
        TextBox9.Text = Label10.Text
        Me.Menu = MainMenu6
        ' OpenedBy tells MenuItem36_Click which action to run: 29 renames, 32 creates a folder.
        OpenedBy = 29
        TextBox9.Focus()
    End Sub

    Private Sub MenuItem32_Click(ByVal sender As Object, _
          ByVal e As System.EventArgs) Handles MenuItem32.Click
        Dim Bpoint As New System.Drawing.Point
        Bpoint.X = 0
        Bpoint.Y = 0
        Panel2.Visible = False
        Panel4.Visible = True
        Panel4.Location = Bpoint
        MenuItem27.Text = Translate("Done", LanguageCode)
        MenuItem36.Text = Translate("OK", LanguageCode)
        Label9.Text = Translate("New Directory", LanguageCode)
        Label10.Text = ""
        ' Panel4 is shared with rename. Label10 is emptied because only the rename path reads it.
        TextBox9.Text = "NewDir"
        Me.Menu = MainMenu6
        OpenedBy = 32
        TextBox9.Focus()
    End Sub

    Private Sub MenuItem27_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles MenuItem27.Click
        ' Cancels the shared rename/create panel without calling the server and returns to the
        ' list menu.
        Panel4.Visible = False
        Panel2.Visible = True

        Me.Menu = MainMenu4
    End Sub

    Private Sub MenuItem36_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles MenuItem36.Click
        Dim A As Int32
        Dim ItemList As System.Collections.ArrayList
        Dim Rt3 As String
        Dim Rt4 As String
        Dim T3 As String
        Dim T10 As String
        Dim Rt5 As String

        ' The current directory is field 3 of the ".." record at AryFile1(0). At the root
        ' there is no such record, and an empty root has no record at all, so "\" is used.
        If AryFile1.Count > 0 Then Rt5 = AryFile1(0) Else Rt5 = "\"
        T10 = Rt5.Substring(0, 1)
        ItemList = New System.Collections.ArrayList
        A = System.Text.Encoding.UTF8.GetBytes(Rt5).Length

        Dim T1(A) As Byte
        T1 = System.Text.Encoding.UTF8.GetBytes(Rt5)
        ItemList = SplitFields(T1, 2)

        ' AryFile1 is sorted, and a record starting with "a" sorts before "d" and "f" records. So
        ' the ".." record, if present, is still at index 0, and its field 3 is the current
        ' directory.
        If T10 = "a" Then
            Rt3 = ItemList(3)
        Else
            Rt3 = "\"
        End If

        A = 0
        Rt4 = Me.Text

        ShowWaitCursor()
        Try
            If OpenedBy = 29 Then
                ' Old and new names are joined to the current directory the same way as in
                ' PictureBox2_MouseDown, so the root gets no doubled backslash.
                If Rt3 = "\" Then
                    T3 = Rt3 & Label10.Text
                Else
                    T3 = Rt3 & "\" & Label10.Text
                End If

                If Rt3 = "\" Then
                    T10 = Rt3 & TextBox9.Text
                Else
                    T10 = Rt3 & "\" & TextBox9.Text
                End If
                If UnixServer = 1 Then
                    T3 = T3.Replace("\", "/")
                    T10 = T10.Replace("\", "/")
                End If
                ' Refused is cleared before the call, and a value of 1 afterwards is taken as a
                ' refusal. In that case the list and panel are left as they were.
                Refused = 0
                RenameFile(T3, T10)
                If Refused = 1 Then
                    ShowWaitCursor1()
                    Filler = Translate("Access is denied", LanguageCode)
                    MsgBox(Filler, , MsgTitle)
                    Exit Sub
                End If
            Else
                Refused = 0
                ' Only the bare name is sent, so the directory is created in the server's current
                ' directory. The last ChangDir made that Rt3.
                CreateDirectory(TextBox9.Text)
                If Refused = 1 Then
                    ShowWaitCursor1()
                    Filler = Translate("Access is denied", LanguageCode)
                    MsgBox(Filler, , MsgTitle)
                    Exit Sub
                End If
            End If

            ' Relists the same directory so the renamed or new entry appears. The scroll position
            ' and marks start from the top again.
            ChangDir(Rt3, "")
            AryFile1.Sort()
            ReDim RemoteMarks(AryFile1.Count - 1)
            DataLong = 0
            UpButtomA = 0
            CountdA1 = 0
            DataSeqNo = 0
            Bmp2 = Nothing
            Bmp2 = New System.Drawing.Bitmap(448, 128)
            LineNOa1 = 1
            DrawRemoteList()

            Panel4.Visible = False
            Panel2.Visible = True
            Me.Menu = MainMenu4
            ShowWaitCursor1()
        Catch ex As Exception
            ShowWaitCursor1()
            Filler = Translate("Network connect fail", LanguageCode)
            MsgBox(Filler, , MsgTitle)
            Me.Text = Rt4
        End Try

    End Sub

    Private Sub MenuItem33_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles MenuItem33.Click
        Dim A As Int32
        Dim B As Int32
        Dim A8 As String
        Dim ItemList As System.Collections.ArrayList
        Dim Rt3 As String
        Dim Rt4 As String
        Dim T1 As String
        Dim T10 As String
        Dim Rt5 As String

        A8 = Translate("Do you want to Delete?", LanguageCode)
        A = MsgBox(A8, MsgBoxStyle.YesNo, MsgTitle)
        If A = MsgBoxResult.No Then Exit Sub
        If AryFile1.Count > 0 Then Rt5 = AryFile1(0) Else Rt5 = "\"
        T1 = Rt5.Substring(0, 1)
        ItemList = New System.Collections.ArrayList
        A = System.Text.Encoding.UTF8.GetBytes(Rt5).Length

        Dim T3(A) As Byte
        T3 = System.Text.Encoding.UTF8.GetBytes(Rt5)
        ItemList = SplitFields(T3, 2)

        ' At the root there is no ".." record and no directory to remove, so the command does
        ' nothing.
        If T1 = "a" Then
            Rt3 = ItemList(3)
        Else
            Rt3 = "\"
            Exit Sub
        End If

        ' Removal is offered only for an empty directory, where the ".." record is the only entry.
        If AryFile1.Count > 1 Then Exit Sub

        ' Parent of the current directory, for example "\pub\old" becomes "\pub". It is computed
        ' the same way as the ".." tap.
        B = Rt3.LastIndexOf("\")
        If B = 0 Then
            T10 = "\"
        Else
            T10 = Rt3.Substring(0, B)
        End If

        B = 0
        Rt4 = Me.Text
        Try
            ' The client moves to the parent first, so the directory being removed is no longer
            ' the server's current directory.
            ChangDir(T10, "..")

            If UnixServer = 1 Then
                Rt3 = Rt3.Replace("\", "/")
            End If

            Refused = 0
            RemoveDirectory(Rt3)

            ' On refusal the parent is still listed, so the view matches the server's current
            ' directory.
            If Refused = 1 Then
                Filler = Translate("Access is denied", LanguageCode)
                MsgBox(Filler, , MsgTitle)
                ChangDir(T10, "")

                AryFile1.Sort()
                ReDim RemoteMarks(AryFile1.Count - 1)
                DataLong = 0
                UpButtomA = 0
                CountdA1 = 0
                DataSeqNo = 0
                Bmp2 = Nothing
                Bmp2 = New System.Drawing.Bitmap(464, 128)
                LineNOa1 = 1
                DrawRemoteList()
                Exit Sub
            End If

            ' Waits one second before listing the parent.
            Thread.Sleep(1000)
            ChangDir(T10, "")
            AryFile1.Sort()
            ReDim RemoteMarks(AryFile1.Count - 1)
            DataLong = 0
            UpButtomA = 0
            CountdA1 = 0
            DataSeqNo = 0
            Bmp2 = Nothing
            Bmp2 = New System.Drawing.Bitmap(448, 128)
            LineNOa1 = 1
            DrawRemoteList()
            Filler = Translate("Transfer successful", LanguageCode)
            MsgBox(Filler, , MsgTitle)
            Me.Text = Rt4
        Catch ex As Exception
            Filler = Translate("Network connect fail", LanguageCode)
            MsgBox(Filler, , MsgTitle)
            Me.Text = Rt4
        End Try

    End Sub

    ''' <summary>
    ''' Two horizontal positions: 0, or -224, which is half of the 448-pixel width. PictureBox2 and
    ''' PictureBox3, placed 128 pixels below it, move together so their columns stay aligned.
    ''' </summary>
    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, _
                                         ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        Dim Apoint As System.Drawing.Point
        If HScrollBar1.Value = 0 Then
            Apoint.X = 0
        Else
            Apoint.X = -224
        End If
        Apoint.Y = 0
        PictureBox2.Location = Apoint
        Apoint.Y = 128
        PictureBox3.Location = Apoint
    End Sub

End Class
