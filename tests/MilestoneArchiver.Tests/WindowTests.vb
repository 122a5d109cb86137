''' <summary>
''' Tests the window and its tray icon: showing and hiding from the menu and the icon, and closing
''' to the tray. It checks links and helper launches through the log files in the CoreSTR folder,
''' which Reset deletes. It also checks that Exit saves state for the next start, and how the stage
''' strip moves, fades and collapses. Menu items are looked up by name in MA_ContextMenu and clicked
''' with PerformClick, and changes driven by timers are awaited with WaitFor.
''' </summary>
Public Class WindowTests
    Inherits FormTest

    ''' <summary>
    ''' MenuItems are indexed by the item's name.
    ''' </summary>
    Private Function Item(ByVal Name As String) As MenuItem
        Return Form.MA_ContextMenu.MenuItems(Name)
    End Function

    Private Shared Function Logged(ByVal Log As String, ByVal Line As String) As Boolean
        ' False until the log file exists, so WaitFor can poll it safely before the helper has
        ' written anything.
        Return File.Exists(Helper & Log) AndAlso File.ReadAllLines(Helper & Log).Contains(Line)
    End Function

    <Fact>
    Public Sub ShowAndHideFromTheMenuAndTheIconAndClosingHidesToTheTray()
        Reset()
        ' Minimize 1 starts the program hidden.
        Registry.SetValue(RegSTR, "Minimize", 1)
        Form = Open()
        Assert.False(Form.Visible)
        Item("Item_Visibility").PerformClick()
        Assert.True(Form.Visible)
        Assert.Equal("Hide", Item("Item_Visibility").Text)
        ' Double-clicking the icon toggles the window as the menu item does; the item's text names
        ' the next action.
        Invoke(Form.MA_NotificationIcon, "OnDoubleClick", EventArgs.Empty)
        Assert.False(Form.Visible)
        Assert.Equal("Show", Item("Item_Visibility").Text)
        Invoke(Form.MA_NotificationIcon, "OnDoubleClick", EventArgs.Empty)
        Assert.True(Form.Visible)
        ' Close only hides the form to the tray; it is not disposed.
        Form.Close()
        Assert.False(Form.Visible)
        Assert.False(Form.IsDisposed)
        Assert.Equal("Show", Item("Item_Visibility").Text)
    End Sub

    <Fact>
    Public Sub TheLinksGoToTheSystemsOpener()
        Reset()
        Form = Open()
        For Each Link As String() In {New String() {"Item_Fb", "facebook"}, New String() {"Item_Tw", "twitter"}, New String() {"Item_Evrnetwork", "evrnetwork"}}
            Item(Link(0)).PerformClick()
            ' Awaited because the log line may appear after PerformClick returns.
            Assert.True(WaitFor(Function() Logged("commands.log", "xdg-open http://localhost/" & Link(1))))
        Next
    End Sub

    <Fact>
    Public Sub HelpCentreConfigurationAndLauncherGoThroughTheLauncher()
        Reset()
        Registry.SetValue(RegSTR, "Minimize", 1)
        Form = Open()
        ' Minimize 1 also keeps the form out of the taskbar.
        Assert.False(Form.ShowInTaskbar)
        Item("Item_HC").PerformClick()
        ' Help Centre runs the Launcher with Launch_HC and the program name, and brings the window
        ' up.
        Assert.True(Logged("Launcher.log", "Launch_HC Milestone Archiver"))
        Assert.True(Form.Visible)
        ' The Taskbar setting is read when Configuration is clicked, so ShowInTaskbar turns on.
        Registry.SetValue(RegSTR & "Config", "Taskbar", 1)
        Item("Item_Config").PerformClick()
        Assert.True(Logged("Launcher.log", "Launch_Config Milestone Archiver"))
        Assert.True(Form.ShowInTaskbar)
        Item("Item_Launcher").PerformClick()
        Assert.True(WaitFor(Function() Logged("Launcher.log", "Main ")))
    End Sub

    <Fact>
    Public Sub ExitSavesTheStateAndRemovesTheIcon()
        Reset()
        ' Minimize 2 with MinimizeVal 0 shows the window.
        Registry.SetValue(RegSTR, "Minimize", 2)
        Registry.SetValue(RegSTR, "MinimizeVal", 0)
        Form = Open()
        Item("Item_SusArchive").PerformClick()
        Form.Location = New Point(120, 80)
        ' Exit writes the suspend flag, MinimizeVal and the location under Intuition, then
        ' disposes the form; the next Open reads them back.
        Form.Item_Exit()
        Assert.True(Form.IsDisposed)
        Assert.Equal({1, 0, 120, 80}, {Registry.GetValue(RegSTR, "Suspend Auto-Archive", Nothing), Registry.GetValue(RegSTR, "MinimizeVal", Nothing),
                                       Registry.GetValue(RegSTR & "Intuition", "Location_X", Nothing), Registry.GetValue(RegSTR & "Intuition", "Location_Y", Nothing)})
        Form = Open()
        Assert.Equal(New Point(120, 80), Form.Location)
        Assert.True(Item("Item_SusArchive").Checked)
        Assert.False(Form.AutoArchive.Enabled)
    End Sub

    <Fact>
    Public Sub TheStageStripOpensPagesMovesWithTheArrowsFadesThemAndCollapses()
        Reset()
        Form = Open()
        SaveProject(Form, 1, "Alpha", "File", "None")
        ' The arrows fade in after start, so both are awaited.
        Assert.True(WaitFor(Function() Form.Nav_Right.Visible And Form.Nav_Left.Visible))
        OpenStage(Form.Stage1_LB, Form.Stage1_Panel)
        ' Clicks an arrow and waits for the stage animation to end.
        Dim Arrow = Sub(Button As Object)
                        Invoke(Button, "OnMouseClick", Click())
                        Assert.True(WaitFor(Function() Not Form.StageTimer.Enabled))
                    End Sub
        Arrow(Form.Nav_Right)
        Assert.True(Member(Form, "Stage2_Panel").Visible)
        Assert.Equal(Form.CurrentStage_Clr, Form.Stage2_LB.ForeColor)
        Arrow(Form.Nav_Right)
        Assert.True(Member(Form, "Stage3_Panel").Visible)
        Arrow(Form.Nav_Left)
        Assert.True(Member(Form, "Stage2_Panel").Visible)
        ' FadeStart_Hide fades out both arrows.
        Invoke(Form, "FadeStart_Hide", Form.Stage2_LB, EventArgs.Empty)
        Assert.True(WaitFor(Function() Not Form.Nav_Right.Visible And Not Form.Nav_Left.Visible))
        ' A right click on a stage label collapses the form to the bare strip, a client height of
        ' 36, and greys every label; the arrows return afterwards.
        Form.Stage_Transition(Form.Stage2_LB, Click(MouseButtons.Right))
        Assert.True(WaitFor(Function() Form.ClientSize.Height = 36))
        Assert.All({Form.Stage1_LB, Form.Stage2_LB, Form.Stage3_LB, Form.Stage4_LB}, Sub(Label) Assert.Equal(Color.DarkGray, Label.ForeColor))
        Assert.False(Member(Form, "Stage2_Panel").Visible)
        Assert.True(WaitFor(Function() Form.Nav_Right.Visible))
        ' A left click on a grey label before the collapse has ended opens Stage 1 again.
        OpenStage(Form.Stage1_LB, Form.Stage1_Panel)
        ' Starts a second collapse, which the next click comes before.
        Form.Stage_Transition(Form.Stage1_LB, Click(MouseButtons.Right))
        OpenStage(Form.Stage3_LB, Form.Stage1_Panel)
    End Sub
End Class
