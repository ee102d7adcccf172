' Manages the form's pick lists and a local file browser. Each pick list is one comma-delimited
' line in a file. WritePickLists seeds missing list files, ShowPickList turns a line into ListView
' rows that replace the entry controls, and the Done and Return handlers bring those controls
' back, with Return copying the picked row into the box recorded in PickListFor. SavePickListEntry
' moves or adds an entry at the front of a list. ReadLocal and OpenDir fill AryFile with
' caret-delimited records, reset LocalMarks and the scroll position, and DrawLocalList renders six
' rows that the mouse and scroll handlers highlight, mark and navigate. ReadHost logs in with the
' text box values and parses a remote listing into the same record shape in AryFile1.
Imports OpenNETCF.Net.Ftp
Imports System.Threading
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports OpenNETCF.mdbreplication
Imports OpenNETCF.Desktop.Communication
Imports System.Runtime.InteropServices


Partial Public Class DalderixClient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each list file is written only when it does not exist, so lists the user has saved are kept.
    ''' Every line starts and ends with a comma so that each entry has a comma on both sides, which
    ''' both SavePickListEntry's ",entry," search and ShowPickList's splitter rely on.
    ''' </summary>
    Public Function WritePickLists()

        If File.Exists((OpenDataDirTemp & "\ClientIPAddressData.txt").Replace("\", "/")) = False Then
            Dim RsW As StreamWriter = New StreamWriter(OpenDataDirTemp & "\ClientIPAddressData.txt", False, System.Text.Encoding.UTF8)
            RsW.WriteLine("," & "ftp.microsoft.com" & ",ftp.apple.com,ftp.demo-server.example,192.168.1.5,192.168.1.2,194.71.11.70,203.0.113.71,128.252.19.2,")
            RsW.Close()
        End If
        If File.Exists((OpenDataDirTemp & "\ClientUserIDData.txt").Replace("\", "/")) = False Then
            Dim RsW As StreamWriter = New StreamWriter(OpenDataDirTemp & "\ClientUserIDData.txt", False, System.Text.Encoding.UTF8)
            RsW.WriteLine("," & "admin" & ",anonymous,supervisor,")
            RsW.Close()
        End If
        If File.Exists((OpenDataDirTemp & "\ClientPasswordData.txt").Replace("\", "/")) = False Then
            Dim RsW As StreamWriter = New StreamWriter(OpenDataDirTemp & "\ClientPasswordData.txt", False, System.Text.Encoding.UTF8)
            RsW.WriteLine("," & "12345" & ",34567,")
            RsW.Close()
        End If

    End Function
    ''' <summary>
    ''' Reads the first line of ListFile, splits it on commas into single-column rows, and switches
    ''' the form to list mode with MainMenu2 until MenuItem10 or MenuItem28 switches it back.
    ''' </summary>
    Public Function ShowPickList(ByVal ListFile As String, ByVal ListName As String)

        Dim Strt3 As String
        Dim FileLenght As Integer
        Dim TFF As Font
        Dim Dn1 As Integer

        If File.Exists(ListFile.Replace("\", "/")) Then
            Dim RsRead As StreamReader = New StreamReader(ListFile, System.Text.Encoding.UTF8)
            FileLenght = CInt(RsRead.BaseStream.Length)
            RsRead.Close()
            ' Files shorter than 5 bytes are deleted before the read below, and a missing file
            ' shows as an empty list.
            If FileLenght < 5 Then
                File.Delete(ListFile.Replace("\", "/"))
            End If
        End If

        ' Substring(1) below drops the leading comma, so each text ending at a comma becomes a
        ' row. For example, ",admin,anonymous," becomes "admin,anonymous," and gives the rows
        ' "admin" and "anonymous". Starting from "," makes a missing file yield an empty string
        ' and no rows.
        Strt3 = ","
        If File.Exists(ListFile.Replace("\", "/")) Then
            Dim Rs As StreamReader = New StreamReader(ListFile, System.Text.Encoding.UTF8)
            Strt3 = Rs.ReadLine.ToString()
            Rs.Close()
        End If
        Strt3 = Strt3.Substring(1)

        ListView1.Columns.Clear()

        TFF = New Font("Arial", 12, FontStyle.Regular)
        ListView1.Font = TFF
        ListView1.FullRowSelect = True
        ListView1.Columns.Add(New ColHeader(Translate(ListName, LanguageCode), 238, HorizontalAlignment.Left, True))

        Dim Separator As String
        Separator = ","
        ListView1.Items.Clear()

        Dim Current As Integer
        Dim Previous As Integer
        Dim OutText() As String
        ' A line with no second comma, such as a bare ",", skips the splitting loop and leaves the
        ' list empty.
        Dn1 = Strt3.IndexOf(Separator)
        If Dn1 < 0 Then
            GoTo Loop3
        End If
        Previous = 0
        Do
            Current = Strt3.IndexOf(Separator, Previous)
            If Current >= 0 Then
                ' Empty segments between adjacent commas add no row. Text after the last comma is
                ' never added, because only a found comma closes a segment.
                If Current > Previous Then
                    ReDim OutText(0)
                    OutText(0) = Strt3.Substring(Previous, Current - Previous)
                    ListView1.Items.Add(New System.Windows.Forms.ListViewItem(OutText))
                End If
                Previous = Current + 1
            End If
        Loop While Current >= 0
Loop3:

        Me.MenuItem10.Text = Translate("Done", LanguageCode)
        Me.MenuItem28.Text = Translate("Return", LanguageCode)

        Strt3 = Translate(ListName, LanguageCode)
        Me.Menu = MainMenu2
        ' The header text is the translated name followed directly by the row count, with no
        ' separator between them.
        ListView1.Columns.Item(0).Text = Strt3 & ListView1.Items.Count

        Label1.Visible = False
        Label2.Visible = False
        Label3.Visible = False
        Label4.Visible = False
        Button1.Visible = False
        Button2.Visible = False
        Button3.Visible = False
        TextBox1.Visible = False
        TextBox2.Visible = False
        TextBox3.Visible = False
        TextBox4.Visible = False
        PictureBox1.Visible = False
        ListView1.Visible = True
        ListView1.Focus()


    End Function

    ''' <summary>
    ''' Leaves every text box unchanged and only restores the entry screen, then returns focus to
    ''' the box that opened the list.
    ''' </summary>
    Private Sub MenuItem10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        Me.Menu = MainMenu1
        Label1.Visible = True
        Label2.Visible = True
        Label3.Visible = True
        Label4.Visible = True
        Button1.Visible = True
        Button2.Visible = True
        Button3.Visible = True
        TextBox1.Visible = True
        TextBox2.Visible = True
        TextBox3.Visible = True
        TextBox4.Visible = True
        PictureBox1.Visible = True
        ListView1.Visible = False

        ' PickListFor records which box opened the list: 101 is TextBox1, 103 TextBox3 and 104
        ' TextBox4.
        Select Case PickListFor
            Case Is = 101
                TextBox1.Focus()
            Case Is = 103
                TextBox3.Focus()
            Case Is = 104
                TextBox4.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' PickedRow changes only while a row is selected, so clearing the selection keeps the last
    ''' picked index.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        Dim Ls1 As Integer
        Ls1 = ListView1.SelectedIndices.Count
        If Ls1 > 0 Then
            PickedRow = ListView1.FocusedItem.Index()
        End If
    End Sub

    ''' <summary>
    ''' When PickedRow is out of range, the handler exits and the list stays on screen. Otherwise
    ''' the text of the row's first column replaces the contents of the box given by PickListFor.
    ''' </summary>
    Private Sub MenuItem28_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem28.Click
        ' PickedRow is set only when a row is selected, so it is checked against the current item
        ' count before use.
        If PickedRow < 0 Then GoTo Loop3
        If PickedRow >= ListView1.Items.Count Then GoTo Loop3

        Me.Menu = MainMenu1
        Label1.Visible = True
        Label2.Visible = True
        Label3.Visible = True
        Label4.Visible = True
        Button1.Visible = True
        Button2.Visible = True
        Button3.Visible = True
        TextBox1.Visible = True
        TextBox2.Visible = True
        TextBox3.Visible = True
        TextBox4.Visible = True
        PictureBox1.Visible = True
        ListView1.Visible = False

        Select Case PickListFor
            Case Is = 101
                TextBox1.Text = ListView1.Items(PickedRow).SubItems(0).Text

                TextBox1.Focus()
            Case Is = 103
                TextBox3.Text = ListView1.Items(PickedRow).SubItems(0).Text

                TextBox3.Focus()
            Case Is = 104
                TextBox4.Text = ListView1.Items(PickedRow).SubItems(0).Text
                TextBox4.Focus()
        End Select
Loop3:

    End Sub

    ''' <summary>
    ''' Lists the root directory into AryFile. Each record is the type letter ("d" or "f") joined to
    ''' the name, followed by caret-separated last-write time, size (0 for directories) and an empty
    ''' field. Names containing "^" are left out because the caret is the field separator.
    ''' </summary>
    Public Function ReadLocal()

        AryFile = New ArrayList

        Dim CurrentDirectory As New System.IO.DirectoryInfo("\")
        LocalDir = "\"

        Dim dir As System.IO.DirectoryInfo
        For Each dir In CurrentDirectory.GetDirectories("*")
            If dir.Name.ToString.IndexOf("^") < 0 Then
                Dim Filer1 As String
                Filer1 = "d" & dir.Name.ToString & "^" & CStr(dir.LastWriteTime) & "^0^^"
                AryFile.Add(Filer1)
            End If
        Next

        Dim Directory As New System.IO.DirectoryInfo("\")

        Dim FiCen As System.IO.FileInfo
        For Each FiCen In Directory.GetFiles("*.*")
            If FiCen.Name.ToString.IndexOf("^") < 0 Then
                Dim Filer1 As String
                Filer1 = "f" & FiCen.Name.ToString & "^" & CStr(FiCen.LastWriteTime) & "^" & FiCen.Length.ToString & "^^"
                AryFile.Add(Filer1)
            End If
        Next

        ' Sorting the whole strings places a leading "a" record first, then every "d" record, then
        ' every "f" record, each group ordered by name.
        AryFile.Sort()
        ' LocalMarks holds one mark per entry, index for index with AryFile, and a reload
        ' clears every mark.
        ReDim LocalMarks(AryFile.Count - 1)
        ' Countd1 is the first visible record and UpButtom is the highlighted offset within the
        ' six rows, so zeroing both shows the top of the list with its first record highlighted.
        DataLong = 0
        UpButtom = 0
        Countd1 = 0
        DataSeqNo = 0
        Dim Pb1Back As Point
        Pb1Back.X = 0
        Pb1Back.Y = 0
        Bmp1 = Nothing
        ' The 448 by 128 bitmap matches WideNO and SubWideNO in DrawLocalList and the 448 divisor
        ' in the mouse handler.
        Bmp1 = New Bitmap(448, 128)
        LineNOa1 = 1
        DrawLocalList()
        Tab2 = 21
Loop3:
    End Function

    ''' <summary>
    ''' Lists directory Rs1 the same way as ReadLocal and stores the path in LocalDir. File records
    ''' here end in "^File^" rather than "^^".
    ''' </summary>
    Public Function OpenDir(ByVal Rs1 As String)

        Call ShowWaitCursor()
        LocalDir = Rs1
        AryFile = New ArrayList
        Dim Directory As New System.IO.DirectoryInfo(Rs1)

        Dim dir As System.IO.DirectoryInfo = Nothing
        For Each dir In Directory.GetDirectories("*")
            If dir.Name.ToString.IndexOf("^") < 0 Then
                Dim Filer1 As String
                Filer1 = "d" & dir.Name.ToString & "^" & CStr(dir.LastWriteTime) & "^0^^"
                AryFile.Add(Filer1)
            End If
        Next
        ' Below the root, a parent entry is added whose fifth field holds Rs1. Because "a" sorts
        ' before "d" and "f", it always ends up at index 0, which is where the mouse handler reads
        ' the current path.
        If Rs1 <> "\" Then AryFile.Add("a..<Dir>^^^" & Rs1 & "^")

        Dim CurrentDirectory As New System.IO.DirectoryInfo(Rs1)
        Dim FiCen As System.IO.FileInfo = Nothing
        For Each FiCen In CurrentDirectory.GetFiles("*.*")
            If FiCen.Name.ToString.IndexOf("^") < 0 Then
                Dim Filer1 As String
                Filer1 = "f" & FiCen.Name.ToString & "^" & CStr(FiCen.LastWriteTime) & "^" & FiCen.Length.ToString & "^File^"
                AryFile.Add(Filer1)
            End If
        Next

        FiCen = Nothing
        CurrentDirectory = Nothing
        AryFile.Sort()
        ReDim LocalMarks(AryFile.Count - 1)
        DataLong = 0
        UpButtom = 0
        Countd1 = 0
        DataSeqNo = 0
        LineNOa1 = 1
        Bmp1 = Nothing
        Bmp1 = New Bitmap(448, 128)
        DrawLocalList()
        Call ShowWaitCursor1()
    End Function

    ''' <summary>
    ''' Builds LocalRows 0 to 5 from the records starting at Countd1. Each row is "B^" when
    ''' highlighted or "W^" otherwise, then the record, then a flag that is "S" only for a marked
    ''' file and "N" in every other case, so a marked directory is drawn like an unmarked one.
    ''' Drawing is delegated to DataDrawNo(0) on Bmp1, which is then shown in PictureBox3.
    ''' </summary>
    Private Sub DrawLocalList()

        Dim L8 As Integer
        Dim Tg3 As Graphics
        Dim Ri2 As Integer

        Dim rnd As New Random

        L8 = 0

        L8 = 0
        Do While True
            ' Clears rows 0 to 6 first, so rows past the end of the list stay blank.
            LocalRows(L8) = ""
            L8 = L8 + 1
            If L8 > 6 Then
                Exit Do
            End If
        Loop

        L8 = 0

        OverSeqGameNo = 1
        WideNO = 448
        SubWideNO = 128

        Dim FillerS0 As String
        Dim FillerS1 As String
        Dim FillerS2 As String
        Dim FillerS3 As String

        Dim FillerC1 As String
        Dim kki1 As Integer
        Dim CopyFillerC3 As String

        If AryFile.Count > 0 Then

            ' SettingScroll = 1 makes the ValueChanged handler ignore the value set here, so
            ' redrawing does not start another redraw.
            SettingScroll = 1
            VScrollBar1.Maximum = AryFile.Count - 1
            VScrollBar1.Value = Countd1
            SettingScroll = 0
            VScrollBar1.BringToFront()

            FillerC1 = CStr(AryFile.Item(Countd1))
            FillerS1 = FillerC1
            If LocalMarks(Countd1) = 1 Then
                If FillerS1.Substring(0, 1) = "f" Then
                    FillerS1 = FillerS1 & "S"
                Else
                    FillerS1 = FillerS1 & "N"
                End If
            Else
                FillerS1 = FillerS1 & "N"
            End If

            ' The highlighted row also sets FillerSeqNotext (the type and name up to and including
            ' the first caret) and EditFillerText (the full record).
            If UpButtom = 0 Then
                LocalRows(L8) = "B^" & FillerS1 & "^"
                FillerSeqNotext = Trim(FillerC1.Substring(0, FillerC1.IndexOf("^") + 1))
                EditFillerText = FillerC1
                ' The title counts from 1. For example, with Countd1 = 10 and 40 records, row 0
                ' highlighted shows ":11/40", and with UpButtom = 2 the loop below shows ":13/40".
                LocalRows(10) = LocalTitle & ":" & Countd1 + 1 & "/" & AryFile.Count
                CopyFillerC3 = Trim(FillerC1.Substring(0, FillerC1.IndexOf("^")))
            Else
                LocalRows(L8) = "W^" & FillerS1 & "^"

            End If

        Else
            ' With an empty list, the scroll bar is pinned to 0 and the title reads ":0/0".
            SettingScroll = 1
            VScrollBar1.Maximum = 0
            VScrollBar1.Value = Countd1
            SettingScroll = 0
            VScrollBar1.BringToFront()
            FillerC1 = ""
            LocalRows(L8) = ""
            FillerSeqNotext = ""
            EditFillerText = FillerC1
            LocalRows(10) = LocalTitle & ":0/" & AryFile.Count
        End If


        For L8 = 1 To 5
            ' Rows past the last record are skipped and keep the blank set by the clearing loop.
            If Countd1 + L8 < AryFile.Count Then

                FillerS0 = ""
                FillerS1 = ""
                FillerS2 = ""
                LocalRows(L8) = ""

                FillerC1 = CStr(AryFile.Item(Countd1 + L8))
                kki1 = FillerC1.IndexOf("^")
                CopyFillerC3 = Trim(FillerC1.Substring(0, FillerC1.IndexOf("^")))
                FillerS3 = Trim(FillerC1.Substring(0, FillerC1.IndexOf("^")))
                FillerS1 = FillerC1
                If LocalMarks(Countd1 + L8) = 1 Then
                    If FillerS1.Substring(0, 1) = "f" Then
                        FillerS1 = FillerS1 & "S"
                    Else
                        FillerS1 = FillerS1 & "N"
                    End If
                Else
                    FillerS1 = FillerS1 & "N"
                End If
                If L8 = UpButtom Then

                    LocalRows(L8) = "B^" & FillerS1 & "^"
                    FillerSeqNotext = Trim(FillerC1.Substring(0, FillerC1.IndexOf("^") + 1))
                    EditFillerText = FillerC1
                    LocalRows(10) = LocalTitle & ":" & Countd1 + 1 + UpButtom & "/" & AryFile.Count
                    CopyFillerC3 = Trim(FillerC1.Substring(0, FillerC1.IndexOf("^")))

                Else
                    LocalRows(L8) = "W^" & FillerS1 & "^"

                End If
            End If

        Next

        Upbot = 0
        Ri2 = 0
        L8 = 0
        DataDrawNo(L8) = New DataDraw1(L8)
        DataDrawNo(L8).setLocation(0)
        Tg3 = Graphics.FromImage(Bmp1)
        DataDrawNo(L8).draw(Tg3)
        PictureBox3.Image = Bmp1

        ' UpButtom1 keeps the highlight that was drawn, and the mouse handler passes it on as the
        ' previous row before the next redraw.
        UpButtom1 = UpButtom
        Tg3.Dispose()


        Return

    End Sub

    Private Sub PictureBox3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox3.MouseDown
        Dim RpX As Integer
        Dim Fpno4 As Integer
        Dim Fpno5 As Integer

        ' The row offset is Int((Y - 20) * 1.06 / 19). For example, Y = 80 gives 60 * 1.06 / 19 =
        ' 3.35, which is row 3, and Y = 10 floors to -1, which is clamped to row 0.
        RpX = e.Y - 20

        Fpno4 = Int((RpX) * 1.06 / 19)
        Fpno5 = Int(e.X * 1.06 / 448)

        If LineNOC1 = 1 Then GoTo loop3
        If Fpno5 < 0 Then GoTo Loop3
        If Fpno4 < 0 Then Fpno4 = 0
        If Fpno4 >= 6 Then Fpno4 = 5

        ' A click below the last record does nothing.
        If Countd1 + Fpno4 >= AryFile.Count Then GoTo loop3


        UpButtom = Fpno4


        ' Every accepted click toggles the clicked record's mark. For a directory or parent entry
        ' the mark is discarded right away, because OpenDir resets LocalMarks.
        If LocalMarks(Countd1 + UpButtom) = 0 Then
            LocalMarks(Countd1 + UpButtom) = 1
        Else
            LocalMarks(Countd1 + UpButtom) = 0
        End If


        Dim FillerC6 As String
        Dim AryDir1 As New ArrayList
        Dim Dir1 As String
        Dim lenF1 As Integer
        Dim FillerC1 As Byte()
        ' LocalRows still holds the row as drawn before this click, including its leading "B" or
        ' "W" field, so field 1 is the record's type letter and name.
        FillerC6 = LocalRows(Fpno4)

        lenF1 = System.Text.Encoding.UTF8.GetBytes(FillerC6).Length

        ReDim FillerC1(lenF1)
        FillerC1 = System.Text.Encoding.UTF8.GetBytes(FillerC6)

        Dim Pathget As String
        AryDir1 = SplitFields(FillerC1, 2)
        Dir1 = CStr(AryDir1.Item(1))

        ' For a directory, the new highlight is shown for 200 ms before the directory opens. The
        ' path is taken from the record at index 0: when that record is the parent entry, its
        ' stored path is joined with the name, otherwise the list is the root. For example,
        ' clicking "dLogs" inside "\Temp" opens "\Temp\Logs".
        If Dir1.Substring(0, 1) = "d" Then
            Hz1 = UpButtom1
            Hz2 = UpButtom
            LineNOa1 = 2
            DrawLocalList()
            PictureBox3.Refresh()
            Thread.Sleep(200)

            Pathget = CStr(AryFile.Item(0))
            FillerC6 = Pathget.Substring(0, 1)
            AryDir1 = New ArrayList
            lenF1 = System.Text.Encoding.UTF8.GetBytes(Pathget).Length

            ReDim FillerC1(lenF1)
            FillerC1 = System.Text.Encoding.UTF8.GetBytes(Pathget)
            AryDir1 = SplitFields(FillerC1, 2)

            If FillerC6 = "a" Then
                ' The path is index 3 here because a record read straight from AryFile has no
                ' leading B or W field. It is index 4 in the drawn row read below.
                Pathget = AryDir1.Item(3) & "\" & Dir1.Substring(1)
            Else
                Pathget = "\" & Dir1.Substring(1)


            End If

            Call OpenDir(Pathget)
        ElseIf Dir1.Substring(0, 1) = "a" Then
            Hz1 = UpButtom1
            Hz2 = UpButtom
            LineNOa1 = 2
            DrawLocalList()
            PictureBox3.Refresh()
            Thread.Sleep(200)
            Pathget = CStr(AryDir1.Item(4))
            ' Going up cuts the path at its last backslash, so "\Temp\Logs" gives "\Temp". For
            ' "\Temp" the backslash is at index 0, which gives the root.
            Fpno4 = Pathget.LastIndexOf("\")
            If Fpno4 = 0 Then
                Pathget = "\"
            Else
                Pathget = Pathget.Substring(0, Fpno4)
            End If
            Call OpenDir(Pathget)
        Else
            ' For a file, the only effect is a redraw showing the toggled mark and the new
            ' highlight.
            Hz1 = UpButtom1
            Hz2 = UpButtom
            LineNOa1 = 2
            DrawLocalList()

        End If
loop3:
    End Sub
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged

        ' Only a value set by the user scrolls the view. Countd1 follows the scroll bar while
        ' UpButtom stays unchanged, so the highlight keeps its row offset.
        If SettingScroll = 0 Then


            Countd1 = VScrollBar1.Value
            LineNOa1 = 1

            DrawLocalList()
        End If


    End Sub


    ''' <summary>
    ''' Keeps a most-recent-first list. For example, saving "a" into ",b,a,c," finds ",a," at index
    ''' 2, removes every copy of it to get ",b,c,", then prepends to give ",a,b,c,". Saving "b"
    ''' finds it at index 0 and leaves the file as it is. A new entry "d" gives ",d,b,a,c,". The
    ''' line read from the file is held in the form field Filler.
    ''' </summary>
    Public Function SavePickListEntry(ByVal ListFile As String, ByVal Entry As String)

        Dim Strt3 As String

        Strt3 = "," & Entry & ","

        Dim RsW As StreamWriter
        If File.Exists(ListFile.Replace("\", "/")) = False Then
            RsW = New StreamWriter(ListFile, False, System.Text.Encoding.UTF8)
            RsW.WriteLine(Strt3)
            RsW.Close()
        Else

            Dim Rs As StreamReader = New StreamReader(ListFile, System.Text.Encoding.UTF8)
            Filler = Rs.ReadLine.ToString()
            Rs.Close()

            Dim Dn1 As Integer
            Dn1 = Filler.IndexOf(Strt3)
            If Dn1 < 0 Then
                Filler = "," & Entry & Filler
                ' Past 1000 characters, the line is cut after the second-to-last comma. This drops
                ' only the last entry and keeps the trailing comma, so a single save removes at
                ' most one entry.
                If Filler.Length > 1000 Then
                    Dim RX1 As Integer
                    RX1 = Filler.LastIndexOf(",", Filler.Length - 2)
                    Filler = Filler.Substring(0, RX1 + 1)
                End If
                RsW = New StreamWriter(ListFile, False, System.Text.Encoding.UTF8)
                RsW.WriteLine(Filler)
                RsW.Close()
                GoTo Loop3
            End If
            If Dn1 > 0 Then
                Filler = Filler.Replace(Strt3, ",")
                Filler = "," & Entry & Filler
                RsW = New StreamWriter(ListFile, False, System.Text.Encoding.UTF8)
                RsW.WriteLine(Filler)
                RsW.Close()
                GoTo Loop3
            End If
        End If
Loop3:
    End Function
    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Dim L8 As Integer
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The ReDim also resizes the marks to the current record count before every record,
        ' directory or file, is marked.
        ReDim LocalMarks(AryFile.Count - 1)
        For L8 = 0 To AryFile.Count - 1
            LocalMarks(L8) = 1
        Next
        LineNOa1 = 1
        DrawLocalList()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        ' A fresh array clears every mark, and Countd1 and UpButtom keep the current view.
        ReDim LocalMarks(AryFile.Count - 1)
        LineNOa1 = 1
        DrawLocalList()

    End Sub
    ''' <summary>
    ''' Copies the host, port (TextBox2), user (TextBox3) and password (TextBox4) into the
    ''' connection fields, logs in, and appends one record per entry in the remote "*.*" listing to
    ''' AryFile1. If an exception occurs while listing, it shows the error and the server message,
    ''' closes the connection and returns 1.
    ''' </summary>
    Public Function ReadHost(ByVal Sno As Short) As Short

        Dim Strt1 As String
        Dim L8 As Integer
        Dim L9 As Integer

        Dim N1 As Int32
        Dim N2 As Int32
        Dim N3 As Int32

        Call ShowWaitCursor()

        If TextBox1.Text = "" Then
            m_sRemoteHost = "anonymous"

        Else
            m_sRemoteHost = TextBox1.Text
        End If
        m_sRemotePath = "."
        m_sRemoteUser = TextBox3.Text
        m_sRemotePassword = TextBox4.Text
        m_sMessageString = ""
        m_iRemotePort = CInt(TextBox2.Text)

        m_bLoggedIn = False


        If Login() = True Then
            Try
            Dim dirlist() As String = GetDirFileList("*.*")

            Dim FileD As String
            Dim FileC2 As String
            Dim FileC3 As String
            Dim FillerC4 As Byte()
            Dim AryDir2 As ArrayList
            Dim FillerS4 As String
            Dim FillerC7(13) As String
            For L8 = 0 To dirlist.Length - 1
                Strt1 = dirlist(L8).ToString
                If Strt1.Length > 5 Then

                    N2 = 0
                    N3 = 1
                    ' The first eight runs of spaces end the fixed columns of a Unix-style
                    ' listing line; whatever follows the eighth run is the name, so names with
                    ' inner spaces stay whole. A line with fewer runs, such as "total 12", is
                    ' no entry and is skipped.
                    For L9 = 0 To Strt1.Length - 1
                        FillerS4 = Strt1.Substring(L9, 1)
                        If FillerS4 = " " And N3 = 1 Then
                            N2 = N2 + 1
                            N3 = 0
                        ElseIf FillerS4 <> " " Then
                            N3 = 1
                        End If
                        If N2 = 8 Then
                            Exit For
                        End If
                    Next
                    If N2 < 8 Then Continue For

                    ' L9 now points at the space that began the eighth run, so the name is
                    ' everything after it. For example, in "drwxr-xr-x 2 user group 4096 Jan 5
                    ' 10:30 My Docs" that run follows "10:30", and the name is "My Docs".
                    FillerS4 = Trim(Strt1.Substring(L9 + 1))
                    Strt1 = Trim(Strt1.Substring(0, L9))
                    ' Collapsing the spaces to single ones turns each column into exactly one
                    ' caret field once the spaces become carets.
                    Do
                        Strt1 = Strt1.Replace("  ", " ")
                        N1 = Strt1.IndexOf("  ")
                    Loop While N1 >= 0

                    ' Names containing "^" are skipped, as in the local listing, because they
                    ' would add an extra field.
                    If FillerS4.IndexOf("^") < 0 Then
                        Strt1 = Strt1.Replace(" ", "^")

                        Strt1 = Strt1 & "^" & FillerS4
                        Strt1 = Strt1.Replace(vbCr, "")
                        Strt1 = Strt1 & "^"

                        N2 = System.Text.Encoding.UTF8.GetBytes(Strt1).Length
                        ReDim FillerC4(N2)
                        FillerC4 = System.Text.Encoding.UTF8.GetBytes(Strt1)
                        AryDir2 = SplitFields(FillerC4, 2)


                        ' Field 0 holds the permissions, whose first letter marks a directory.
                        ' Field 4 is the size, fields 5 and 6 are the month and day, field 7 is
                        ' either a time or a year, and field 8 is the name.
                        FileD = CStr(AryDir2.Item(0))
                        If FileD.Substring(0, 1) = "d" Then
                            FileD = "d"
                        Else
                            FileD = "f"
                        End If
                        FileC3 = CStr(AryDir2.Item(7))
                        ' A colon in field 7 means the listing shows a time instead of a year, so
                        ' the current year is assumed.
                        If FileC3.IndexOf(":") > 0 Then
                            FileC2 = AryDir2.Item(5) & "/" & AryDir2.Item(6) & "/" & Now.Year.ToString
                        Else
                            FileC2 = AryDir2.Item(5) & "/" & AryDir2.Item(6) & "/" & AryDir2.Item(7)
                        End If
                        Try
                            Tdate = CDate(FileC2)
                        Catch ex As Exception
                            ' A date string that cannot be parsed falls back to today's date, so
                            ' no entry is lost.
                            Tdate = Now.Date
                        End Try

                        ' The record has the same shape as a local one (type and name, time, size,
                        ' then a backslash field). AryFile1 is only appended to here and never
                        ' cleared.
                        FileC2 = FileD & AryDir2.Item(8) & "^" & Tdate.ToString & "^" & AryDir2.Item(4) & "^\" & "^"
                        AryFile1.Add(FileC2)
                    End If
                End If

            Next
                ' A completed listing jumps past the handler to restore the cursor and return 0.
                GoTo LoC1
            Catch ex As Exception
                Call ShowWaitCursor1()
                MessageBox.Show(ex.Message)
                MessageBox.Show("Message from FTP Server was:" & MessageString)
                CloseConnection()
                ReadHost = 1
                GoTo loop3
            End Try
        End If

LoC1:
        Call ShowWaitCursor1()
        ReadHost = 0
loop3:

    End Function
End Class
