' Drives the tray icon and its context menu for the form, and reloads saved project settings into
' the stage panels. Load_Notification builds the menu once and wires each item to a handler. Each
' time the menu pops up, MA_ContextMenu_Load rereads registry settings and empties the Archive
' submenu. Load_ContextMenu then rebuilds that submenu as fifteen slot entries, plus a Shutdown
' toggle while SLC_Thread is alive. Visibility switches the form between hidden-in-tray and shown,
' keeping the first item's caption in step. Help and configuration are reached by reflection into
' Launcher.exe under CoreSTR, while the launcher itself is started as a separate process.
Imports Microsoft.Win32
Imports System.Reflection
Partial Public Class MilestoneArchiver
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs Validate_Leave on every control in the panel named by Stage except the sender. Any
    ''' error is swallowed, such as Stage naming no panel or the named control not being a Panel,
    ''' and nothing is validated.
    ''' </summary>
    Private Sub LeaveAllbutSender(ByVal sender As Object,
                                  ByVal Stage As String)
        Try
            For Each opt As Object In DirectCast(Controls(Stage), Panel).Controls
                If Not opt Is sender Then
                    ' A fresh EventArgs is passed because Validate_Leave is called here outside a
                    ' real Leave event.
                    Validate_Leave(opt, New System.EventArgs)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

#Region "Context Menu Controls"

    ''' <summary>
    ''' The sender picks the stage to refill: Stage2_LB restores the project fields, Stage3_LB the
    ''' compression settings and Stage4_LB the auto-archive schedule. Any other sender only reloads
    ''' the slot.
    ''' </summary>
    Protected Friend Sub Load_Project(ByVal sender As Object,
                                      ByVal e As EventArgs)
        ' Any runtime error jumps to EH at the end, so controls set before the error keep their
        ' new values and the rest are left as they were.
        On Error GoTo EH
        ' Fills ProName, ProType, the directories and the compression fields for CurrentSlot
        ' before they are copied into controls below.
        LoadProject_Reg(CurrentSlot, False)
        Dim SlotPath As String = RegSTR & CurrentSlot
        Dim ACType,
            SLC_Time As Object
        If sender Is Stage2_LB Then
            With ProNameTXT
                .Text = ProName
                ' Clearing Region makes the control use its full rectangle again, whatever region
                ' was set on it before.
                .Region = Nothing
            End With
            With ProtypeDUD
                ' A ProType other than File or Folder leaves the selection unchanged.
                If ProType = "File" Then
                    .SelectedIndex = 0
                ElseIf ProType = "Folder" Then
                    .SelectedIndex = 1
                End If
                .Region = Nothing
            End With
            With OrigDirTXT
                .Text = OrigDir
                .Region = Nothing
            End With
            With ArchDirTXT
                .Text = ArchDir
                .Region = Nothing
            End With
            With SecDirTXT
                .Text = SecArchDir
                .Region = Nothing
            End With
        ElseIf sender Is Stage3_LB Then
            With ComSele
                ' The match ignores case, so a stored 7Zip selects index 4. An unknown type keeps
                ' the current selection.
                Select Case ComType.ToLower
                    Case "none"
                        .SelectedIndex = 0
                    Case "bzip"
                        .SelectedIndex = 1
                    Case "zip"
                        .SelectedIndex = 2
                    Case "gzip"
                        .SelectedIndex = 3
                    Case "7zip"
                        .SelectedIndex = 4
                End Select
                .Region = Nothing
            End With
            ' Level and password are only restored for index 2 (zip) or 3 (gzip). For every other
            ' choice Stage3EC_Panel is called with two False arguments instead.
            If ComSele.SelectedIndex = 2 _
            Or ComSele.SelectedIndex = 3 Then
                With ComSett
                    Select Case ComLevel.ToLower
                        Case "very low"
                            .SelectedIndex = 0
                        Case "low"
                            .SelectedIndex = 1
                        Case "medium"
                            .SelectedIndex = 2
                        Case "high"
                            .SelectedIndex = 3
                        Case "insane"
                            .SelectedIndex = 4
                    End Select
                    .Region = Nothing
                End With
                With EncrTXT
                    ' A missing password clears any text left in the box.
                    If Not ComPassword Is Nothing Then
                        .Text = ComPassword
                    Else
                        .Text = Nothing
                    End If
                    .Region = Nothing
                End With
            Else
                Stage3EC_Panel(False, False)
            End If
        ElseIf sender Is Stage4_LB Then
            ' The schedule type is read from the slot key's value named 6 and its time from the
            ' value named 7. Both come back as Nothing when absent.
            ACType = Registry.GetValue(SlotPath,
                                              6, Nothing)
            SLC_Time = Registry.GetValue(SlotPath,
                                             7, Nothing)
            ' A missing type is treated the same as None and selects the first schedule entry.
            If ACType = "None" _
            Or ACType = Nothing Then
                With AuArcSLC
                    .SelectedIndex = 0
                    .Region = Nothing
                End With
            ElseIf ACType = "Minute" Then
                With AuArcSLC
                    .SelectedIndex = 1
                    .Region = Nothing
                End With
                ' The stored minute is slotted into the minutes field. For example, 20 becomes
                ' 1900-01-01 00:20:00. Anything that does not parse falls back to 15 minutes.
                If IsNothing(SLC_Time) = False Then
                    With MinuteInt
                        If IsDate("1900-01-01 00:" & SLC_Time & ":00") = True Then
                            .Value = Date.Parse("1900-01-01 00:" & SLC_Time & ":00")
                        Else
                            .Value = Date.Parse("1900-01-01 00:15:00")
                        End If
                    End With
                Else
                    MinuteInt.Value = Date.Parse("1900-01-01 00:15:00")
                End If
                MinuteInt.Region = Nothing
            ElseIf ACType = "Hour" Then
                With AuArcSLC
                    .SelectedIndex = 2
                    .Region = Nothing
                End With
                If IsNothing(SLC_Time) = False Then
                    With HourInt
                        ' The stored hour fills the hours field. For example, 5 becomes 1900-01-01
                        ' 5:00:00. Unparseable or missing values fall back to 05:00.
                        If IsDate("1900-01-01 " & SLC_Time & ":00:00") = True Then
                            .Value = Date.Parse("1900-01-01 " & SLC_Time & ":00:00")
                        Else
                            .Value = Date.Parse("1900-01-01 05:00:00")
                        End If
                    End With
                Else
                    HourInt.Value = Date.Parse("1900-01-01 05:00:00")
                End If
                HourInt.Region = Nothing
            ElseIf ACType = "Daily" Then
                AuArcSLC.SelectedIndex = 3
                With TimeInt
                    ' The stored value is read as hours and minutes. For example, 14:30 becomes
                    ' 1900-01-01 14:30:00. A value that does not parse gives noon.
                    If IsDate("1900-01-01 " & SLC_Time & ":00") = True Then
                        .Value = Date.Parse("1900-01-01 " & SLC_Time & ":00")
                    Else
                        .Value = Date.Parse("1900-01-01 12:00:00")
                    End If
                    .Region = Nothing
                End With
            ElseIf ACType = "Weekly" Then
                AuArcSLC.SelectedIndex = 4
                ' A weekly value must be exactly nine characters: three letters for the day, a
                ' space and HH:mm. For example, Wed 08:30 selects index 3, and Remove(0, 4) leaves
                ' 08:30 for the time picker.
                If IsNothing(SLC_Time) = False _
                AndAlso SLC_Time.Length = 9 Then
                    If SLC_Time.ToString.ToLower.StartsWith("sun") Then
                        WeekInt.SelectedIndex = 0
                    ElseIf SLC_Time.ToString.ToLower.StartsWith("mon") Then
                        WeekInt.SelectedIndex = 1
                    ElseIf SLC_Time.ToString.ToLower.StartsWith("tue") Then
                        WeekInt.SelectedIndex = 2
                    ElseIf SLC_Time.ToString.ToLower.StartsWith("wed") Then
                        WeekInt.SelectedIndex = 3
                    ElseIf SLC_Time.ToString.ToLower.StartsWith("thu") Then
                        WeekInt.SelectedIndex = 4
                    ElseIf SLC_Time.ToString.ToLower.StartsWith("fri") Then
                        WeekInt.SelectedIndex = 5
                    ElseIf SLC_Time.ToString.ToLower.StartsWith("sat") Then
                        WeekInt.SelectedIndex = 6
                    Else
                        ' An unrecognised day prefix falls back to Sunday but still tries to parse
                        ' the time.
                        WeekInt.SelectedIndex = 0
                    End If
                    With TimeInt2
                        If IsDate("1900-01-01 " & SLC_Time.ToString.Remove(0, 4) & ":00") = True Then
                            .Value = Date.Parse("1900-01-01 " & SLC_Time.ToString.Remove(0, 4) & ":00")
                        Else
                            .Value = Date.Parse("1900-01-01 12:00:00")
                        End If
                    End With
                Else
                    ' A missing or malformed value is reset to Sunday noon in the controls.
                    WeekInt.SelectedIndex = 0
                    TimeInt2.Value = Date.Parse("1900-01-01 12:00:00")
                    ' Writes that default back to value 7 so later reads see a well-formed weekly
                    ' value.
                    Registry.SetValue(RegSTR & CurrentSlot,
                                      7,
                                      "Sun 12:00")
                End If
                WeekInt.Region = Nothing
                TimeInt2.Region = Nothing
            ElseIf ACType = "Monthly" Then
                With AuArcSLC
                    .SelectedIndex = 5
                    .Region = Nothing
                End With
                If IsNothing(SLC_Time) = False Then
                    With MonthInt
                        ' The day and time are appended after the month. For example, a stored 20
                        ' 08:00 becomes 1900-01-20 08:00:00. Otherwise the default is the 15th at
                        ' noon.
                        If IsDate("1900-01-" & SLC_Time & ":00") = True Then
                            .Value = Date.Parse("1900-01-" & SLC_Time & ":00")
                        Else
                            .Value = Date.Parse("1900-01-15 12:00:00")
                        End If
                        .Region = Nothing
                    End With
                Else
                    MonthInt.Value = Date.Parse("1900-01-15 12:00:00")
                End If
            End If
        End If
' Target of On Error GoTo, reached both on error and after a normal run.
EH:
    End Sub

    ''' <summary>
    ''' Toggles between hidden-in-tray and shown, based on the current Visible state.
    ''' </summary>
    Protected Friend Sub Visibility()
        If Me.Visible = True Then
            ' An error in the hide branch jumps to EH1, which ends that branch without running the
            ' show branch.
            On Error GoTo EH1
            ' The form is hidden first and its surface painted DimGray. The Graphics object from
            ' CreateGraphics is disposed straight away.
            Me.Visible = False : With Me.CreateGraphics : .Clear(Color.DimGray) : .Dispose() : End With
            ' Every panel is disabled and hidden so that, when the form is shown again, only what
            ' Stage_Transition turns back on appears.
            For Each item As Object In MyBase.Controls
                If TypeOf item Is Panel Then
                    item.Enabled = False
                    item.Visible = False
                End If
            Next
            ' A synthetic right-button click on Stage1_LB sends the form back to the first stage.
            Stage_Transition(Stage1_LB, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
            LoadRegKey()
            Me.MA_ContextMenu.MenuItems("Item_Visibility").Text = "Show"
            ' The balloon is shown only when the NotifyTray_Boo setting is on.
            If NotifyTray_Boo = True Then
                Me.MA_NotificationIcon.ShowBalloonTip(150, "", "Minimized to Tray", ToolTipIcon.None)
            End If
EH1:
        ElseIf Me.Visible = False Then
            ' Showing reloads global settings through Load_Global before the form becomes visible.
            On Error GoTo EH2
            Me.MA_ContextMenu.MenuItems("Item_Visibility").Text = "Hide"
            Load_Global()
            Me.Visible = True
        End If
EH2:
    End Sub

    ''' <summary>
    ''' Runs only while ShowUS is False and sets it True. Showing the form once creates its window
    ''' handle, and Opacity 0 keeps that brief show from being seen before it is hidden again.
    ''' </summary>
    Protected Friend Sub ShowUS_Toggle()
        If Me.ShowUS = False Then
            Me.ShowUS = True
            Me.Opacity = 0
            SetVisibleCore(True)
            Me.Visible = False
            Me.Opacity = 100
        End If
    End Sub

    ''' <summary>
    ''' Builds the tray menu and then makes the notification icon visible. Items are first added by
    ''' caption and name, then found by name to set their properties and handlers.
    ''' </summary>
    Protected Friend Sub Load_Notification()
        With Me.MA_ContextMenu
            ' The order of these items sets their indices. Load_ContextMenu uses index 1 for the
            ' Shutdown item.
            .MenuItems.Add("Show / Hide").Name = "Item_Visibility"
            .MenuItems.Add("-").Name = "Item_Sep1"
            .MenuItems.Add("Suspend Auto-Archive").Name = "Item_SusArchive"
            .MenuItems.Add("Archive").Name = "Item_Archive"
            .MenuItems.Add("Selective Archive").Name = "Item_SArchive"
            .MenuItems.Add("-").Name = "Item_Sep2"
            .MenuItems.Add("Visit Pelronor Online").Name = "Item_VisitPelronor"
            .MenuItems.Add(vbTab & "Facebook").Name = "Item_Fb"
            .MenuItems.Add(vbTab & "Twitter").Name = "Item_Tw"
            .MenuItems.Add(vbTab & "The Evrnetwork").Name = "Item_Evrnetwork"
            .MenuItems.Add("-").Name = "Item_Sep3"
            .MenuItems.Add("Help Centre").Name = "Item_HC"
            .MenuItems.Add("Configuration").Name = "Item_Config"
            .MenuItems.Add("Launcher").Name = "Item_Launcher"
            .MenuItems.Add("-").Name = "Item_Sep4"
            .MenuItems.Add("Exit").Name = "Item_Exit"
            With .MenuItems("Item_Visibility")
                ' DefaultItem draws this entry in bold, so Show / Hide stands out as the main
                ' action.
                .DefaultItem = True
                .Name = "Item_Visibility"
                .Tag = "Item_Visibility"
                .Text = "Show / Hide"
                .Visible = True
                AddHandler Me.MA_ContextMenu.MenuItems("Item_Visibility").Click, AddressOf Visibility
            End With
            With .MenuItems("Item_SusArchive")
                .Name = "Item_SusArchive"
                ' The check mark starts from the AASuspend_Boo setting.
                .Checked = AASuspend_Boo
                .Tag = "Item_SusArchive"
                .Text = "Suspend Auto-Archive"
                .Visible = True
                AddHandler Me.MA_ContextMenu.MenuItems("Item_SusArchive").Click, AddressOf AASuspend_MA
            End With
            With .MenuItems("Item_Archive")
                .Name = "Item_Archive"
                .Tag = "Item_Archive"
                .Text = "Archive"
                .Visible = True
                ' Fills the Archive submenu with the slot entries now, so the menu is usable
                ' before its first popup.
                Load_ContextMenu(New System.Object, New System.EventArgs)
            End With
            With .MenuItems("Item_SArchive")
                .Name = "Item_SArchive"
                .Tag = "Item_SArchive"
                .Text = "Selective Archive"
                .Visible = True
                AddHandler .Click, AddressOf Load_Archive_File
            End With
            With .MenuItems("Item_VisitPelronor")
                ' Disabled so it serves only as a heading. The three tab-indented items below it
                ' are the clickable links.
                .Enabled = False
                .Name = "Item_VisitPelronor"
                .Tag = "Item_VisitPelronor"
                .Text = "Visit Pelronor Online"
                .Visible = True
            End With
            With .MenuItems("Item_Fb")
                .Name = "Item_Fb"
                .Tag = "Item_Fb"
                .Text = vbTab & "Facebook"
                .Visible = True
                ' The three link items share one handler, which tells them apart by Name.
                AddHandler .Click, AddressOf Pelronor_Online
            End With
            With .MenuItems("Item_Tw")
                .Name = "Item_Tw"
                .Tag = "Item_Tw"
                .Text = vbTab & "Twitter"
                .Visible = True
                AddHandler .Click, AddressOf Pelronor_Online
            End With
            With .MenuItems("Item_Evrnetwork")
                .Name = "Item_Evrnetwork"
                .Tag = "Item_Evrnetwork"
                .Text = vbTab & "The Evrnetwork"
                .Visible = True
                AddHandler .Click, AddressOf Pelronor_Online
            End With
            With .MenuItems("Item_HC")
                .Name = "Item_HC"
                ' F1 to F3 are shown next to Help Centre, Configuration and Launcher.
                .Shortcut = Shortcut.F1
                .ShowShortcut = True
                .Tag = "Item_HC"
                .Text = "Help Centre"
                .Visible = True
                AddHandler Me.MA_ContextMenu.MenuItems("Item_HC").Click, AddressOf Help_Centre
            End With
            With .MenuItems("Item_Config")
                .Name = "Item_Config"
                .Shortcut = Shortcut.F2
                .ShowShortcut = True
                .Tag = "Item_Config"
                .Text = "Configuration"
                .Visible = True
                AddHandler Me.MA_ContextMenu.MenuItems("Item_Config").Click, AddressOf Configuration
            End With
            With .MenuItems("Item_Launcher")
                .Name = "Item_Launcher"
                .Shortcut = Shortcut.F3
                .ShowShortcut = True
                .Tag = "Item_Launcher"
                .Text = "Launcher"
                .Visible = True
                AddHandler Me.MA_ContextMenu.MenuItems("Item_Launcher").Click, AddressOf Launcher
            End With
            With .MenuItems("Item_Exit")
                .Name = "Item_Exit"
                .Tag = "Item_Exit"
                .Text = "Exit"
                ' Exit has no Visible assignment and relies on the default.
                AddHandler Me.MA_ContextMenu.MenuItems("Item_Exit").Click, AddressOf Item_Exit
            End With
        End With
        With Me.MA_NotificationIcon
            ' The icon only becomes visible after the menu is attached, so the first right-click
            ' already has the full menu.
            .ContextMenu = Me.MA_ContextMenu
            .Icon = My.Resources.Ebony_Ivory
            .Text = "Milestone Archiver"
            .Visible = True
        End With
    End Sub
    ''' <summary>
    ''' Rebuilds the parts of the menu that change: the Show / Hide caption, the fifteen slot
    ''' entries and the optional Shutdown toggle.
    ''' </summary>
    Protected Friend Sub Load_ContextMenu(ByVal sender As Object,
                                          ByVal e As EventArgs)
        If Me.Visible = True Then
            Me.MA_ContextMenu.MenuItems("Item_Visibility").Text = "Hide"
        Else
            Me.MA_ContextMenu.MenuItems("Item_Visibility").Text = "Show"
        End If

        ' A Shutdown item left from an earlier build is removed first, so at most one is present
        ' after the re-add below.
        If Me.MA_ContextMenu.MenuItems(1).Text = "Shutdown" Then
            Me.MA_ContextMenu.MenuItems.RemoveAt(1)
        End If

        With Me.MA_ContextMenu
            Try
                ' Slot keys are zero-padded below 10, for example Slot : 01 up to Slot : 09, then
                ' Slot : 10 up to Slot : 15.
                Dim SlotNumber As Integer = 1
                Dim SlotKey As String = "Slot : 0" & SlotNumber
                ' Relies on the submenu being empty on entry, as it is on the first build and
                ' after the Popup handler clears it. Entries are then added until there are 15.
                While .MenuItems("Item_Archive").MenuItems.Count <> 15
                    ' A slot whose value named 1 is missing is shown by its key text and disabled,
                    ' so it cannot be archived.
                    If Registry.GetValue(RegSTR & SlotKey,
                                         1,
                                         Nothing) = Nothing Then
                        .MenuItems("Item_Archive").MenuItems.Add(SlotKey)
                        .MenuItems("Item_Archive").MenuItems(.MenuItems("Item_Archive").MenuItems.Count - 1).Enabled = False
                    Else
                        ' Otherwise the stored value becomes the caption. The key text is used as
                        ' the default if the value vanishes between reads.
                        .MenuItems("Item_Archive").MenuItems.Add(Registry.GetValue(RegSTR & SlotKey,
                                                                                   1,
                                                                                   SlotKey))
                    End If
                    With Me.MA_ContextMenu.MenuItems("Item_Archive").MenuItems(.MenuItems("Item_Archive").MenuItems.Count - 1)
                        ' Each entry is named Slot_N and tagged with its registry key, and all
                        ' entries share the Individual_Archive handler.
                        .Name = "Slot_" & SlotNumber
                        .Tag = SlotKey
                        AddHandler Me.MA_ContextMenu.MenuItems("Item_Archive").MenuItems(.Name).Click, AddressOf Individual_Archive
                    End With
                    SlotNumber += 1
                    If SlotNumber < 10 Then
                        SlotKey = "Slot : 0" & SlotNumber
                    Else
                        SlotKey = "Slot : " & SlotNumber
                    End If
                End While
            Catch ex As Exception
                ' Any failure while filling the slots is reported in a message box, and the slots
                ' added so far stay in place.
                MsgBox(ErrorToString)
            End Try
        End With
        Try
            ' The toggle is offered only while SLC_Thread exists and has not stopped.
            If Not SLC_Thread Is Nothing Then
                If Not SLC_Thread.ThreadState = Threading.ThreadState.Stopped Then
                    ' Shown only while SLC_Thread exists and has not stopped. It is moved to index
                    ' 1, just under Show / Hide, and its check mark comes from SLC_Shutdown, which
                    ' defaults to 0.
                    ' Added at index 1 directly: Mono's MenuItem.Index setter does not move the item.
                    Me.MA_ContextMenu.MenuItems.Add(1, New MenuItem("Shutdown", AddressOf SLC_ShutdownMI) With {.Name = "SLC_ShutdownMI"})
                    With Me.MA_ContextMenu.MenuItems("SLC_ShutdownMI")
                        .Index = 1
                        ' The check mark is taken from the stored SLC_Shutdown setting.
                        .Checked = Registry.GetValue(ConfigSTR, "SLC_Shutdown", 0)
                    End With
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs on every Popup, so slot names and the Shutdown toggle always reflect the registry at
    ''' the moment the menu opens.
    ''' </summary>
    Protected Friend Sub MA_ContextMenu_Load(ByVal sender As Object,
                                             ByVal e As EventArgs) Handles MA_ContextMenu.Popup
        Try
            LoadRegKey()
            ' Clearing first is required because Load_ContextMenu only adds entries until the
            ' count reaches 15.
            Me.MA_ContextMenu.MenuItems("Item_Archive").MenuItems.Clear()
            Load_ContextMenu(sender, e)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Stores the inverse of the current check state as a DWord. The item itself is not rechecked
    ''' here, because the next popup rebuilds it from the stored value.
    ''' </summary>
    Private Sub SLC_ShutdownMI(ByVal sender As Object,
                               ByVal e As System.EventArgs)
        On Error Resume Next
        Select Case sender.Checked
            Case False
                Registry.SetValue(ConfigSTR, "SLC_Shutdown", True, RegistryValueKind.DWord)
            Case True
                Registry.SetValue(ConfigSTR, "SLC_Shutdown", False, RegistryValueKind.DWord)
        End Select
    End Sub

    ''' <summary>
    ''' Refreshes WebLNK through GetLNKs and then opens the link chosen by the sender's name. Index
    ''' 0 goes with Item_Evrnetwork, 1 with Item_Fb and 2 with Item_Tw.
    ''' </summary>
    Protected Friend Sub Pelronor_Online(ByVal sender As Object,
                                       ByVal e As EventArgs)
        Try
            ' Errors from loading the links or starting the process are swallowed.
            GetLNKs(Nothing)
            Select Case sender.Name
                Case "Item_Evrnetwork"
                    Process.Start(WebLNK(0))
                Case "Item_Fb"
                    Process.Start(WebLNK(1))
                Case "Item_Tw"
                    Process.Start(WebLNK(2))
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The form is shown first if hidden, then Launch_HC in Launcher.exe is called by reflection
    ''' with the program's title.
    ''' </summary>
    Protected Friend Sub Help_Centre()
        Try
            If Me.Visible = False Then Visibility()
            Dim Result_CD As CommonDialog = Nothing
            ' The assembly and its type are stored in the shared LoadAssembly and TypesInAssembly
            ' fields, so they are overwritten on each call.
            LoadAssembly = System.Reflection.Assembly.LoadFrom(CoreSTR & "\Launcher.exe")
            TypesInAssembly = LoadAssembly.GetType("Launcher.main")
            ' InvokeMember's result is placed in Result_CD, which is not read afterwards.
            Result_CD = TypesInAssembly.InvokeMember("Launch_HC", _
                                                           BindingFlags.InvokeMethod, _
                                                           Type.DefaultBinder, _
                                                           "", _
                                                           {"Milestone Archiver"})
        Catch ex As Exception

        End Try

    End Sub
    Protected Friend Sub Configuration()
        Try
            ' ShowUS_Toggle runs before the configuration call, so the form's one-time show and
            ' hide has happened by then.
            ShowUS_Toggle()
            Dim Result_CD As CommonDialog = Nothing
            LoadAssembly = System.Reflection.Assembly.LoadFrom(CoreSTR & "\Launcher.exe")
            TypesInAssembly = LoadAssembly.GetType("Launcher.main")
            Result_CD = TypesInAssembly.InvokeMember("Launch_Config", _
                                                           BindingFlags.InvokeMethod, _
                                                           Type.DefaultBinder, _
                                                           "", _
                                                           {"Milestone Archiver"})
            ' Reloads registry settings afterwards, so changes saved by the configuration window
            ' take effect.
            LoadRegKey()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Starts Launcher.exe as its own process only when the file exists and ProcessesRunning
    ''' reports no Launcher process.
    ''' </summary>
    Protected Friend Sub Launcher()
        Try
            If FileIO.FileSystem.FileExists(CoreSTR & "\Launcher.exe") = True Then
                If ProcessesRunning("Launcher") = False Then
                    Process.Start(CoreSTR & "\Launcher.exe")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Protected Friend Sub Item_Exit()
        ' DefClose is set before Close so that code reacting to the close can see it was requested
        ' from the menu.
        DefClose = True
        ' Does the same one-time show and hide as ShowUS_Toggle, but without changing the opacity.
        If Me.ShowUS = False Then
            Me.ShowUS = True
            SetVisibleCore(True)
            Me.Visible = False
        End If
        Me.Close()
    End Sub
#End Region

End Class
