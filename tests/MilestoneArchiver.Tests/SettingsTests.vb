''' <summary>
''' Drives the settings pages, Stages 2 to 4, through their controls and checks that each change is
''' written at once into slot 01's registry values and read back when the page is opened again.
''' OpenPage resets the registry and work folder, opens the form, can save project Alpha into slot
''' 01, then opens Stage 1 before the wanted page. Reopen repeats those two stage clicks on the live
''' form, so the page loads again from the registry. Controls are reached by name through Member,
''' and their properties are resolved at run time.
''' </summary>
Public Class SettingsTests
    Inherits FormTest

    ''' <summary>
    ''' Full key path for Registry.GetValue, which returns Nothing when the value or the key is
    ''' missing; the Null assertions rely on that.
    ''' </summary>
    Private ReadOnly Slot As String = RegSTR & "Slot : 01"

    ''' <summary>
    ''' Returns Object, so the callers' uses of .Text, .SelectedIndex and .Visible are late-bound
    ''' and resolved at run time.
    ''' </summary>
    Private Function Field(ByVal Name As String) As Object
        Return Member(Form, Name)
    End Function

    ''' <summary>
    ''' A new user's slot 01: Stage 1 opened and slot 01 chosen, then the given page.
    ''' </summary>
    Private Sub OpenPage(ByVal Label As String, ByVal Page As String, Optional ByVal Saved As Boolean = False)
        ' Reset comes before Open, so the form starts from an empty user registry and an empty
        ' work folder.
        Reset()
        Form = Open()
        ' Left False for the Stage 2 test, which fills in the project itself; True gives slot 01 a
        ' complete File project, so the later stages start available.
        If Saved Then SaveProject(Form, 1, "Alpha", "File", "None")
        OpenStage(Form.Stage1_LB, Form.Stage1_Panel)
        OpenStage(Field(Label), Field(Page))
    End Sub

    Private Sub Reopen(ByVal Label As Object, ByVal Page As String)
        ' Leaving through Stage 1 first makes the page load its controls from the registry again,
        ' instead of showing what was just typed.
        OpenStage(Form.Stage1_LB, Form.Stage1_Panel)
        OpenStage(Label, Field(Page))
    End Sub

    <Fact>
    Public Sub TheProjectSettingsPageSavesTheProjectAndShowsItAgain()
        OpenPage("Stage2_LB", "Stage2_Panel")
        ' Creates a folder under Work and returns its full path; CreateDirectory does nothing when
        ' the folder already exists.
        Dim Folders = Function(Name As String) Directory.CreateDirectory(Path.Combine(Work, Name)).FullName
        Dim Source As String = Path.Combine(Folders("source"), "report.txt")
        File.WriteAllText(Source, "report")
        Field("ProNameTXT").Text = "Report"
        Field("ProtypeDUD").SelectedIndex = 0
        Field("OrigDirTXT").Text = Source
        Field("ArchDirTXT").Text = Folders("archive")
        Field("SecDirTXT").Text = Folders("backup")
        ' No save step is taken, so each text change is stored at once: values 1, 2, 3, 4 and 11
        ' hold the name, the type, the original, the archive folder and the second folder. Index 0
        ' of the type box gives "File".
        Assert.Equal({"Report", "File", Source, Path.Combine(Work, "archive"), Path.Combine(Work, "backup")},
                     {"1", "2", "3", "4", "11"}.Select(Function(Name) Registry.GetValue(Slot, Name, Nothing)).ToArray())
        ' A name and an existing original are enough to make Stage 3 available.
        Assert.Equal(Form.AvailableStage_Clr, Form.Stage3_LB.ForeColor)
        ' Escape empties the second-folder box and deletes value 11 rather than storing an empty
        ' string, so GetValue then returns Nothing.
        Invoke(Form, "Control_KeyUp", Field("SecDirTXT"), New KeyEventArgs(Keys.Escape))
        Assert.Equal("", Field("SecDirTXT").Text)
        Assert.Null(Registry.GetValue(Slot, "11", Nothing))
        Reopen(Form.Stage2_LB, "Stage2_Panel")
        ' The missing value 11 comes back as an empty box.
        Assert.Equal({"Report", "File", Source, Path.Combine(Work, "archive"), ""},
                     {"ProNameTXT", "ProtypeDUD", "OrigDirTXT", "ArchDirTXT", "SecDirTXT"}.Select(Function(Name) CStr(Field(Name).Text)).ToArray())
    End Sub

    <Fact>
    Public Sub AnEmptyNameOrAMissingOriginalKeepsTheLaterStagesGrey()
        OpenPage("Stage2_LB", "Stage2_Panel", True)
        Assert.Equal(Form.AvailableStage_Clr, Form.Stage3_LB.ForeColor)
        ' A path that does not exist greys Stage 3 and clears entry 2 of Stage2_Validity; entry 0
        ' holds the name's flag.
        Field("OrigDirTXT").Text = Path.Combine(Work, "nowhere.txt")
        Assert.Equal(Color.DarkGray, Form.Stage3_LB.ForeColor)
        Assert.False(Field("Stage2_Validity")(2))
        Field("OrigDirTXT").Text = Path.Combine(Work, "Alpha", "source", "Alpha.txt")
        Assert.Equal(Form.AvailableStage_Clr, Form.Stage3_LB.ForeColor)
        ' An empty name greys Stages 3 and 4 and also removes the slot's default "[Occupied]"
        ' value.
        Field("ProNameTXT").Text = ""
        Assert.Equal(Color.DarkGray, Form.Stage3_LB.ForeColor)
        Assert.Equal(Color.DarkGray, Form.Stage4_LB.ForeColor)
        Assert.False(Field("Stage2_Validity")(0))
        Assert.Null(Registry.GetValue(Slot, "", Nothing))
    End Sub

    <Fact>
    Public Sub TheCompressionPageSavesMethodLevelAndPassword()
        OpenPage("Stage3_LB", "Stage3_Panel", True)
        Dim Password As TextBox = Field("EncrTXT")
        ' Index 2 is "Zip", as the check of value 5 shows; the form then resizes to a client
        ' height of 140.
        Field("ComSele").SelectedIndex = 2
        Assert.True(WaitFor(Function() Form.ClientSize.Height = 140))
        ' Index 4 of the level list is "Insane".
        Field("ComSett").SelectedIndex = 4
        ' The click toggles encryption: this first one enables the password box and sets value 9
        ' to "AES 256-bit", and the second one below disables it and sets "None".
        Invoke(Form, "Control_MouseClick", Field("EncSett"), Click())
        Assert.True(Password.Enabled)
        Password.Text = "secret"
        Assert.Equal({"Zip", "Insane", "AES 256-bit"}, {"5", "8", "9"}.Select(Function(Name) Registry.GetValue(Slot, Name, Nothing)).ToArray())
        ' Value 10 holds the password in a form other than plain text, yet "secret" shows again
        ' after Reopen.
        Assert.NotEqual("secret", Registry.GetValue(Slot, "10", Nothing))
        ' Holding Ctrl in the password box shows the text (PasswordChar 0), and releasing it
        ' restores the "x" mask.
        Invoke(Form, "Control_KeyDown", Password, New KeyEventArgs(Keys.ControlKey))
        Assert.Equal(ChrW(0), Password.PasswordChar)
        Invoke(Form, "Control_KeyUp", Password, New KeyEventArgs(Keys.ControlKey))
        Assert.Equal("x"c, Password.PasswordChar)
        Reopen(Form.Stage3_LB, "Stage3_Panel")
        Assert.Equal({"Zip", "Insane", "secret"}, {Field("ComSele").Text, Field("ComSett").Text, Password.Text})
        Invoke(Form, "Control_MouseClick", Field("EncSett"), Click())
        Assert.False(Password.Enabled)
        Assert.Equal("None", Registry.GetValue(Slot, "9", Nothing))
    End Sub

    <Fact>
    Public Sub ThePasswordTypedOnTheCompressionPageEncryptsTheArchive()
        OpenPage("Stage3_LB", "Stage3_Panel", True)
        Field("ComSele").SelectedIndex = 2
        Invoke(Form, "Control_MouseClick", Field("EncSett"), Click())
        Field("EncrTXT").Text = "secret"
        ' Create_Archive works from the slot's registry values alone, so the password typed on the
        ' page must already be stored; the first archive of the project is Alpha-1.zip.
        Form.Create_Archive("Slot : 01")
        ' The single entry must decrypt with the typed password and match the source file exactly.
        Assert.Equal(File.ReadAllText(Path.Combine(Work, "Alpha", "source", "Alpha.txt")), ReadAesBZip2(Path.Combine(Work, "Alpha", "archive", "Alpha-1.zip"), "secret"))
    End Sub

    <Fact>
    Public Sub TheAutoArchivePageSavesEachIntervalAndMarksTheSlot()
        OpenPage("Stage4_LB", "Stage4_Panel", True)
        ' The default value is removed first, so the check after the loop shows that choosing a
        ' schedule marks the slot occupied again.
        Registry.CurrentUser.OpenSubKey("Software\Pelronor\Milestone Archiver\Slot : 01", True).DeleteValue("")
        Dim Interval As DomainUpDown = Field("AuArcSLC")
        Dim Pickers As String() = {"MinuteInt", "HourInt", "TimeInt", "WeekInt", "MonthInt"}
        ' Each index from 1 to 5 must show exactly one picker, resize the form to 144 and let the
        ' page's animation timer stop before the checks.
        For Index As Integer = 1 To 5
            Interval.SelectedIndex = Index
            Dim Picker As String = Pickers(Index - 1)
            Assert.True(WaitFor(Function() Form.ClientSize.Height = 144 AndAlso Field(Picker).Visible AndAlso Not Form.Stage4_AutoArch_Timer.Enabled))
            Assert.Equal(1, Pickers.Count(Function(Other) Field(Other).Visible))
            Assert.Equal(Interval.Text, Registry.GetValue(Slot, "6", Nothing))
            ' The expected interval values follow the order of Pickers, so Index - 1 selects both
            ' the picker and its default.
            Assert.Equal({"15", "03", "12:00", "Sun 12:00", "15 12:00"}(Index - 1), Registry.GetValue(Slot, "7", Nothing))
        Next
        Assert.Equal("[Occupied]", Registry.GetValue(Slot, "", Nothing))
        ' Index 4 is "Weekly", as the check after Reopen shows; index 3 of the day picker stores
        ' "Wed 12:00" and keeps the time part.
        Interval.SelectedIndex = 4
        Assert.True(WaitFor(Function() Field("WeekInt").Visible AndAlso Not Form.Stage4_AutoArch_Timer.Enabled))
        Field("WeekInt").SelectedIndex = 3
        Assert.Equal("Wed 12:00", Registry.GetValue(Slot, "7", Nothing))
        Reopen(Form.Stage4_LB, "Stage4_Panel")
        Assert.Equal("Weekly", Interval.Text)
        Assert.Equal("Wed", Field("WeekInt").Text)
        ' Index 0 is "None": the form resizes to 108 and value 6 reads "None".
        Interval.SelectedIndex = 0
        Assert.True(WaitFor(Function() Form.ClientSize.Height = 108 AndAlso Not Form.Stage4_AutoArch_Timer.Enabled))
        Assert.Equal("None", Registry.GetValue(Slot, "6", Nothing))
    End Sub
End Class
