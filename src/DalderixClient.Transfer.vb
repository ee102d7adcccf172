Imports System.IO
Imports System.Text

Partial Public Class DalderixClient
    Inherits System.Windows.Forms.Form

#Region "Transfer"

    ''' <summary>
    ''' Connect: logs in with the login screen's boxes, saves them to the pick lists and shows the
    ''' remote and local lists. An expired trial does not connect.
    ''' </summary>
    Private Sub MenuItem18_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem18.Click
        ' NoReg is 2 only when start-up found the trial expired or its stored date unreadable.
        ' Trial mode (1) still reaches the login below.
        If NoReg = 2 Then
            Filler = Translate("expired", LanguageCode)
            MsgBox(Filler, , MsgTitle)
            Exit Sub
        End If
        Try
            ' A new list is assigned before ReadHost(0) runs, so no records from an earlier
            ' session are left in AryFile1.
            AryFile1 = New ArrayList
            ReadHost(0)
            If m_bLoggedIn = False Then
                ' A login that did not succeed is thrown into the same Catch as a network error,
                ' so both show "Network connect fail" and the pick lists below are not updated.
                Throw New IOException(MessageString)
            End If
        Catch ex As Exception
            ShowWaitCursor1()
            Filler = Translate("Network connect fail", LanguageCode)
            MsgBox(Filler, , MsgTitle)
            Exit Sub
        End Try

        ' These entries are saved only after a successful login. The port in TextBox2 is not
        ' saved.
        SavePickListEntry(OpenDataDirTemp & "\ClientIPAddressData.txt", TextBox1.Text)
        SavePickListEntry(OpenDataDirTemp & "\ClientUserIDData.txt", TextBox3.Text)
        SavePickListEntry(OpenDataDirTemp & "\ClientPasswordData.txt", TextBox4.Text)

        RemoteTitle = m_sRemoteHost
        LocalTitle = Translate("Local", LanguageCode)
        ' RemoteMarks is indexed by position in AryFile1, so it is sized after sorting, with one
        ' byte per record. MarkedFiles relies on the two staying in step. An empty list gives an
        ' empty mark array.
        AryFile1.Sort()
        ReDim RemoteMarks(AryFile1.Count - 1)
        CountdA1 = 0
        UpButtomA = 0
        Bmp2 = New Bitmap(448, 128)
        LineNOa1 = 1
        DrawRemoteList()
        ReadLocal()

        Panel1.Visible = False
        Panel2.Location = New Point(0, 0)
        Panel2.Visible = True
        MenuItem20.Text = Translate("Done", LanguageCode)
        MenuItem23.Text = Translate("Menu", LanguageCode)
        MenuItem24.Text = Translate("Download", LanguageCode)
        MenuItem12.Text = Translate("File", LanguageCode)
        MenuItem34.Text = Translate("All selected", LanguageCode)
        MenuItem35.Text = Translate("All unselected", LanguageCode)
        MenuItem11.Text = Translate("Upload", LanguageCode)
        MenuItem3.Text = Translate("All selected", LanguageCode)
        MenuItem5.Text = Translate("All unselected", LanguageCode)
        MenuItem8.Text = Translate("View image(>= 100K)", LanguageCode)
        MenuItem26.Text = Translate("Delete", LanguageCode)
        MenuItem29.Text = Translate("ReName", LanguageCode)
        MenuItem32.Text = Translate("Createdirectory", LanguageCode)
        MenuItem33.Text = Translate("RemoveDirectory", LanguageCode)
        ' The menu is swapped only after its items are relabelled in the current language.
        Me.Menu = MainMenu4
        ShowWaitCursor1()
    End Sub

    ''' <summary>
    ''' Download: every marked remote file goes into the current local folder LocalDir.
    ''' </summary>
    Private Sub MenuItem24_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem24.Click
        ShowWaitCursor()
        Try
            Refused = 0
            Dim Names As ArrayList = MarkedFiles(AryFile1, RemoteMarks)
            If Names.Count = 0 Then
                NothingMarked()
                Exit Sub
            End If
            For Each T1 As String In Names
                ' TrimEnd drops any trailing backslash so exactly one separates folder and name.
                ' False marks this as a download.
                TransferFile("RETR " & T1, LocalDir.TrimEnd("\"c) & "\" & T1, False)
            Next
            ' At the root "\" the local list is rebuilt with ReadLocal. Any other folder is
            ' reopened so the new files appear.
            If LocalDir = "\" Then
                ReadLocal()
            Else
                OpenDir(LocalDir)
            End If
            TransferDone()
        Catch ex As Exception
            ' An exception stops the loop, so later marked files are skipped. Refused 1 makes
            ' TransferDone report a failure.
            Refused = 1
            TransferDone()
        End Try
    End Sub

    ''' <summary>
    ''' Upload: every marked local file goes into the current remote folder, which is then listed
    ''' again.
    ''' </summary>
    Private Sub MenuItem11_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        Dim T3 As String
        ' The target folder is read once, before any upload, and the same folder is listed again
        ' afterwards.
        Dim Rt3 As String = RemoteDir()
        ShowWaitCursor()
        Try
            Refused = 0
            Dim Names As ArrayList = MarkedFiles(AryFile, LocalMarks)
            If Names.Count = 0 Then
                NothingMarked()
                Exit Sub
            End If
            For Each T1 As String In Names
                T3 = Rt3.TrimEnd("\"c) & "\" & T1
                ' Only the remote path has its backslashes turned into forward slashes. The local
                ' path keeps backslashes.
                If UnixServer = 1 Then
                    T3 = T3.Replace("\", "/")
                End If
                TransferFile("STOR " & T3, LocalDir.TrimEnd("\"c) & "\" & T1, True)
            Next
            ListRemote(Rt3)
            TransferDone()
        Catch ex As Exception
            Refused = 1
            TransferDone()
        End Try
    End Sub

    ''' <summary>
    ''' Delete: after a confirmation, every marked remote file is deleted and the folder listed
    ''' again.
    ''' </summary>
    Private Sub MenuItem26_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem26.Click
        Dim Rt3 As String = RemoteDir()
        ' Answering No returns before the wait cursor is shown, so no cursor needs restoring.
        If MsgBox(Translate("Do you want to Delete?", LanguageCode), MsgBoxStyle.YesNo, MsgTitle) = MsgBoxResult.No Then Exit Sub
        ShowWaitCursor()
        Try
            Refused = 0
            For Each T1 As String In MarkedFiles(AryFile1, RemoteMarks)
                DeleteFile(T1)
            Next
            ListRemote(Rt3)
            ShowWaitCursor1()
            ' Refused was reset to 0 above. A 1 here, set during the deletes or the listing, is
            ' reported as access denied, while an exception gives the connection message.
            If Refused = 1 Then
                Filler = Translate("Access is denied", LanguageCode)
                MsgBox(Filler, , MsgTitle)
            End If
        Catch ex As Exception
            ShowWaitCursor1()
            Filler = Translate("Network connect fail", LanguageCode)
            MsgBox(Filler, , MsgTitle)
        End Try
    End Sub

    ''' <summary>
    ''' The names of the marked files ("f" records) of a list, in list order.
    ''' </summary>
    Private Function MarkedFiles(ByVal Records As ArrayList, ByVal Marks() As Byte) As ArrayList
        Dim Names As New ArrayList
        For A As Int32 = 0 To Records.Count - 1
            Dim T1 As String = Records(A)
            ' Records starting with "f" are files. The "a" record for ".." and any other type are
            ' skipped. Marks needs an entry for each record. And evaluates both sides, so every
            ' record must be non-empty.
            If Marks(A) = 1 And T1.Substring(0, 1) = "f" Then
                ' The name lies between the type letter and the first "^". For example,
                ' "freport.txt^..." gives "report.txt".
                Names.Add(T1.Substring(1, T1.IndexOf("^") - 1))
            End If
        Next
        Return Names
    End Function

    Private Sub NothingMarked()
        ShowWaitCursor1()
        Filler = Translate("File not found", LanguageCode) & "(" & Translate("Unseleted", LanguageCode) & ")"
        MsgBox(Filler, , MsgTitle)
    End Sub

    ''' <summary>
    ''' The current remote folder: field 3 of the ".." record at AryFile1(0), or "\" at the root.
    ''' </summary>
    Private Function RemoteDir() As String
        If AryFile1.Count > 0 AndAlso CStr(AryFile1(0)).Substring(0, 1) = "a" Then
            ' SplitFields splits the record's UTF-8 bytes into caret-separated fields, and index 3
            ' is the fourth field.
            Return SplitFields(Encoding.UTF8.GetBytes(CStr(AryFile1(0))), 2)(3)
        End If
        ' An empty list, or a first record that is not "a", is taken as the root.
        Return "\"
    End Function

    Private Sub ListRemote(ByVal Rt3 As String)
        ChangDir(Rt3, "")
        AryFile1.Sort()
        ' The marks are cleared and resized because record positions change once the folder is
        ' listed again and sorted.
        ReDim RemoteMarks(AryFile1.Count - 1)
        DataLong = 0
        UpButtomA = 0
        CountdA1 = 0
        DataSeqNo = 0
        Bmp2 = New System.Drawing.Bitmap(448, 128)
        LineNOa1 = 1
        DrawRemoteList()
    End Sub

    Private Sub TransferDone()
        ShowWaitCursor1()
        ' Refused 1 gives the failure text. Any other value reports success.
        If Refused = 1 Then
            Filler = Translate("Network connect fail", LanguageCode)
        Else
            Filler = Translate("Transfer successful", LanguageCode)
        End If
        MsgBox(Filler, , MsgTitle)
    End Sub

#End Region

End Class
