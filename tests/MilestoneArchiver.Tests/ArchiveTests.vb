''' <summary>
''' Tests that drive the archiver's form directly and through its tray menu, then check the archive
''' folders, the tray icon's colour and the registry values the form writes. Each test starts with
''' Prepare, which resets the state, opens the form and saves three slots: Alpha (a
''' password-protected Zip of a file), Beta (a GZip of a file) and Gamma (an uncompressed folder).
''' Archive runs work on threads held in the form's private fields IND_Thread and SLC_Thread, and
''' the tests poll those fields to learn when a run has ended before they read the results.
''' StartProgram runs the built executable under mono with a command-line switch and kills it once
''' the expected archives exist.
''' </summary>
Public Class ArchiveTests
    Inherits FormTest

    ''' <summary>
    ''' CoreSTR is written to the machine-wide key before the form opens, so the new form can read
    ''' it at start; slots 1 to 3 are Alpha, Beta and Gamma in every test.
    ''' </summary>
    Private Sub Prepare(Optional ByVal CoreSTR As String = Nothing)
        Reset()
        If CoreSTR IsNot Nothing Then Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Pelronor", "CoreSTR", CoreSTR)
        Form = Open()
        SaveProject(Form, 1, "Alpha", "File", "Zip", "secret")
        SaveProject(Form, 2, "Beta", "File", "GZip")
        SaveProject(Form, 3, "Gamma", "Folder", "None")
    End Sub

    ''' <summary>
    ''' Returns true only once the field holds a thread and that thread has ended, so a wait cannot
    ''' succeed before a run has even started.
    ''' </summary>
    Private Function Idle(ByVal Field As String) As Boolean
        Dim Worker As Threading.Thread = Member(Form, Field)
        Return Worker IsNot Nothing AndAlso Not Worker.IsAlive
    End Function

    ''' <summary>
    ''' Samples one pixel of the tray icon: (60, 60, 60) is expected when no run is active and (178,
    ''' 34, 34) after a failed run.
    ''' </summary>
    Private Function IconColor() As Color
        Return Form.MA_NotificationIcon.Icon.ToBitmap().GetPixel(8, 8)
    End Function


    <Fact>
    Public Sub TheArchiveMenuNamesTheSlotsAndArchivesTheClickedOneUnderTheNextNumber()
        Prepare()
        ' The Archive submenu is filled by the menu's load handler, so the handler is called
        ' before the items are read.
        Form.MA_ContextMenu_Load(Form.MA_ContextMenu, EventArgs.Empty)
        Dim Slots = Form.MA_ContextMenu.MenuItems("Item_Archive").MenuItems
        ' Slot 4 holds no project, so its item shows the slot's own name and is disabled.
        Assert.Equal({"Alpha", "Beta", "Gamma", "Slot : 04"}, Slots.Cast(Of MenuItem).Take(4).Select(Function(Item) Item.Text).ToArray())
        Assert.False(Slots(3).Enabled)
        ' Two rounds over the three slots, each click waiting for its run to end, so every project
        ' gets sequence numbers 1 and 2 and the file names show each format: .zip, .txt.gz, and a
        ' plain folder for Gamma.
        For Run As Integer = 1 To 2
            For Slot As Integer = 0 To 2
                Slots(Slot).PerformClick()
                Assert.True(WaitFor(Function() Idle("IND_Thread")))
            Next
        Next
        Assert.Equal({"Alpha-1.zip", "Alpha-2.zip"}, Archives("Alpha"))
        Assert.Equal({"Beta-1.txt.gz", "Beta-2.txt.gz"}, Archives("Beta"))
        Assert.Equal({"Gamma-1", "Gamma-2"}, Archives("Gamma"))
        ' After both rounds the icon is back to its idle colour.
        Assert.Equal(Color.FromArgb(60, 60, 60), IconColor())
    End Sub

    ''' <summary>
    ''' Starts the program itself with a switch, waits for Done, then ends it.
    ''' </summary>
    Private Shared Sub StartProgram(ByVal Switch As String, ByVal Done As Func(Of Boolean))
        SaveRegistry()
        ' UseShellExecute is off so mono is started directly, with the executable's path quoted.
        Dim Program As Process = Process.Start(New ProcessStartInfo("mono", """" & Root & "/src/bin/Debug/net48/MilestoneArchiver.exe"" " & Switch) With {.UseShellExecute = False})
        Try
            Assert.True(WaitFor(Done, 60))
            ' A condition that is never true makes this a one-second pause, giving the program
            ' time to finish its writes before it is killed.
            WaitFor(Function() False, 1)
        Finally
            ' Killing in Finally ensures the program does not outlive the test, even when the wait
            ' times out.
            Program.Kill()
            Program.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub CommandLineSwitchesArchiveAtStart()
        Prepare()
        ' Slots 4 to 8 are empty: a title is looked for in every slot.
        SaveProject(Form, 9, "Eta", "File", "GZip")
        Registry.SetValue(RegSTR & "Config", "ArchRemember", "Slot : 01")
        ' Started in the tray: the window is never shown.
        Registry.SetValue(RegSTR, "Minimize", 1, RegistryValueKind.DWord)
        ' /indc_all archives each saved slot once; slots 1, 2, 3 and 9 make four archives.
        StartProgram("/indc_all", Function() Archives("Alpha").Length + Archives("Beta").Length + Archives("Gamma").Length + Archives("Eta").Length = 4)
        ' /indc_ETA archives only the project titled Eta, giving it a second archive.
        StartProgram("/indc_ETA", Function() Archives("Eta").Length = 2)
        ' /indc_slc archives the slots named in ArchRemember, here only slot 1, so Alpha gets its
        ' second archive.
        StartProgram("/indc_slc", Function() Archives("Alpha").Length = 2)
        Assert.Equal({"Alpha-1.zip", "Alpha-2.zip"}, Archives("Alpha"))
        Assert.Equal({"Beta-1.txt.gz"}, Archives("Beta"))
        Assert.Equal({"Gamma-1"}, Archives("Gamma"))
        Assert.Equal({"Eta-1.txt.gz", "Eta-2.txt.gz"}, Archives("Eta"))
    End Sub

    <Fact>
    Public Sub EachFormatReadsBackToTheOriginal()
        ' The helper folder is named without a closing separator.
        Prepare(Helper.TrimEnd("/"c))
        SaveProject(Form, 4, "Delta", "File", "BZip")
        SaveProject(Form, 5, "Epsilon", "File", "7Zip")
        SaveProject(Form, 6, "Zeta", "Folder", "Zip")
        For Slot As Integer = 1 To 6
            ' Create_Archive is called directly and the files are read right after it returns,
            ' with no wait for a thread.
            Form.Create_Archive("Slot : 0" & Slot)
        Next
        Dim Original = Function(Name As String) File.ReadAllText(Path.Combine(Work, Name, "source", Name & ".txt"))
        Dim Archive = Function(Name As String, Entry As String) Path.Combine(Work, Name, "archive", Entry)
        Using Zip = Ionic.Zip.ZipFile.Read(Archive("Alpha", "Alpha-1.zip"))
            Assert.Equal(Ionic.Zip.EncryptionAlgorithm.WinZipAes256, Zip(0).Encryption)
            ' A wrong password throws, which shows that the entry is encrypted.
            Assert.Throws(Of Ionic.Zip.BadPasswordException)(Sub() Zip(0).ExtractWithPassword(Work, "wrong"))
        End Using
        ' Read back with the right password, Alpha's entry matches its source text.
        Assert.Equal(Original("Alpha"), ReadAesBZip2(Archive("Alpha", "Alpha-1.zip"), "secret"))
        Using Reader As New StreamReader(New Ionic.Zlib.GZipStream(File.OpenRead(Archive("Beta", "Beta-1.txt.gz")), Ionic.Zlib.CompressionMode.Decompress))
            Assert.Equal(Original("Beta"), Reader.ReadToEnd())
        End Using
        Assert.Equal("Notes of Gamma", File.ReadAllText(Path.Combine(Archive("Gamma", "Gamma-1"), "notes.txt")))
        Using Reader As New StreamReader(New Ionic.BZip2.BZip2InputStream(File.OpenRead(Archive("Delta", "Delta-1.txt.bz2"))))
            Assert.Equal(Original("Delta"), Reader.ReadToEnd())
        End Using
        ' The 7Zip archive is read back through the form's own private SevenZip_DecompressFile,
        ' reached by reflection.
        Invoke(Form, "SevenZip_DecompressFile", Archive("Epsilon", "Epsilon-1.txt.7z"), Path.Combine(Work, "Epsilon.out"))
        Assert.Equal(Original("Epsilon"), File.ReadAllText(Path.Combine(Work, "Epsilon.out")))
        Using Zip = Ionic.Zip.ZipFile.Read(Archive("Zeta", "Zeta-1.zip"))
            ' A folder slot with Zip format stores entries under source/ with the BZip2 method.
            Assert.Equal(Ionic.Zip.CompressionMethod.BZip2, Zip("source/notes.txt").CompressionMethod)
            Zip.ExtractAll(Path.Combine(Work, "Zeta.out"))
        End Using
        Assert.Equal("Notes of Zeta", File.ReadAllText(Path.Combine(Work, "Zeta.out", "source", "notes.txt")))
    End Sub

    <Fact>
    Public Sub AMissingSourceFailsOnTheIconAndTheBackupFolderStandsInForAMissingArchiveFolder()
        Prepare()
        ' Without its only source file, Beta's run fails.
        File.Delete(Path.Combine(Work, "Beta", "source", "Beta.txt"))
        Form.IND_ArchiveMI("Slot : 02")
        ' While the failure is shown, the icon turns to (178, 34, 34).
        Assert.True(WaitFor(Function() IconColor() = Color.FromArgb(178, 34, 34)))
        ' Mono's tray is safe to change only on the thread of the message loop, this test's own.
        Assert.True(WaitFor(Function() Application.OpenForms.Cast(Of Form).Any(Function(Open) Open.Text = "Beta - Archive Failed" AndAlso Not Open.InvokeRequired)))
        Assert.True(WaitFor(Function() Idle("IND_Thread")))
        ' The failed run leaves no archive behind.
        Assert.Empty(Archives("Beta"))
        Assert.Equal(Color.FromArgb(60, 60, 60), IconColor())
        ' With Alpha's archive folder gone, the archive is written to its backup folder.
        Directory.Delete(Path.Combine(Work, "Alpha", "archive"))
        Form.IND_ArchiveMI("Slot : 01")
        Assert.True(WaitFor(Function() Idle("IND_Thread")))
        Assert.Equal({"Alpha-1.zip"}, Archives("Alpha", "backup"))
    End Sub

    <Fact>
    Public Sub SelectiveArchiveArchivesTheChosenProjectsAndShutsDownWhenAsked()
        Prepare()
        File.Delete(Path.Combine(Work, "Beta", "source", "Beta.txt"))
        OnDialog(Sub(Dialog)
                     ' The dialog lists each saved slot as "Slot : NN - Title"; Beta and Gamma are
                     ' checked.
                     Dim Projects As CheckedListBox = Controls(Dialog).OfType(Of CheckedListBox).First()
                     Assert.Equal({"Slot : 01 - Alpha", "Slot : 02 - Beta", "Slot : 03 - Gamma"}, Projects.Items.Cast(Of String).ToArray())
                     Projects.SetItemChecked(1, True)
                     Projects.SetItemChecked(2, True)
                     Controls(Dialog).OfType(Of Button).First(Function(Button) Button.Text = "Archive").PerformClick()
                 End Sub)
        Form.MA_ContextMenu.MenuItems("Item_SArchive").PerformClick()
        ' The choice is remembered as slot names joined by semicolons, the same value that
        ' /indc_slc reads.
        Assert.Equal("Slot : 02;Slot : 03", Registry.GetValue(RegSTR & "Config", "ArchRemember", ""))
        ' Beta's missing source keeps the run going for three seconds: the Shutdown item shows.
        Form.MA_ContextMenu_Load(Form.MA_ContextMenu, EventArgs.Empty)
        ' Index 1 of the rebuilt menu is the Shutdown item.
        Assert.Equal("Shutdown", Form.MA_ContextMenu.MenuItems(1).Text)
        Form.MA_ContextMenu.MenuItems(1).PerformClick()
        Assert.True(WaitFor(Function() Idle("SLC_Thread")))
        ' Gamma is archived; Alpha was left unchecked.
        Assert.Equal({"Gamma-1"}, Archives("Gamma"))
        Assert.Empty(Archives("Alpha"))
        Assert.True(WaitFor(Function() File.Exists(Helper & "commands.log")))
        Assert.Equal("shutdown -s -t 00", File.ReadAllText(Helper & "commands.log").Trim())
    End Sub

    <Fact>
    Public Sub SuspendAutoArchiveStopsTheTimerAndResumingArchivesADueSlotAtTheFirstTick()
        Prepare()
        ' Value 6 holds the schedule type and value 7 its amount: every minute for Beta.
        Registry.SetValue(RegSTR & "Slot : 02", "6", "Minute")
        Registry.SetValue(RegSTR & "Slot : 02", "7", "1")
        ' A 300 ms interval lets the timer tick several times within the one-second pause.
        Form.AutoArchive.Interval = 300
        Dim Item As MenuItem = Form.MA_ContextMenu.MenuItems("Item_SusArchive")
        Item.PerformClick()
        Assert.True(Item.Checked)
        Assert.Equal(1, Registry.GetValue(RegSTR, "Suspend Auto-Archive", 0))
        WaitFor(Function() False, 1)
        ' No tick archives anything while suspended.
        Assert.Empty(Archives("Beta"))
        Item.PerformClick()
        Assert.False(Item.Checked)
        Assert.Equal(0, Registry.GetValue(RegSTR, "Suspend Auto-Archive", 1))
        ' After resuming, Beta is archived at a tick without any further call; Alpha, with no
        ' schedule set here, is not.
        Assert.True(WaitFor(Function() Archives("Beta").Length = 1))
        Assert.Empty(Archives("Alpha"))
    End Sub

    <Fact>
    Public Sub TheScheduleDecidesWhichSlotsTheTimerArchives()
        Prepare()
        Dim Slot = Function(Number As Integer) RegSTR & "Slot : 0" & Number
        ' Slot 1 is due because it has no next-run value 7.5; slot 2's next run is three minutes
        ' away.
        Registry.SetValue(Slot(1), "6", "Minute") : Registry.SetValue(Slot(1), "7", "5")
        Registry.SetValue(Slot(2), "6", "Minute") : Registry.SetValue(Slot(2), "7", "5") : Registry.SetValue(Slot(2), "7.5", Now.AddMinutes(3).ToString())
        ' Slot 3 is daily at 08:30, slot 4 weekly on tomorrow's weekday, slot 5 monthly on today's
        ' date with its flag already set, and slot 6 hourly with its amount removed.
        Registry.SetValue(Slot(3), "6", "Daily") : Registry.SetValue(Slot(3), "7", "08:30")
        SaveProject(Form, 4, "Delta", "File", "GZip", Nothing, "Weekly", Now.AddDays(1).DayOfWeek.ToString().Substring(0, 3) & " 12:00")
        SaveProject(Form, 5, "Epsilon", "File", "GZip", Nothing, "Monthly", Format(Now.Day, "00") & " 00:00")
        Registry.SetValue(Slot(5), "7.5", "1")
        SaveProject(Form, 6, "Zeta", "File", "GZip", Nothing, "Hour")
        Registry.CurrentUser.OpenSubKey("Software\Pelronor\Milestone Archiver\Slot : 06", True).DeleteValue("7")
        ' The timer's handler is called directly, so the test does not wait for the interval.
        Form.AutoArchive_Tick(Form.AutoArchive, EventArgs.Empty)
        Assert.True(WaitFor(Function() Archives("Alpha").Length = 1 And Archives("Gamma").Length = 1))
        ' A one-second pause so that any late archive of another slot would show up.
        WaitFor(Function() False, 1)
        Assert.Empty(Archives("Beta"))
        Assert.Empty(Archives("Delta"))
        Assert.Empty(Archives("Epsilon"))
        Assert.Empty(Archives("Zeta"))
        ' After a minute-based run, the next run is stored five minutes ahead: with 5 set, it
        ' falls between now plus 4 and now plus 5 minutes.
        Assert.InRange(CDate(Registry.GetValue(Slot(1), "7.5", Nothing)), Now.AddMinutes(4), Now.AddMinutes(5))
        ' A daily run stores tomorrow at the set time, e.g. 08:30 gives tomorrow plus 8.5 hours.
        Assert.Equal(Today.AddDays(1).AddHours(8.5), CDate(Registry.GetValue(Slot(3), "7.5", Nothing)))
        Assert.Equal("1", Registry.GetValue(Slot(5), "7.5", Nothing))
        ' Once the day has come, a monthly slot runs once, then waits for the flag to clear.
        Registry.SetValue(Slot(5), "7.5", "0")
        Form.AutoArchive_Tick(Form.AutoArchive, EventArgs.Empty)
        Assert.True(WaitFor(Function() Archives("Epsilon").Length = 1))
        Assert.Equal("1", Registry.GetValue(Slot(5), "7.5", Nothing))
        Assert.Equal(1, Archives("Alpha").Length)
        ' The flag clears on any day but the slot's own, also when that is the 31st.
        Registry.SetValue(Slot(5), "7", "31 00:00")
        Form.AutoArchive_Tick(Form.AutoArchive, EventArgs.Empty)
        ' The flag stays "1" only when today is the 31st.
        Assert.Equal(If(Now.Day = 31, "1", "0"), Registry.GetValue(Slot(5), "7.5", Nothing))
        ' A new original picked on the Project Settings page lets a monthly slot run again.
        Registry.SetValue(Slot(1), "6", "Monthly") : Registry.SetValue(Slot(1), "7", Format(Now.Day, "00") & " 00:00") : Registry.SetValue(Slot(1), "7.5", "1")
        ' Slot 1 is now monthly for today with its flag set; stage 2 holds the Project Settings
        ' page.
        OpenStage(Form.Stage1_LB, Form.Stage1_Panel)
        OpenStage(Form.Stage2_LB, Member(Form, "Stage2_Panel"))
        OnDialog(Sub(Dialog)
                     ' The open dialog's editable box gets Beta's original path, read from value 3
                     ' of slot 2, and its Open button is clicked.
                     Controls(Dialog).OfType(Of ComboBox).First(Function(Box) Box.DropDownStyle = ComboBoxStyle.DropDown).Text = Registry.GetValue(Slot(2), "3", Nothing)
                     Controls(Dialog).OfType(Of Button).First(Function(Button) Button.Text.Replace("&", "") = "Open").PerformClick()
                 End Sub)
        ' Browse on OrigDirTXT shows the dialog that the handler above fills.
        Invoke(Form, "Browse", Member(Form, "OrigDirTXT"), EventArgs.Empty)
        Form.AutoArchive_Tick(Form.AutoArchive, EventArgs.Empty)
        Assert.True(WaitFor(Function() Archives("Alpha").Length = 2))
    End Sub

    <Fact>
    Public Sub SequenceNumbersTakeTheFirstFreeNumber()
        Prepare()
        Dim Folder As String = Path.Combine(Work, "Alpha", "archive")
        ' GetSequenceNo is private and is called by reflection with the slot, the archive folder
        ' and the title.
        Dim Number = Function() Invoke(Form, "GetSequenceNo", "Slot : 01", Folder, "Alpha")
        Assert.Equal("1", CStr(Number()))
        For Each Name As String In {"Alpha-1.zip", "Alpha-3.zip", "notes.txt"}
            File.WriteAllText(Path.Combine(Folder, Name), "")
        Next
        ' With Alpha-1.zip and Alpha-3.zip present and notes.txt not matching the pattern, the gap
        ' at 2 is taken.
        Assert.Equal("2", CStr(Number()))
        File.WriteAllText(Path.Combine(Folder, "Alpha-2.zip"), "")
        Assert.Equal("5", CStr(Number()))
        File.Move(Path.Combine(Folder, "notes.txt"), Path.Combine(Folder, "Alpha-5.zip"))
        Assert.Equal("6", CStr(Number()))
        Directory.CreateDirectory(Path.Combine(Work, "Gamma", "archive", "Gamma-1"))
        ' A folder named Gamma-1 counts as taken, as a file would.
        Assert.Equal("2", CStr(Invoke(Form, "GetSequenceNo", "Slot : 03", Path.Combine(Work, "Gamma", "archive"), "Gamma")))
        ' A file without an extension, in a folder with a dot in its name, is archived as Beta-N.gz.
        Registry.SetValue(RegSTR & "Slot : 02", "3", Path.Combine(Directory.CreateDirectory(Path.Combine(Work, "v1.0")).FullName, "notes"))
        For Each Name As String In {"Beta-1.gz", "Beta-2.gz"}
            File.WriteAllText(Path.Combine(Work, "Beta", "archive", Name), "")
        Next
        Assert.Equal("3", CStr(Invoke(Form, "GetSequenceNo", "Slot : 02", Path.Combine(Work, "Beta", "archive"), "Beta")))
    End Sub
End Class
