' Connect, browse, download, upload, delete, view and done, driven through the handlers against
' pyftpdlib on loopback.
<Collection("Program")>
Public Class TransferTests

    <Fact>
    Public Sub ConnectShowsTheListsAndSavesTheHost()
        ' Connect through MenuItem18 must show no message box and must switch to the list screen
        ' Panel2 with its menu MainMenu4.
        Using Server As New FtpServer(NewFolder("a.txt", "sub/")), Form = StartForm()
            LoginBoxes(Form, Server.Port, "user", "pass")
            Assert.Equal("", Click(Form.MenuItem18))
            Assert.True(Form.Panel2.Visible)
            Assert.False(Form.Panel1.Visible)
            Assert.Same(Form.MainMenu4, Form.Menu)
            ' Folders come ahead of files after Connect, so sub is row 0 of the two rows.
            Assert.Equal(2, Module1.AryFile1.Count)
            Assert.Equal(0, RowOf(Module1.AryFile1, "dsub"))
            ' RemoteRows(10) must begin with the host address followed by :1/2.
            Assert.StartsWith("127.0.0.1:1/2", Module1.RemoteRows(10))
            ' The saved address file may start with a byte-order mark, which is trimmed before
            ' checking that the host was written between commas.
            Assert.StartsWith(",127.0.0.1,", File.ReadAllText("Temp/ClientIPAddressData.txt").TrimStart(ChrW(&HFEFF)))
            ' MenuItem20 goes back from the lists to the login screen.
            Form.MenuItem20.PerformClick()
            Assert.True(Form.Panel1.Visible)
            Assert.False(Form.Panel2.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectFailsOnAWrongPasswordOrAnEmptyPort()
        Using Server As New FtpServer(NewFolder()), Form = StartForm()
            LoginBoxes(Form, Server.Port, "user", "wrong")
            ' A wrong password and an empty port both end in the same single Network connect fail
            ' box and keep the login screen.
            Assert.Equal("Network connect fail|", Click(Form.MenuItem18))
            Assert.True(Form.Panel1.Visible)
            Form.TextBox2.Text = ""
            Assert.Equal("Network connect fail|", Click(Form.MenuItem18))
            Assert.False(Form.Panel2.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ExpiredTrialDoesNotConnect()
        ' The trial started 30 days ago, past its 15 days, so Connect shows only expired.
        Using Server As New FtpServer(NewFolder()), Form = StartForm(Now.AddDays(-30).ToString("yyyyMMdd"))
            LoginBoxes(Form, Server.Port, "user", "pass")
            Assert.Equal("expired|", Click(Form.MenuItem18))
            Assert.False(Form.Panel2.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TapsOnFolderRowsBrowseBothLists()
        Using Server As New FtpServer(NewFolder("sub/", "sub/inner.txt")), Form = Connected(Server)
            ' Row 0 is sub, and tapping it enters the folder, where the parent entry takes row 0
            ' and inner.txt row 1. A second tap on row 0 goes back up, where the root has no
            ' parent entry and lists only sub.
            Tap(Form.PictureBox2, 0)
            Assert.Equal(1, RowOf(Module1.AryFile1, "finner.txt"))
            Tap(Form.PictureBox2, 0)
            Assert.Equal(0, RowOf(Module1.AryFile1, "dsub"))
            Assert.Equal(1, Module1.AryFile1.Count)

            Dim Local As String = NewFolder("inside/", "inside/local.txt")
            ' The local list that OpenDir fills keeps a parent entry at row 0, so row 1 is the
            ' folder inside, and tapping it lists local.txt at row 1.
            Form.OpenDir(Local)
            Tap(Form.PictureBox3, 1)
            Assert.Equal(1, RowOf(Module1.AryFile, "flocal.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub FilesOfTwoGigabytesOrMoreAreListed()
        Dim Big As String = NewFolder()
        Using Stream As New FileStream(Path.Combine(Big, "big.iso"), FileMode.Create)
            ' SetLength makes a file of 3 GiB, 3,221,225,472 bytes, more than the largest Int32
            ' (2,147,483,647); both the remote and the local list must still show it.
            Stream.SetLength(3L * 1024 * 1024 * 1024)
        End Using
        Using Server As New FtpServer(Big), Form = Connected(Server)
            Assert.Equal(0, RowOf(Module1.AryFile1, "fbig.iso"))
            Form.OpenDir(Big)
            Assert.Equal(1, RowOf(Module1.AryFile, "fbig.iso"))
        End Using
        ' The folder is removed afterwards to give back the disk space.
        Directory.Delete(Big, True)
    End Sub

    <Fact>
    Public Sub DownloadFetchesTheMarkedFilesIntoTheLocalFolder()
        Using Server As New FtpServer(NewFolder("one.txt", "two.txt", "three.txt")), Form = Connected(Server)
            Dim Local As String = NewFolder()
            Form.OpenDir(Local)
            ' Files list in name order, one, three, two, so taps on rows 0 and 2 mark one.txt and
            ' two.txt and leave three.txt out.
            Tap(Form.PictureBox2, 0)
            Tap(Form.PictureBox2, 2)
            Assert.Equal("Transfer successful|", Click(Form.MenuItem24))
            Assert.Equal(File.ReadAllBytes(Path.Combine(Server.Root, "one.txt")), File.ReadAllBytes(Path.Combine(Local, "one.txt")))
            Assert.Equal(File.ReadAllBytes(Path.Combine(Server.Root, "two.txt")), File.ReadAllBytes(Path.Combine(Local, "two.txt")))
            Assert.False(File.Exists(Path.Combine(Local, "three.txt")))
            ' The local list is read again after the transfer: parent entry, one.txt, two.txt.
            Assert.Equal(2, RowOf(Module1.AryFile, "ftwo.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub DownloadWithNothingMarkedSaysSo()
        Using Server As New FtpServer(NewFolder("one.txt")), Form = Connected(Server)
            Assert.Equal("File not found(Unseleted)|", Click(Form.MenuItem24))
        End Using
    End Sub

    <Fact>
    Public Sub UploadSendsTheMarkedLocalFileIntoTheRemoteFolder()
        Using Server As New FtpServer(NewFolder("sub/")), Form = Connected(Server)
            ' Tapping row 0 enters sub on the server, and local row 1 marks up.txt. Upload sends
            ' the file into the remote folder now shown, which is then listed again with up.txt
            ' after the parent entry.
            Tap(Form.PictureBox2, 0)
            Dim Local As String = NewFolder("up.txt")
            Form.OpenDir(Local)
            Tap(Form.PictureBox3, 1)
            Assert.Equal("Transfer successful|", Click(Form.MenuItem11))
            Assert.Equal("content of up.txt", File.ReadAllText(Path.Combine(Server.Root, "sub", "up.txt")))
            Assert.Equal(1, RowOf(Module1.AryFile1, "fup.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheMarkedFilesAndAReadOnlyServerRefuses()
        Using Server As New FtpServer(NewFolder("one.txt", "two.txt", "keep.txt")), Form = Connected(Server)
            Tap(Form.PictureBox2, 1)
            ' In name order keep, one, two, rows 1 and 2 are one.txt and two.txt; after the
            ' confirm box, only keep.txt is left on disk and in the list.
            Tap(Form.PictureBox2, 2)
            Assert.Equal("Do you want to Delete?|", Click(Form.MenuItem26))
            Assert.Equal(New String() {"keep.txt"}, Directory.GetFiles(Server.Root).Select(Function(f) Path.GetFileName(f)).ToArray())
            Assert.Equal(1, Module1.AryFile1.Count)
        End Using
        Using Server As New FtpServer(NewFolder("one.txt"), writable:=False), Form = Connected(Server)
            Tap(Form.PictureBox2, 0)
            ' A server started without -w refuses the delete, which shows as Access is denied
            ' after the confirm box.
            Assert.Equal("Do you want to Delete?|Access is denied|", Click(Form.MenuItem26))
            Assert.True(File.Exists(Path.Combine(Server.Root, "one.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub ViewShowsATextFileAndAPicture()
        Dim Local As String = NewFolder("note.txt")
        Using Picture As New Bitmap(4, 4)
            ' A 4 by 4 PNG gives the viewer a real image to load.
            Picture.Save(Path.Combine(Local, "pic.png"), Imaging.ImageFormat.Png)
        End Using
        Using Form = StartForm()
            Form.OpenDir(Local)
            ' Row 1 of the local list is note.txt, and MenuItem8 shows it as text in Panel5.
            ' MenuItem16 leaves the viewer, and row 2, pic.png, is then shown in PictureBox4.
            Tap(Form.PictureBox3, 1)
            Form.MenuItem8.PerformClick()
            Assert.True(Form.Panel5.Visible)
            Assert.Equal("content of note.txt", Form.TextBox6.Text)
            Form.MenuItem16.PerformClick()
            Tap(Form.PictureBox3, 2)
            Form.MenuItem8.PerformClick()
            Assert.True(Form.PictureBox4.Visible)
            Assert.NotNull(Form.PictureBox4.Image)
        End Using
    End Sub

End Class
