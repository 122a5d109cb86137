''' <summary>
''' Tests Stage 1, where a saved slot is chosen and its summary shown, and its archives listed,
''' extracted and deleted. Projects are written into the registry with SaveProject and archived with
''' Create_Archive before Stage 1 opens, so the page works from files that already exist. Buttons
''' are pressed by calling their OnMouseClick through reflection. A left click on Extract first
''' opens the archive list, and the next one extracts; a right click leaves the list for the project
''' summary. A dialog that a press opens is answered by an OnDialog watcher set just before that
''' press.
''' </summary>
Public Class StageOneTests
    Inherits FormTest

    ''' <summary>
    ''' OnMouseClick is called by name on the control that Member finds; Which defaults to the left
    ''' button.
    ''' </summary>
    Private Sub Press(ByVal Button As String, Optional ByVal Which As MouseButtons = MouseButtons.Left)
        Invoke(Member(Form, Button), "OnMouseClick", Click(Which))
    End Sub

    ''' <summary>
    ''' Saves the projects (name, type, method), archives each the given number of times, then
    ''' opens Stage 1.
    ''' </summary>
    Private Sub OpenStageOne(ByVal Runs As Integer, ParamArray Projects() As String)
        Reset()
        Form = Open()
        ' Projects come as triples of name, type and method; i \ 3 + 1 turns indexes 0, 3, 6 and 9
        ' into slots 1 to 4.
        For i As Integer = 0 To Projects.Length - 1 Step 3
            SaveProject(Form, i \ 3 + 1, Projects(i), Projects(i + 1), Projects(i + 2))
            ' Each run adds one archive, so Runs = 2 leaves two archives per project.
            For Run As Integer = 1 To Runs
                Form.Create_Archive("Slot : 0" & (i \ 3 + 1))
            Next
        Next
        OpenStage(Form.Stage1_LB, Form.Stage1_Panel)
        ' The Stage 1 page sets a client height of 300.
        Assert.Equal(300, Form.ClientSize.Height)
    End Sub

    <Fact>
    Public Sub ChoosingASlotShowsItsSummaryAlsoWhenItHasArchives()
        ' Beta's method is None, and it is archived like the others.
        OpenStageOne(1, "Alpha", "File", "Zip", "Beta", "Folder", "None")
        Assert.Contains("Project Name: Alpha", Form.Select_SlotLB.Text)
        Assert.True(Member(Form, "ExtractBTN").Enabled)
        ' Choosing a slot sets CurrentSlot and rewrites the summary; for Beta, Delete stays
        ' enabled while Extract is disabled.
        Form.Select_Slot.SelectedIndex = 1
        Assert.Equal("Slot : 02", Form.CurrentSlot)
        Assert.Contains("Project Name: Beta", Form.Select_SlotLB.Text)
        Assert.Contains("Project Type: Folder", Form.Select_SlotLB.Text)
        ' The original directory in the summary begins with "..".
        Assert.Contains("Original Directory: ..", Form.Select_SlotLB.Text)
        Assert.True(Member(Form, "DeleteBTN").Enabled)
        Assert.False(Member(Form, "ExtractBTN").Enabled)
        ' Index 2 is an empty slot: the name line is blank and Delete is disabled.
        Form.Select_Slot.SelectedIndex = 2
        Assert.Contains("Project Name: " & vbNewLine, Form.Select_SlotLB.Text)
        Assert.False(Member(Form, "DeleteBTN").Enabled)
    End Sub

    <Fact>
    Public Sub ExtractListsTheArchivesOfBothFoldersAndShowsTheChosenOne()
        Reset()
        Form = Open()
        SaveProject(Form, 1, "Alpha", "File", "Zip", "secret")
        Form.Create_Archive("Slot : 01")
        ' The second archive is made while value 4 points at a folder that does not exist; the
        ' list below then has one Alpha-1.zip per folder, the second from backup.
        Registry.SetValue(RegSTR & "Slot : 01", "4", Path.Combine(Work, "Alpha", "gone"))
        Form.Create_Archive("Slot : 01")
        Registry.SetValue(RegSTR & "Slot : 01", "4", Path.Combine(Work, "Alpha", "archive"))
        OpenStage(Form.Stage1_LB, Form.Stage1_Panel)
        Press("ExtractBTN")
        Assert.True(Form.ExtractItems.Visible)
        ' Entries are listed by file name with a leading slash, the archive folder's first.
        Assert.Equal({"/Alpha-1.zip", "/Alpha-1.zip"}, Form.ExtractItems.Items.Cast(Of String).ToArray())
        Form.ExtractItems.SelectedIndex = 1
        Assert.Contains("Archive Name:      Alpha-1", Form.Select_SlotLB.Text)
        Assert.Contains(".../backup", Form.Select_SlotLB.Text)
        Assert.Contains("Zip Archive", Form.Select_SlotLB.Text)
        Invoke(Form.ExtractItems, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Assert.False(Form.ExtractItems.Visible)
        Assert.Contains("Project Name: Alpha", Form.Select_SlotLB.Text)
        ' A sparse file is enough for the size line: 2048 × 1024 × 1024 bytes, divided by 1024²,
        ' prints as "2,048.00MB". The Long product stays clear of Integer overflow.
        Using Big As FileStream = File.Create(Path.Combine(Work, "Alpha", "backup", "Alpha-2.bz2"))
            Big.SetLength(2048L * 1024 * 1024)
        End Using
        Press("ExtractBTN")
        Form.ExtractItems.SelectedIndex = Form.ExtractItems.Items.IndexOf("/Alpha-2.bz2")
        Assert.Contains("2,048.00MB", Form.Select_SlotLB.Text)
    End Sub

    <Fact>
    Public Sub ExtractWritesEachFormatIntoTheChosenFolder()
        ' One File project per method, each archived once, in slots 1 to 4.
        OpenStageOne(1, "Alpha", "File", "Zip", "Beta", "File", "BZip", "Gamma", "File", "GZip", "Delta", "File", "7Zip")
        Dim Home As String = Environment.GetEnvironmentVariable("HOME")
        For Slot As Integer = 0 To 3
            Dim Name As String = {"Alpha", "Beta", "Gamma", "Delta"}(Slot)
            Form.Select_Slot.SelectedIndex = Slot
            Press("ExtractBTN")
            ' The watcher is set between the two presses: the first opens the list, and the second
            ' opens the folder dialog, which ChooseFolder answers with HOME.
            OnDialog(Sub(Dialog) ChooseFolder(Dialog))
            Press("ExtractBTN")
            ' The zip yields the source's own name, Alpha.txt, while the other formats yield the
            ' archive name with .txt, such as Beta-1.txt.
            Dim Extracted As String = Path.Combine(Home, If(Slot = 0, "Alpha.txt", Name & "-1.txt"))
            Assert.Equal(File.ReadAllText(Path.Combine(Work, Name, "source", Name & ".txt")), File.ReadAllText(Extracted))
            ' The right click leaves the list before the next slot is chosen.
            Press("ExtractBTN", MouseButtons.Right)
        Next
        ' A zip that cannot be read is reported.
        File.WriteAllText(Path.Combine(Work, "Alpha", "archive", "Alpha-1.zip"), "not a zip")
        Form.Select_Slot.SelectedIndex = 0
        Press("ExtractBTN")
        Dim Shown As String = Nothing
        ' The message box opens only after a folder is chosen, so its watcher is set inside the
        ' folder dialog's answer; if no box appears, Shown stays Nothing.
        OnDialog(Sub(Dialog)
                     ChooseFolder(Dialog)
                     OnDialog(Sub(Box)
                                  Shown = Box.GetType().Name
                                  Box.Close()
                              End Sub)
                 End Sub)
        Press("ExtractBTN")
        Assert.Equal("MessageBoxForm", Shown)
    End Sub

    ''' <summary>
    ''' DotNetZip 1.16.0 cannot read back its own BZip2 entries under AES (it decrypts a block per
    ''' byte read), so only the password check is followed here: a wrong typed password.
    ''' </summary>
    <Fact>
    Public Sub AWrongTypedPasswordExtractsNothingAndAsksAgain()
        Reset()
        Form = Open()
        SaveProject(Form, 1, "Alpha", "File", "Zip", "secret")
        Form.Create_Archive("Slot : 01")
        ' Without value 10 the archive is still encrypted but the slot has no stored password, so
        ' Extract shows Stage1_EPassword.
        Registry.CurrentUser.OpenSubKey("Software\Pelronor\Milestone Archiver\Slot : 01", True).DeleteValue("10")
        OpenStage(Form.Stage1_LB, Form.Stage1_Panel)
        Dim Extracted As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "Alpha.txt")
        Press("ExtractBTN")
        Assert.True(Form.Stage1_EPassword.Visible)
        Form.Stage1_EPassword.Text = "wrong"
        OnDialog(Sub(Dialog) ChooseFolder(Dialog))
        ' A wrong password writes nothing to HOME, and the box is emptied and left open for
        ' another try.
        Press("ExtractBTN")
        Assert.False(File.Exists(Extracted))
        Assert.True(Form.Stage1_EPassword.Visible)
        Assert.Equal("", Form.Stage1_EPassword.Text)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheChosenArchiveThenTheWholeSlot()
        ' Two GZip archives of Alpha.
        OpenStageOne(2, "Alpha", "File", "GZip")
        Press("ExtractBTN")
        ' Index 1 of the list is the archive that is deleted below.
        Form.ExtractItems.SelectedIndex = 1
        ' The first press only arms the button, which shows in its Link state; the second press
        ' deletes the file.
        Press("DeleteBTN")
        Assert.Equal(2, Archives("Alpha").Length)
        Assert.True(Member(Form, "DeleteBTN").Link)
        Press("DeleteBTN")
        Assert.Equal({"Alpha-1.txt.gz"}, Archives("Alpha"))
        Assert.Contains("Archive Name:      Alpha-1", Form.Select_SlotLB.Text)
        ' Back on the summary, the next two presses act on the whole slot, and the archive left in
        ' the folder stays.
        Press("ExtractBTN", MouseButtons.Right)
        Assert.Contains("Project Name: Alpha", Form.Select_SlotLB.Text)
        Press("DeleteBTN")
        Press("DeleteBTN")
        ' Validate_Stage makes the slot's key again, empty.
        Assert.Equal(0, Registry.CurrentUser.OpenSubKey("Software\Pelronor\Milestone Archiver\Slot : 01").ValueCount)
        Assert.Contains("Project Name: " & vbNewLine, Form.Select_SlotLB.Text)
        Assert.Equal({"Alpha-1.txt.gz"}, Archives("Alpha"))
    End Sub
End Class
