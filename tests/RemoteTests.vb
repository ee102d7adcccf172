' The remote lists against a real FTP server on loopback (pyftpdlib).
<Collection("Program")>
Public Class RemoteTests

    <Fact>
    Public Sub LoginListsTheServerAndAWrongPasswordKeepsTheServersReply()
        ' NewFolder turns names ending in a slash into folders, so the root holds a.txt and an
        ' empty folder sub.
        Using Server As New FtpServer(NewFolder("a.txt", "sub/")), Form = StartForm()
            LoginBoxes(Form, Server.Port, "user", "pass")
            ' The list is replaced by an empty one before each ReadHost, so the rows checked come
            ' only from that read.
            Module1.AryFile1 = New ArrayList
            Form.ReadHost(0)
            Assert.Equal(1S, Module1.UnixServer)
            ' Each record begins with f for a file or d for a folder, then the name and a caret,
            ' which is what RowOf matches; read straight through ReadHost, a.txt comes before sub.
            Assert.Equal(0, RowOf(Module1.AryFile1, "fa.txt"))
            Assert.Equal(1, RowOf(Module1.AryFile1, "dsub"))
            Form.TextBox4.Text = "wrong"
            Module1.AryFile1 = New ArrayList
            Form.ReadHost(0)
            ' A rejected login adds no rows, and MessageString keeps the server's own 530 reply
            ' text.
            Assert.Empty(Module1.AryFile1)
            Assert.Equal("530 Authentication failed.", Form.MessageString)
        End Using
    End Sub

    <Fact>
    Public Sub ListingsThatStartWithATotalLineAreRead()
        ' This server writes a total 1 line ahead of every listing; exactly two rows, a.txt and
        ' sub, show that the line is not taken as an entry.
        Using Server As New FtpServer(NewFolder("a.txt", "sub/", "sub/inner.txt"), totalLine:=True), Form = Connected(Server)
            Assert.Equal(2, Module1.AryFile1.Count)
            ' After Connect, folders come first, so row 0 is sub. The tap enters it without any
            ' message box, and its two rows are the parent entry and inner.txt.
            Assert.Equal("", Showing(Sub() Tap(Form.PictureBox2, 0)))
            Assert.Equal(2, Module1.AryFile1.Count)
            Assert.Equal(1, RowOf(Module1.AryFile1, "finner.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub ConnectShowsTheServersReplyWhenTheListIsRefused()
        ' The root is deleted once the server is up, so login still works but every listing is
        ' answered with 550.
        Dim Root As String = NewFolder()
        Using Server As New FtpServer(Root), Form = StartForm()
            Directory.Delete(Root)
            LoginBoxes(Form, Server.Port, "user", "pass")
            ' Three boxes are expected in order: the bare 550 reply, the same reply with a prefix,
            ' then the connect failure.
            Assert.Equal("550 No such file or directory.|Message from FTP Server was:550 No such file or directory.|Network connect fail|", Click(Form.MenuItem18))
        End Using
    End Sub

    <Fact>
    Public Sub ChangDirListsAFoldersFilesAndSubfoldersAsRecords()
        Using Server As New FtpServer(NewFolder("sub/", "sub/inner.txt", "sub/deeper/")), Form = StartForm()
            LoginBoxes(Form, Server.Port, "user", "pass")
            Module1.AryFile1 = New ArrayList
            Form.ReadHost(0)
            ' Sorting puts a.. first, then ddeeper, then finner.txt, because a, d and f order by
            ' character code; every record ends with the folder path \sub between carets.
            Form.ChangDir("\sub", "sub")
            Module1.AryFile1.Sort()
            Assert.StartsWith("a..^", Module1.AryFile1(0))
            Assert.EndsWith("^\sub^", Module1.AryFile1(0))
            Assert.Matches("^ddeeper\^[^^]*\^\d+\^\\sub\^$", Module1.AryFile1(1))
            ' 24 is the byte size of inner.txt: NewFolder writes "content of " (11 characters)
            ' followed by "sub/inner.txt" (13).
            Assert.Matches("^finner\.txt\^[^^]*\^24\^\\sub\^$", Module1.AryFile1(2))
        End Using
    End Sub

    <Fact>
    Public Sub RenameAndCreateDirectoryChangeTheServersFolder()
        Using Server As New FtpServer(NewFolder("a.txt", "sub/")), Form = StartForm()
            LoginBoxes(Form, Server.Port, "user", "pass")
            Assert.Equal("", Click(Form.MenuItem18))
            ' Folders list ahead of files after Connect, so row 1 is a.txt; MenuItem29 then opens
            ' the name panel filled with that name.
            Tap(Form.PictureBox2, 1)
            Form.MenuItem29.PerformClick()
            Assert.True(Form.Panel4.Visible)
            Assert.Equal("a.txt", Form.TextBox9.Text)
            Form.TextBox9.Text = "b.txt"
            ' MenuItem36 applies the name typed into TextBox9, here as a rename on the server, and
            ' the list is read again with b.txt where a.txt was.
            Assert.Equal("", Click(Form.MenuItem36))
            Assert.True(File.Exists(Path.Combine(Server.Root, "b.txt")))
            Assert.False(File.Exists(Path.Combine(Server.Root, "a.txt")))
            Assert.Equal(1, RowOf(Module1.AryFile1, "fb.txt"))

            ' The same confirm item creates a folder when MenuItem32 opened the panel, and the
            ' list screen is shown again afterwards.
            Form.MenuItem32.PerformClick()
            Form.TextBox9.Text = "made"
            Assert.Equal("", Click(Form.MenuItem36))
            Assert.True(Directory.Exists(Path.Combine(Server.Root, "made")))
            Assert.True(Form.Panel2.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub FolderCommandsOnAnEmptyRootKeepTheProgramRunning()
        Using Server As New FtpServer(NewFolder()), Form = Connected(Server)
            ' With no rows, the rename item opens no panel and the delete item only asks for
            ' confirmation; creating a folder still works, and the new folder becomes row 0.
            Assert.Empty(Module1.AryFile1)
            Form.MenuItem29.PerformClick()
            Assert.False(Form.Panel4.Visible)
            Assert.Equal("Do you want to Delete?|", Click(Form.MenuItem33))
            Form.MenuItem32.PerformClick()
            Form.TextBox9.Text = "made"
            Assert.Equal("", Click(Form.MenuItem36))
            Assert.True(Directory.Exists(Path.Combine(Server.Root, "made")))
            Assert.Equal(0, RowOf(Module1.AryFile1, "dmade"))
        End Using
    End Sub

    <Fact>
    Public Sub RefusedRemoveDirectorySetsRuner()
        ' writable:=False starts the server without -w, so removing a folder is refused.
        Using Server As New FtpServer(NewFolder("empty/"), writable:=False), Form = Connected(Server)
            Tap(Form.PictureBox2, 0)
            ' Inside the folder the only row is the parent entry, and the remove item then acts on
            ' the folder that is open.
            Assert.Equal(1, Module1.AryFile1.Count)
            Assert.Contains("Access is denied|", Click(Form.MenuItem33))
            ' A refused removal sets Module1.Refused to 1 and leaves the folder on disk.
            Assert.Equal(1S, Module1.Refused)
            Assert.True(Directory.Exists(Path.Combine(Server.Root, "empty")))
        End Using
    End Sub

    <Fact>
    Public Sub RemoveDirectoryUnderTheRootListsTheRootAgain()
        Using Server As New FtpServer(NewFolder("made/", "a.txt")), Form = Connected(Server)
            Tap(Form.PictureBox2, 0)
            Assert.Equal(1, Module1.AryFile1.Count)
            Assert.Equal("Do you want to Delete?|Transfer successful|", Click(Form.MenuItem33))
            Assert.False(Directory.Exists(Path.Combine(Server.Root, "made")))
            ' After made is removed, the root is listed again: no parent row, and a.txt is
            ' present.
            Assert.Equal(-1, RowOf(Module1.AryFile1, "a.."))
            Assert.NotEqual(-1, RowOf(Module1.AryFile1, "fa.txt"))
        End Using
    End Sub

End Class
