' Holds the main form's shared state and the logic that steers its four-stage window: settings
' read from the registry, the tray icon and menu, timers, and the panels for each stage. The
' constructor restores the window position, builds the tray, loads settings and decides whether to
' show the form. StageTimer_Tick animates the form's height 4 pixels per tick to a target set by
' the current stage, then loads that stage. AutoArch and PaintBackground lay out and decorate the
' panel for whichever height is reached. Closing writes the suspend flag, visibility and position
' back to the registry. A stage label whose ForeColor equals CurrentStage_Clr marks the active
' stage for every method here.
Imports System.IO, System.Text.RegularExpressions, System.Drawing.Text, System.Drawing.Drawing2D, System.Globalization, System.Threading, Ionic.Zip, System.ComponentModel, System.Diagnostics, Microsoft.Win32, System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Reflection

Partial Public Class MilestoneArchiver
    Inherits Form

    ''' <summary>
    ''' Lays out the Stage 4 auto-archive controls for the form's current client height, then
    ''' repaints. When called with no sender, it is expected to run once the resize is finished.
    ''' </summary>
    Protected Friend Sub AutoArch(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        ' An error in any step moves on to the next, so a failing Load_Project call does not stop
        ' the layout or the repaint.
        On Error Resume Next
        ' An interval change (the event's sender) only starts the resize to its height; the timer's
        ' Tick runs the rest once it is there.
        If sender IsNot Nothing Then Stage4_AutoArch_Timer.Start() : Exit Sub
        ' 108 and 144 are the Stage 4 heights chosen in StageTimer_Tick: 108 when AutArch is
        ' "None", 144 otherwise. At any other height no control changes, but the panel is still
        ' repainted.
        If Me.ClientSize.Height = 108 Then
            AuArchLB.Height = 14
            ' The help text is cleared and hidden only when the selector is at index 0.
            If AuArcSLC.SelectedIndex = 0 Then
                With AuArchHP
                    .Text = Nothing
                    .Visible = False
                End With
            End If
        ElseIf Me.ClientSize.Height = 144 Then
            Call Load_Project(Stage4_LB, New EventArgs)
            AuArchLB.Height = 40
            ' Indexes 1 to 5 each show their own picker, and index 4 shows both a weekday list and
            ' a time picker. This method only turns pickers on and never hides them.
            With AuArcSLC
                If .SelectedIndex = 1 Then
                    With MinuteInt
                        .Enabled = True
                        .Visible = True
                    End With
                    AuArchHP.Text = "Set Auto-Archive interval to every (x) minute(s)."
                ElseIf .SelectedIndex = 2 Then
                    With HourInt
                        .Visible = True
                        .Enabled = True
                    End With
                    AuArchHP.Text = "Set Auto-Archive interval to every (x) hour(s)."
                ElseIf .SelectedIndex = 3 Then
                    With TimeInt
                        .Visible = True
                        .Enabled = True
                    End With
                    AuArchHP.Text = "Set Auto-Archive interval on specified time daily."
                ElseIf .SelectedIndex = 4 Then
                    With WeekInt
                        .Visible = True
                        .Enabled = True
                    End With
                    With TimeInt2
                        .Visible = True
                        .Enabled = True
                    End With
                    AuArchHP.Text = "Set Auto-Archive interval on specified date each week."
                ElseIf .SelectedIndex = 5 Then
                    With MonthInt
                        .Visible = True
                        .Enabled = True
                    End With
                    AuArchHP.Text = "Set interval to Auto-Archive on specified date each month."
                End If
            End With
        End If

        Stage4_Panel.Refresh()
        Call PaintBackground()
    End Sub

#Region "Operation"
    ''' <summary>
    ''' These flags and the D_ strings are filled by LoadRegKey. D_AA, D_CM and D_CL hold display
    ''' names, not the stored numbers.
    ''' </summary>
    Protected Friend NotifyTray_Boo, BrowseDbl_Boo, Taskbar_Boo, SLC_Shutdown_Boo As Boolean
    Protected Friend D_AA As String
    Protected Friend ArchRemember_STR As String
    Protected Friend ProjectSelector_STR As String
    Protected Friend D_CM As String
    Protected Friend D_CL As String
    ''' <summary>
    ''' Registry.GetValue returns the given default when the value is missing and Nothing when the
    ''' key is missing, so these paths fall back only in the first case.
    ''' </summary>
    Protected Friend InstallSTR As String = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Pelronor", "InstallSTR", "C:\Program Files\Pelronor\"))
    Protected Friend CoreSTR As String = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Pelronor", "CoreSTR", "C:\Program Files\Pelronor\Launcher\"))
    Protected Friend CurrentUSR As String = "Software\Pelronor\Milestone Archiver\"
    ''' <summary>
    ''' Field initializers run in declaration order, so CoreSTR and RegSTR must stay above FontSTR
    ''' and ConfigSTR, which are built from them.
    ''' </summary>
    Protected Friend FontSTR As String = CoreSTR & "\Resources\Fonts\"
    Protected Friend RegSTR As String = "HKEY_CURRENT_USER\Software\Pelronor\Milestone Archiver\"
    Protected Friend ConfigSTR As String = RegSTR & "Config"
    Protected Friend AASuspend_Boo As Boolean
    ''' <summary>
    ''' Ticks every 30 seconds while running. LoadRegKey starts or stops it from the stored suspend
    ''' flag.
    ''' </summary>
    Protected Friend WithEvents AutoArchive As New System.Windows.Forms.Timer With {.Interval = 30000}
    Protected Friend WithEvents AutoArchive_Background As BackgroundWorker = New BackgroundWorker
    Protected Friend WithEvents InduceArchive_Background As BackgroundWorker = New BackgroundWorker
#End Region

#Region "Background Operation"
    Protected Friend WithEvents MA_ContextMenu As New ContextMenu
    Protected Friend WithEvents MA_NotificationIcon As New NotifyIcon
    Protected Friend WithEvents MA_ToolTip As New ToolTip
    ''' <summary>
    ''' DefClose decides whether a user close really closes the form or only hides it. ShowUS is set
    ''' in the constructor from the Minimize setting.
    ''' </summary>
    Protected Friend DefClose As Boolean = False, ShowUS As Boolean = False
#End Region

#Region "Graphic Illustration"
    Protected Friend CollapseBoo As Boolean = False
    Protected Friend FadeControls As Integer = 0, FadeType As Integer = 0
    Protected Friend LoadAssembly As [Assembly] = Nothing
    ''' <summary>
    ''' Declares four slots each, indexes 0 to 3. The constructor fills ZipExt.
    ''' </summary>
    Protected Friend ZipExt(3), WebLNK(3) As String
    ''' <summary>
    ''' SLC starts as an empty array with upper bound -1.
    ''' </summary>
    Protected Friend SLC(-1), ArchFMT, SlotSeparator As String
#End Region

    Protected Friend CurrentStage_Clr As Color = Color.Gold
    Protected Friend AvailableStage_Clr As Color = Color.LightGoldenrodYellow
    Protected Friend InvalidCLR As Color = Color.FromArgb(255, 235, 235)

#Region "Threading"
    ''' <summary>
    ''' The thread is created with Create_Archive as its entry point but is not started here.
    ''' </summary>
    Protected Friend Archive_Thread As New Thread(AddressOf Me.Create_Archive)
    ''' <summary>
    ''' Drives the resize animation in StageTimer_Tick, which stops it when the target height is
    ''' reached.
    ''' </summary>
    Protected Friend WithEvents StageTimer As New System.Windows.Forms.Timer With {.Interval = 1}
    Protected Friend WithEvents FadeTimer As New System.Windows.Forms.Timer With {.Interval = 100}
#End Region
    Protected Friend Nav_Current As String = "Stage1_Panel"
    Protected Friend ExtractItems_List As New List(Of String)
    Protected Friend tempExtractItems_List As New List(Of String)
    ''' <summary>
    ''' A ready-made left single click at 0,0, for passing to handlers that expect mouse arguments.
    ''' </summary>
    Protected Friend EMU_MouseClick As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)

#Region "Declarations"
    ''' <summary>
    ''' The "Global" tag keeps this panel visible while StageTimer_Tick hides the other panels
    ''' during a collapse.
    ''' </summary>
    Protected Friend Global_Panel As New Panel With {.Tag = "Global"}
    ''' <summary>
    ''' Whichever of these labels has ForeColor CurrentStage_Clr is the active stage that
    ''' PaintBackground and StageTimer_Tick act on.
    ''' </summary>
    Protected Friend Stage1_LB, Stage2_LB, Stage3_LB, Stage4_LB As New MA.WebLabel
    ''' <summary>
    ''' Each stage has its own array of per-field flags: 2, 5, 3 and 7 entries for stages 1 to 4.
    ''' </summary>
    Protected Friend Stage1_Validity(1) As Boolean
    Protected Friend Stage1_Panel As New Panel
    Protected Friend Select_Slot, ExtractItems As New DomainUpDown
    Protected Friend Select_SlotLB As New Label
    Protected Friend Stage1_ExtractionPanel As New Panel
    Protected Friend Stage1_EPassword As New TextBox
    Protected Friend Stage1_EPasswordLB As New Label
    Protected Friend Stage2_Validity(4) As Boolean
    Protected Friend Stage2_Panel As New Panel
    Protected PrSetLB As New Label
    Protected ProNameTXT, OrigDirTXT, ArchDirTXT, SecDirTXT As New TextBox
    Protected FTPSetLB As New MA.WebLabel
    Protected ProtypeDUD As New DomainUpDown
    Protected Stage3_Validity(2) As Boolean
    Protected Stage3_Panel As New Panel
    Protected ComMeth, ExteCom, EncSett As New Label
    Protected ComSele, ComSett As New DomainUpDown
    Protected EncrTXT As New TextBox
    Protected Stage4_Validity(6) As Boolean
    Protected Stage4_Panel As New Panel
    Protected AuArchLB As New Label
    Protected AuArchHP As New Label
    Protected AuArcSLC As New DomainUpDown
    Protected WeekInt As New DomainUpDown
    Protected MinuteInt, HourInt, TimeInt, TimeInt2, MonthInt As New DateTimePicker
    Private WithEvents Stage3EC_Panel_Timer As New System.Windows.Forms.Timer() With {.Enabled = False, .Interval = 1}
    ''' <summary>
    ''' Started by AutoArch when it gets a sender. Its interval is 1 millisecond and it begins
    ''' disabled.
    ''' </summary>
    Protected Friend WithEvents Stage4_AutoArch_Timer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer() With {.Enabled = False, .Interval = 1}
#End Region

    Public Sub New()
        ' Location_X and Location_Y are written on close. If(…, 50) also covers a missing
        ' Intuition key, where GetValue gives Nothing instead of the default.
        MyBase.New() : InitializeComponent() : Me.Location = New Point(CInt(If(Registry.GetValue(RegSTR & "\Intuition", "Location_X", 50), 50)), CInt(If(Registry.GetValue(RegSTR & "\Intuition", "Location_Y", 50), 50)))

        AddHandler MA_NotificationIcon.MouseClick, AddressOf Control_MouseClick
        AddHandler MA_NotificationIcon.DoubleClick, AddressOf Visibility
        ' OnTray hands the archive threads' tray changes over through the form's handle, so it is
        ' made here, also for a window that is never shown.
        CreateHandle()

        ' LoadRegKey sets the suspend menu check only if Item_SusArchive already exists, so it
        ' runs after Load_Notification.
        Call Load_Notification()
        Call LoadRegKey()

        ' Minimize 0 always shows the window and 1 always starts hidden. Mode 2 reuses MinimizeVal
        ' saved on the last close, where 0 means the window was visible and so gives ShowUS True.
        If Registry.GetValue(RegSTR, "Minimize", 0) = 0 Then
            ShowUS = True
        ElseIf Registry.GetValue(RegSTR, "Minimize", 0) = 1 Then
            ShowUS = False
        ElseIf Registry.GetValue(RegSTR, "Minimize", 0) = 2 Then
            ShowUS = Not CBool(Registry.GetValue(RegSTR, "MinimizeVal", True))
        End If

        If ShowUS Then Call Visibility()

        ' The extensions follow the same order as D_CM values 1 to 4 in LoadRegKey: BZip, Zip,
        ' GZip, 7Zip.
        ZipExt(0) = ".bz2" : ZipExt(1) = ".zip" : ZipExt(2) = ".gz" : ZipExt(3) = ".7z"
        ' Separator text used between slot entries.
        SlotSeparator = ";"
    End Sub

    Protected Friend Sub MA_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' The empty branch lets Task Manager and Windows shutdown closes go straight to saving.
        ' Any other close is cancelled and only calls Visibility, unless DefClose is set.
        If e.CloseReason = CloseReason.TaskManagerClosing Or e.CloseReason = CloseReason.WindowsShutDown Then
        ElseIf Not DefClose Then
            e.Cancel = True
            Call Visibility()
            Exit Sub
        End If

        Dim i As Integer
        Dim Target As String
        Dim SlotNumber As Integer = 1
        Target = "Slot : 0" & SlotNumber

        ' Walks slots 1 to 9 under RegSTR. Slot keys are flagged by a default value of
        ' "[Occupied]".
        For i = 0 To 8
            If Registry.GetValue(RegSTR & Target, Nothing, Nothing) = "[Occupied]" Then
                If Registry.GetValue(RegSTR & Target, "6", Nothing) = "Minute" Or Registry.GetValue(RegSTR & Target, "6", Nothing) = "Hour" Then
                    Try
                    Catch ex As Exception
                    End Try
                End If
            End If

            SlotNumber += 1
            ' Numbers up to 9 get a leading zero, so 3 becomes "Slot : 03" while 10 becomes "Slot
            ' : 10".
            If SlotNumber <= 9 Then Target = "Slot : 0" & SlotNumber Else Target = "Slot : " & SlotNumber
        Next

        ' Saved as a DWord so that LoadRegKey's CBool read restores the same suspend state.
        If MA_ContextMenu.MenuItems.ContainsKey("Item_SusArchive") Then Registry.SetValue(RegSTR, "Suspend Auto-Archive", MA_ContextMenu.MenuItems("Item_SusArchive").Checked, RegistryValueKind.DWord)
        ' In mode 2, a visible window is stored as 0 and a hidden one as 1, which the constructor
        ' reads back when choosing ShowUS.
        If Registry.GetValue(RegSTR, "Minimize", 0) = 2 Then If Me.Visible Then Registry.SetValue(RegSTR, "MinimizeVal", 0, RegistryValueKind.DWord) Else Registry.SetValue(RegSTR, "MinimizeVal", 1, RegistryValueKind.DWord)
        Registry.SetValue(RegSTR & "\Intuition", "Location_X", Me.Location.X, RegistryValueKind.DWord) : Registry.SetValue(RegSTR & "\Intuition", "Location_Y", Me.Location.Y, RegistryValueKind.DWord)

        ' Disposing the icon removes it from the notification area when the form really closes.
        MA_NotificationIcon.Dispose()
    End Sub

#Region "Paint Background"
    ''' <summary>
    ''' Draws the separator line for the active stage directly onto its panel. Lines drawn with
    ''' CreateGraphics are lost on the next repaint, so PaintMe, AutoArch and StageTimer_Tick call
    ''' this again after changes.
    ''' </summary>
    Protected Friend Sub PaintBackground()
        On Error Resume Next

        Dim pen As New Pen(Brushes.DarkGray, 1.5) : Dim StartP, EndP As PointF

        If Stage1_LB.ForeColor = CurrentStage_Clr Then
            StartP = New PointF(86, 33) : EndP = New PointF(86, 191) : With Stage1_Panel.CreateGraphics : .DrawLine(pen, StartP, EndP) : .Dispose() : End With
        ElseIf Stage2_LB.ForeColor = CurrentStage_Clr Then
            StartP = New PointF(121, 24) : EndP = New PointF(121, 101) : With Stage2_Panel.CreateGraphics : .DrawLine(pen, StartP, EndP) : .Dispose() : End With
        ElseIf Stage3_LB.ForeColor = CurrentStage_Clr Then
            StartP = New PointF(50, 32) : EndP = New PointF(275, 32) : With Stage3_Panel.CreateGraphics : .DrawLine(pen, StartP, EndP) : .Dispose() : End With
        ElseIf Stage4_LB.ForeColor = CurrentStage_Clr Then
            ' The Stage 4 line moves from y 28 to y 54 in the taller 144 layout, where AutArch's
            ' label grows from 14 to 40 pixels high.
            If Me.ClientSize.Height = 108 Then
                StartP = New PointF(50, 28) : EndP = New PointF(269, 28) : With Stage4_Panel.CreateGraphics : .DrawLine(pen, StartP, EndP) : .Dispose() : End With
            ElseIf Me.ClientSize.Height = 144 Then
                StartP = New PointF(50, 54) : EndP = New PointF(269, 54) : With Stage4_Panel.CreateGraphics : .DrawLine(pen, StartP, EndP) : .Dispose() : End With
            End If
        End If

        pen.Dispose()
    End Sub
    Protected Friend Sub PaintMe(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        Call PaintBackground()
    End Sub
#End Region

#Region "Class"
    ''' <summary>
    ''' Reports whether any process with the given name exists.
    ''' </summary>
    Protected Friend Function ProcessesRunning(ByVal Processname As String) As Boolean
        Try
            ' No match gives an empty array, so the result is False. Any exception also reports
            ' False.
            Return Process.GetProcessesByName(Processname).Length <> 0
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Text Validation : Select_Slot"
    ''' <summary>
    ''' Draws a focus frame on Stage1_Panel around the focused input control that raised the event.
    ''' Events from unfocused controls or other control types do nothing.
    ''' </summary>
    Protected Friend Sub Slot_Select_Change(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf sender Is DomainUpDown Or TypeOf sender Is NumericUpDown Or TypeOf sender Is TextBox Or TypeOf sender Is MaskedTextBox Or TypeOf sender Is DateTimePicker Then
            Dim Control_Sender As Control = CType(sender, Control) : If Not Control_Sender.Focused Then Exit Sub
            Dim pen As Pen

            If sender Is ExtractItems Then Call Archive_Navigation(ExtractItems, New EventArgs)

            ' Clipping the control's region 2 pixels in on every side lets the frame drawn on the
            ' panel show around it. A 100×20 control keeps only a 96×16 area starting at 2,2.
            HideCaret(Nothing) : Control_Sender.Region = New Region(New Rectangle(2, 2, Control_Sender.Width - 4, Control_Sender.Height - 4)) : Control_Sender.Margin = New Padding(10, 0, 0, 0)

            ' The extraction list and password box use blue framing, and every other control uses
            ' gold.
            If Not sender Is ExtractItems And Not sender Is Stage1_EPassword Then
                pen = New Pen(Brushes.DarkGoldenrod, 2)
            Else
                pen = New Pen(Brushes.CadetBlue, 2)
            End If

            Dim Canvas As Graphics = Stage1_Panel.CreateGraphics
            Canvas.DrawRectangle(pen, New Rectangle(Control_Sender.Location + New Size(1, 1), Control_Sender.Size - New Size(2, 2)))

            If Not sender Is ExtractItems And Not sender Is Stage1_EPassword Then
                pen.Color = Color.Goldenrod
            Else
                pen.Color = Color.SkyBlue
            End If

            ' A 1-pixel lighter rectangle is drawn over the 2-pixel outer one, giving a two-tone
            ' edge.
            pen.Width = 1 : Canvas.DrawRectangle(pen, New Rectangle(Control_Sender.Location, Control_Sender.Size - New Size(2, 2)))
            pen.Dispose() : Canvas.Dispose()
        End If
    End Sub
#End Region

#Region "Hide Caret & Selection : Controls"
    Protected Friend Sub Hide_Caret(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next : HideCaret(IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' sender is late-bound, so any control with SelectionLength has its selection cleared. For
    ''' other senders, On Error Resume Next skips the failed assignment.
    ''' </summary>
    Protected Friend Sub Hide_Selection(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        With sender
            .SelectionLength = 0
        End With
    End Sub
#End Region

#Region "Load Registry Key"
    ''' <summary>
    ''' Reads the user's settings from HKCU into the fields and applies the suspend and taskbar
    ''' options.
    ''' </summary>
    Protected Friend Sub LoadRegKey()
        On Error Resume Next
        ' Creating the subkeys first means the GetValue calls below get their defaults rather than
        ' Nothing on a first run.
        Registry.CurrentUser.CreateSubKey(CurrentUSR & "\Config") : Registry.CurrentUser.CreateSubKey(CurrentUSR & "\Intuition")

        BrowseDbl_Boo = CBool(Registry.GetValue(ConfigSTR, "BrowseDC", 0))
        NotifyTray_Boo = CBool(Registry.GetValue(ConfigSTR, "NotifyTray", 0))

        AASuspend_Boo = CBool(Registry.GetValue(RegSTR, "Suspend Auto-Archive", 0))

        Taskbar_Boo = CBool(Registry.GetValue(ConfigSTR, "Taskbar", 0))
        SLC_Shutdown_Boo = CBool(Registry.GetValue(ConfigSTR, "SLC_Shutdown", 0))

        ' A stored number outside the listed cases leaves the field at its previous value.
        Select Case Registry.GetValue(ConfigSTR, "D_AA", 0)
            Case 0 : D_AA = "None"
            Case 1 : D_AA = "Minute"
            Case 2 : D_AA = "Hour"
            Case 3 : D_AA = "Daily"
            Case 4 : D_AA = "Weekly"
            Case 5 : D_AA = "Monthly"
        End Select

        Select Case Registry.GetValue(ConfigSTR, "D_CM", 0)
            Case 0 : D_CM = "None"
            Case 1 : D_CM = "BZip"
            Case 2 : D_CM = "Zip"
            Case 3 : D_CM = "GZip"
            Case 4 : D_CM = "7Zip"
        End Select

        ' The compression level is read only when a method is set, and defaults to 2, which gives
        ' "Medium".
        If D_CM = "None" Then
            D_CL = "None"
        Else
            Select Case Registry.GetValue(ConfigSTR, "D_CL", 2)
                Case 0 : D_CL = "Very Low"
                Case 1 : D_CL = "Low"
                Case 2 : D_CL = "Medium"
                Case 3 : D_CL = "High"
                Case 4 : D_CL = "Insane"
            End Select
        End If

        If AASuspend_Boo Then
            AutoArchive.Stop()
        Else
            AutoArchive.Start()
        End If
        If MA_ContextMenu.MenuItems.ContainsKey("Item_SusArchive") Then MA_ContextMenu.MenuItems("Item_SusArchive").Checked = AASuspend_Boo

        Me.ShowInTaskbar = Taskbar_Boo
    End Sub
#End Region

    ''' <summary>
    ''' For stage 2, clears the flag for the given control. The flag index is its position in
    ''' Stage2_Panel.Controls minus one, so the control at position 1 maps to flag 0.
    ''' </summary>
    Private Function IsValid(ByVal Control As Control) As Boolean
        If Nav_Current = "Stage1_Panel" Then
        ElseIf Nav_Current = "Stage2_Panel" Then
            Stage2_Validity(Stage2_Panel.Controls.IndexOf(Control) - 1) = False
        End If
    End Function

    ''' <summary>
    ''' Animates the form height in two phases. While CollapseBoo is set, it hides the non-Global
    ''' panels and shrinks the form until the client height is 36. Then it clears the flag and keeps
    ''' running into the expand phase.
    ''' </summary>
    Private Sub StageTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles StageTimer.Tick
        If CollapseBoo Then
            For Each ctrl As Object In Me.Controls
                If TypeOf ctrl Is Panel AndAlso (ctrl.Tag = "Global" = False And ctrl.Visible = True) Then
                    ctrl.Visible = False : ctrl.Enabled = False
                End If
            Next

            If Stage1_LB.ForeColor = CurrentStage_Clr Then
            ElseIf Stage2_LB.ForeColor = CurrentStage_Clr Then
            ElseIf Stage3_LB.ForeColor = CurrentStage_Clr Then
            ElseIf Stage4_LB.ForeColor = CurrentStage_Clr Then
            End If

            ' Shrinking stops only on an exact match, so each tick changes the height by 4 pixels.
            If Not Me.ClientSize.Height = 36 Then
                Me.Height = Me.Height - 4
            Else
                CollapseBoo = False
            End If
        Else
            Me.ActiveControl = Nothing
            ' The current slot is reloaded from the registry on every expand tick, before the
            ' target height is chosen.
            Call LoadProject_Reg(CurrentSlot, False)

            If Stage1_LB.ForeColor = CurrentStage_Clr Then
                ' When the target height is reached, the timer stops and that stage's loader runs.
                ' From 36 to stage 2's 196 takes (196−36)/4 = 40 ticks.
                If Me.ClientSize.Height = 300 Then
                    StageTimer.Stop() : Call Load_StageI() : Exit Sub
                Else
                    Me.Height = Me.Height + 4
                End If
            ElseIf Stage2_LB.ForeColor = CurrentStage_Clr Then
                If Me.ClientSize.Height = 196 Then
                    StageTimer.Stop() : Call Load_StageII() : Exit Sub
                Else
                    Me.Height = Me.Height + 4
                End If
            ElseIf Stage3_LB.ForeColor = CurrentStage_Clr Then
                Dim Cap As Integer
                ' Zip and GZip need 140 pixels. No method, BZip and 7Zip use 104.
                If ComType = Nothing OrElse ComType.ToLower = "none" OrElse ComType.ToLower = "bzip" OrElse ComType.ToLower = "7zip" Then Cap = 104 Else Cap = 140

                If Me.ClientSize.Height = Cap Then
                    StageTimer.Stop() : Load_StageIII() : Exit Sub
                Else
                    Me.Height = Me.Height + 4
                End If
            ElseIf Stage4_LB.ForeColor = CurrentStage_Clr Then
                Dim Cap As Integer
                If AutArch = "None" Then Cap = 108 Else Cap = 144

                If Me.ClientSize.Height = Cap Then
                    StageTimer.Stop() : Load_StageIV() : Exit Sub
                Else
                    Me.Height = Me.Height + 4
                End If
            End If
        End If
        Call PaintBackground()
    End Sub

    ''' <summary>
    ''' Shows or hides the Stage 3 extra-settings controls, then starts Stage3EC_Panel_Timer.
    ''' Passing False hides and disables all four controls.
    ''' </summary>
    Private Sub Stage3EC_Panel(ByVal Toggle As Boolean, Optional ByVal disableEncryption As Boolean = False)
        On Error Resume Next

        If Toggle = False Then
            ComSett.Visible = Toggle : ExteCom.Visible = Toggle : EncSett.Visible = Toggle : EncrTXT.Visible = Toggle

            ComSett.Enabled = Toggle : ExteCom.Enabled = Toggle : EncSett.Enabled = Toggle : EncrTXT.Enabled = Toggle
        Else
            If Toggle = True Then
                ComSett.Enabled = Toggle : ExteCom.Enabled = Toggle

                ' With encryption allowed, the slot's value "9" decides the state: "none" disables
                ' the password box, and the tooltip then offers to enable encryption.
                If disableEncryption = False Then
                    EncSett.Enabled = Toggle

                    ComEncrypt = Registry.GetValue(RegSTR & "\" & CurrentSlot, "9", Nothing)
                    If ComEncrypt.ToLower = "none" Then
                        EncrTXT.Enabled = False : MA_ToolTip.SetToolTip(EncSett, "Enable Encryption")
                    Else
                        EncrTXT.Enabled = True : MA_ToolTip.SetToolTip(EncSett, "Disable Encryption")
                    End If
                Else
                    EncSett.Enabled = False : EncrTXT.Enabled = False
                End If

                ' The controls become visible only after their enabled states are set.
                ComSett.Visible = Toggle : ExteCom.Visible = Toggle : EncSett.Visible = Toggle : EncrTXT.Visible = Toggle
            End If
        End If

        Stage3EC_Panel_Timer.Start()
    End Sub
End Class
