''' <summary>
''' Checks start-up as Open runs it: the tray menu and the stage strip built by a normal start, a
''' message box when Cypher.dll in the CoreSTR folder is not an assembly, and the Minimize settings
''' that decide whether the window shows. Each case begins with Reset.
''' </summary>
Public Class StartTests
    Inherits FormTest

    <Fact>
    Public Sub StartPassesTheHelperCheckAndFillsTheTrayMenu()
        Reset()
        Form = Open()
        Dim Items = Form.MA_ContextMenu.MenuItems
        Assert.Equal({"Hide", "Suspend Auto-Archive", "Archive", "Selective Archive", "Help Centre", "Configuration", "Launcher", "Exit"},
                     {"Item_Visibility", "Item_SusArchive", "Item_Archive", "Item_SArchive", "Item_HC", "Item_Config", "Item_Launcher", "Item_Exit"}.Select(Function(Name) Items(Name).Text).ToArray())
        Assert.Equal(15, Items("Item_Archive").MenuItems.Count)
        Assert.True(Form.MA_NotificationIcon.Visible)
        Assert.True(Form.Visible)
        Assert.Equal({"Stage1_LB", "Stage2_LB", "Stage3_LB", "Stage4_LB"}, Form.Global_Panel.Controls.OfType(Of Label).Select(Function(Label) Label.Name).ToArray())
        Assert.Equal(2, Form.Global_Panel.Controls.Cast(Of Control).Count(Function(Arrow) Arrow.GetType().Name = "NavBTN"))
    End Sub

    <Fact>
    Public Sub AHelperThatDoesNotLoadIsReported()
        Reset()
        ' Copies the other files the check reads into a folder of their own and points CoreSTR at
        ' it, so only Cypher.dll fails.
        Dim Core As String = Path.Combine(Work, "core") & "/"
        Directory.CreateDirectory(Core & "Resources/Fonts")
        For Each Name As String In {"Launcher.exe", "7zW.dll", "Interop.IWshRuntimeLibrary.dll", "Resources/Fonts/eurosti.ttf"}
            File.Copy(Helper & Name, Core & Name)
        Next
        File.WriteAllText(Core & "Cypher.dll", "not an assembly")
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Pelronor", "CoreSTR", Core)
        Dim Shown As String = Nothing
        ' The watcher is set before Open because the box appears during the start-up check.
        OnDialog(Sub(Box)
                     Shown = Box.GetType().Name
                     Box.Close()
                 End Sub)
        Form = Open()
        Assert.Equal("MessageBoxForm", Shown)
    End Sub

    <Fact>
    Public Sub TheMinimizeSettingDecidesWhetherTheWindowShowsAtStart()
        ' Each row is Minimize, MinimizeVal and whether the window shows: 0 shows it, 1 hides it,
        ' and 2 hides it only when MinimizeVal is 1.
        For Each Setting As Integer() In {New Integer() {0, 1, 1}, New Integer() {1, 0, 0}, New Integer() {2, 0, 1}, New Integer() {2, 1, 0}}
            Reset()
            Registry.SetValue(RegSTR, "Minimize", Setting(0))
            Registry.SetValue(RegSTR, "MinimizeVal", Setting(1))
            Form = Open()
            Assert.Equal(Setting(2) = 1, Form.Visible)
            ' Dispose closes each form in the loop; Form is then cleared so the test's own Dispose
            ' does not close the last one again.
            Dispose()
        Next
        Form = Nothing
    End Sub
End Class
