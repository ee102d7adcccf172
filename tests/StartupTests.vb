''' <summary>
''' Checks what the form does at start and on its plain screens: the saved login line, the 15-day
''' trial kept in the registry, the saved address and user lists, the language menus and
''' registration, and the shared helpers MarshalPda, Memory and FillerReadSeqNo. Settings and list
''' files are written into a Temp folder under the working directory before StartForm, because the
''' form reads them while it loads. StartForm deletes the trial key first. A test without a start
''' date is therefore a first run, and a yyyyMMdd date some days back sets how old the trial is.
''' </summary>
<Collection("Program")>
Public Class StartupTests

    <Fact>
    Public Sub SettingsLineFillsTheLoginBoxesAndAFirstRunStartsTheTrial()
        Directory.CreateDirectory("Temp")
        ' Fields are separated by carets in the order host, port, user, password; a first run
        ' titles the form trial(15 Day).
        File.WriteAllText("Temp/DalderixFTPClentScreenset.txt", "ftp.test^2121^alice^secret^" & vbCrLf)
        Using Form = StartForm()
            Assert.Equal("ftp.test", Form.TextBox1.Text)
            Assert.Equal("2121", Form.TextBox2.Text)
            Assert.Equal("alice", Form.TextBox3.Text)
            Assert.Equal("secret", Form.TextBox4.Text)
            Assert.Equal("trial(15 Day)", Form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TrialStartedMoreThanFifteenDaysAgoHasExpired()
        ' 16 days is one more than the 15-day trial, so the title turns to expired.
        Using Form = StartForm(Now.AddDays(-16).ToString("yyyyMMdd"))
            Assert.Equal("expired", Form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PickListShowsSavedAddressesAndSubmitFillsTheBox()
        Directory.CreateDirectory("Temp")
        ' The empty pieces at both ends are dropped, leaving two addresses; the column header is
        ' IPAddress followed by that count, 2.
        File.WriteAllText("Temp/ClientIPAddressData.txt", ",first.test,second.test," & vbCrLf)
        Using Form = StartForm()
            Form.Button1.PerformClick()
            Assert.True(Form.ListView1.Visible)
            Assert.Equal("IPAddress2", Form.ListView1.Columns(0).Text)
            Form.ListView1.Items(1).Focused = True
            Form.ListView1.Items(1).Selected = True
            ' Submitting the second row copies second.test into the address box and hides the
            ' list.
            Form.MenuItem28.PerformClick()
            Assert.Equal("second.test", Form.TextBox1.Text)
            Assert.False(Form.ListView1.Visible)
            ' An empty list file is dropped, and the list shows empty.
            File.WriteAllText("Temp/ClientUserIDData.txt", "")
            Form.Button2.PerformClick()
            Assert.True(Form.ListView1.Visible)
            ' The empty user file gives no rows and the header UserID0.
            Assert.Equal("UserID0", Form.ListView1.Columns(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub FrenchPutsTheTranslatedWordsOnTheMainScreen()
        Using Form = StartForm()
            Form.MenuItem56.PerformClick()
            Assert.Equal("Terminé", Form.MenuItem1.Text)
            Assert.Equal("Connexion", Form.MenuItem18.Text)
            Assert.Equal("Adresse IP", Form.Label1.Text)
            Assert.True(Form.MenuItem56.Checked)
            ' Spanish (MenuItem59) and Portuguese (MenuItem60) under the Asian languages
            Form.MenuItem61.PerformClick()
            ' After MenuItem61 the Spanish item reads in Japanese; MenuItem62 and MenuItem63
            ' switch the names to the two Chinese forms.
            Assert.Equal("スペイン語", Form.MenuItem59.Text)
            Form.MenuItem62.PerformClick()
            Assert.Equal("西班牙文", Form.MenuItem59.Text)
            Form.MenuItem63.PerformClick()
            Assert.Equal("葡萄牙语", Form.MenuItem60.Text)
            ' MenuItem55 brings English back.
            Form.MenuItem55.PerformClick()
            Assert.Equal("Done", Form.MenuItem1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RegisterShowsTheDeviceIdAndRefusesWrongKeys()
        Dim MachineId As String = File.ReadAllText("/etc/machine-id").Trim.ToUpper
        Using Form = StartForm()
            Form.MenuItem21.PerformClick()
            Assert.True(Form.PanelP1.Visible)
            ' The device id shown is the upper-cased machine-id from character 10, eight
            ' characters long.
            Assert.Equal(MachineId.Substring(10, 8), Form.TextBox5.Text)
            Form.TextBox15.Text = "1234567890"
            ' A ten-digit key that does not match gives Register incorrect, and a key containing a
            ' letter gives Only numeric character; the title stays a trial either way.
            Assert.Equal("Register incorrect|", Click(Form.MenuItem9))
            Form.TextBox15.Text = "12345a7890"
            Assert.Equal("Only numeric character|", Click(Form.MenuItem9))
            Assert.StartsWith("trial", Form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub MarshalPdaCopiesAStringIntoTheLocalHeap()
        ' The string is copied into a block whose pointer must be non-zero and must read back the
        ' same text; the block is freed afterwards.
        Dim Block As IntPtr = MarshalPda.StringToHLocalUni("Pocket PC")
        Assert.NotEqual(IntPtr.Zero, Block)
        Assert.Equal("Pocket PC", Runtime.InteropServices.Marshal.PtrToStringUni(Block))
        MarshalPda.FreeHLocal(Block)
    End Sub

    <Fact>
    Public Sub MemorySelfTestReportsItsLastStage()
        Dim Line As String = ""
        ' TestProc writes the name of its last stage into the ByRef string.
        Memory.TestProc(Line)
        Assert.Equal("Freed successfully", Line)
    End Sub

    <Fact>
    Public Sub ReadSeqNoMatchesTheWholeKey()
        ' Only the #ID line carries the key. The expected 42 is one more than that line's five
        ' digits, 00041, and the 00007 of the #NO line must not be used.
        File.WriteAllText("SeqNo.txt", "#ID00041" & vbCrLf & "#NO00007" & vbCrLf)
        Assert.Equal("42", Module1.FillerReadSeqNo("SeqNo.txt", "#ID", 3, 5))
    End Sub

End Class
