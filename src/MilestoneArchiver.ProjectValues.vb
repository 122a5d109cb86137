' Runs the step-by-step project setup window of the archiver: two timers resize the form in
' 4-pixel steps to open or close the compression and auto-archive panels, and the auto-archive
' panel is rebuilt once the form reaches its resting height. Project settings are read from
' numbered registry values (1 to 11) in a per-slot key into shared fields, and missing compression
' and auto-archive settings get defaults written back. PrelimValidate then walks the stage labels
' from 1 to 4, colouring each and checking its fields. Passing stage 4 marks the slot key's
' default value "[Occupied]", and any failed check removes that mark. Key and mouse handlers
' reveal passwords while Ctrl is held, handle Enter and Escape shortcuts, and switch encryption on
' or off in the registry.
Imports VB = Microsoft.VisualBasic
Imports MilestoneArchiver.MA
Imports System.Threading
Imports Microsoft.Win32

Partial Public Class MilestoneArchiver
    Inherits System.Windows.Forms.Form

#Region "Timer Events"
    ''' <summary>
    ''' Animates the client height by 4 pixels per tick, shrinking toward 104 while ComSett is
    ''' hidden and growing toward 140 while it is shown, and stops once the target is reached. For
    ''' example, going from 140 to 104 takes nine ticks (140 - 9 × 4 = 104). The timer stops only on
    ''' exact equality, so it relies on the starting height differing from the target by a multiple
    ''' of 4.
    ''' </summary>
    Private Sub Stage3EC_Panel_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Stage3EC_Panel_Timer.Tick
        On Error Resume Next
        If ComSett.Visible = False And Not ClientSize.Height = 104 Then
            ClientSize = New Size(319, ClientSize.Height - 4)
        ElseIf ComSett.Visible = True And Not ClientSize.Height = 140 Then
            ClientSize = New Size(319, ClientSize.Height + 4)
        Else
            Stage3EC_Panel_Timer.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Moves the form toward a client height of 108 when AuArcSLC is at index 0 and toward 144 for
    ''' any other index. It changes Me.Height but tests ClientSize.Height, which works because both
    ''' change by the same amount. For example, with index 2 at height 108, nine ticks grow the form
    ''' to 144, and only then are AutoArch and Validate_Stage run and the timer stopped.
    ''' </summary>
    Private Sub Stage4_AutoArch_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Stage4_AutoArch_Timer.Tick
        On Error Resume Next
        If Stage4_Panel.Visible = True Then
            ' At either resting height, the help text is cleared and every interval picker is
            ' hidden and disabled, so no picker from an earlier selection stays visible.
            If ClientSize.Height = 108 Or ClientSize.Height = 144 Then
                With AuArchHP
                    .Text = Nothing
                    .Visible = True
                End With
                With MinuteInt
                    .Visible = False
                    .Enabled = False
                End With
                With HourInt
                    .Visible = False
                    .Enabled = False
                End With
                With TimeInt
                    .Visible = False
                    .Enabled = False
                End With
                With WeekInt
                    .Visible = False
                    .Enabled = False
                End With
                With TimeInt2
                    .Visible = False
                    .Enabled = False
                End With
                With MonthInt
                    .Visible = False
                    .Enabled = False
                End With
            End If
            If AuArcSLC.SelectedIndex = 0 And ClientSize.Height = 108 Then
                AutoArch()
                Validate_Stage(AuArcSLC, New System.EventArgs)
                Stage4_AutoArch_Timer.Stop()
            ElseIf AuArcSLC.SelectedIndex > 0 And ClientSize.Height = 144 Then
                AutoArch()
                Validate_Stage(AuArcSLC, New System.EventArgs)
                Stage4_AutoArch_Timer.Stop()
            Else
                ' The height has not reached the target for the current selection yet, so the form
                ' is stepped toward it: down for index 0 and up for any other index.
                If AuArcSLC.SelectedIndex = 0 Then
                    Me.Height -= 4
                Else
                    Me.Height += 4
                End If
            End If
        End If
    End Sub
#End Region

#Region "Stage4 Contents"
    ''' <summary>
    ''' Lays out the auto-archive section according to the current client height. At 98 the label is
    ''' collapsed to 14 pixels and the help text is hidden when index 0 is selected. At 134 the
    ''' label grows to 40 pixels and the pickers for the selected index are shown with a matching
    ''' hint. The mapping is: 1 shows minutes, 2 hours, 3 a daily time, 4 a weekday plus TimeInt2
    ''' for the time, and 5 a day of the month. Any other height changes only the repaint.
    ''' </summary>
    Sub AuArchSec()
        'Auto Archive
        On Error Resume Next
        If ClientSize.Height = 98 Then
            AuArchLB.Height = 14
            If AuArcSLC.SelectedIndex = 0 Then
                With AuArchHP
                    .Text = Nothing
                    .Visible = False
                End With
            End If
        ElseIf ClientSize.Height = 134 Then
            AuArchLB.Height = 40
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
        Stage4_Panel.Refresh
        PaintBackground()
    End Sub
#End Region

#Region "Load Contents"
    ''' <summary>
    ''' Loads one project slot into the shared fields that PrelimValidate and the encryption toggle
    ''' read. Every field is cleared first, so a slot that does not exist leaves them all Nothing
    ''' rather than holding the previous project's values. Validate is False when PrelimValidate
    ''' calls back into this method, which keeps the two from calling each other without end.
    ''' </summary>
    Private Sub LoadProject_Reg(ByVal CurrentSlot As String, Optional ByVal Validate As Boolean = True)
        On Error Resume Next
        Dim RegValue As String = RegSTR + "\" + CurrentSlot
        ProName = Nothing
        ProType = Nothing
        OrigDir = Nothing
        ArchDir = Nothing
        SecArchDir = Nothing
        ComType = Nothing
        ComLevel = Nothing
        ComEncrypt = Nothing
        ComPassword = Nothing
        AutArch = Nothing
        AutArchInt = Nothing
        If RegKeyExists(CurrentUSR, CurrentSlot) = True Then
            ' Registry value names map to fields as follows: 1 name, 2 type, 3 source path, 4
            ' archive folder, 11 secondary archive folder, 5 compression type, 8 level, 9
            ' encryption, 10 password, 6 auto-archive mode, 7 interval. Registry.GetValue returns
            ' Nothing for a value that is absent.
            ProName = Registry.GetValue(RegValue, 1, Nothing)
            ProType = Registry.GetValue(RegValue, 2, Nothing)
            OrigDir = Registry.GetValue(RegValue, 3, Nothing)
            ArchDir = Registry.GetValue(RegValue, 4, Nothing)
            SecArchDir = Registry.GetValue(RegValue, 11, Nothing)
            ComType = Registry.GetValue(RegValue, 5, Nothing)
            ComLevel = Registry.GetValue(RegValue, 8, Nothing)
            ComEncrypt = Registry.GetValue(RegValue, 9, Nothing)
            ComPassword = Registry.GetValue(RegValue, 10, Nothing)
            AutArch = Registry.GetValue(RegValue, 6, Nothing)
            AutArchInt = Registry.GetValue(RegValue, 7, Nothing)
            ' "X = Nothing = False" reads as (X = Nothing) = False, meaning "X is not empty";
            ' under VB string comparison an empty string also counts as Nothing. Defaults are
            ' applied only when value 1 is found at this path.
            If Registry.GetValue(RegSTR + CurrentSlot, 1, Nothing) = Nothing = False Then
                LoadRegKey()
                ' A missing compression type or level is replaced with D_CM or D_CL and written
                ' back, so the next load reads it directly. A missing encryption setting becomes
                ' "None" in memory only.
                If ComType = Nothing Then
                    ComType = D_CM
                    Registry.SetValue(RegValue, 5, ComType, RegistryValueKind.String)
                End If
                If ComLevel = Nothing Then
                    ComLevel = D_CL
                    Registry.SetValue(RegValue, 8, ComLevel, RegistryValueKind.String)
                End If
                If ComEncrypt = Nothing Then ComEncrypt = "None"
                ' The stored password is decrypted here, so ComPassword holds plain text after a
                ' load; the encryption toggle puts that text straight into EncrTXT.
                If ComPassword = Nothing = False Then ComPassword = AESDecrypt(ComPassword, "<AES-KEY>", "<AES-SALT>")
                ' When no auto-archive mode is stored, the default mode is written together with a
                ' matching value 7. The defaults are every 15 minutes, every 5 hours, "12:00"
                ' daily, "Sun 12:00" weekly, and "15 12:00" monthly, meaning day 15 at 12:00. The
                ' "none" mode writes no interval.
                If AutArch = Nothing Then
                    AutArch = D_AA
                    Registry.SetValue(RegValue, 6, AutArch, RegistryValueKind.String)
                    Select Case AutArch.ToLower
                        Case "none"
                        Case "minute"
                            Registry.SetValue(RegValue, 7, "15")
                        Case "hour"
                            Registry.SetValue(RegValue, 7, "5")
                        Case "daily"
                            Registry.SetValue(RegValue, 7, "12:00")
                        Case "weekly"
                            Registry.SetValue(RegValue, 7, "Sun 12:00")
                        Case "monthly"
                            Registry.SetValue(RegValue, 7, "15 12:00")
                    End Select
                End If
                If AutArchInt = Nothing Then AutArchInt = "None"
            End If
        End If
        If Validate = True Then PrelimValidate(Stage1_LB, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Reads a slot into the caller's array instead of the shared fields, so the array needs at
    ''' least 11 elements. Indexes 0 to 10 follow the order name, type, source, archive, secondary
    ''' archive, compression type, level, encryption, password, auto-archive mode, interval. Only
    ''' ByVal is used, but writes to the elements are still visible to the caller. Defaults ("Zip",
    ''' "Medium", "None") are filled in memory and nothing is written back. When the slot does not
    ''' exist the array is left untouched.
    ''' </summary>
    Sub tempLoadProject_Reg(ByVal CurrentSlot As String, ByVal tempValues As String())
        On Error Resume Next
        Dim RegValue As String = RegSTR + CurrentSlot
        tProName = Nothing
        tProType = Nothing
        tOrigDir = Nothing
        tArchDir = Nothing
        tSecArchDir = Nothing
        tComType = Nothing
        tComLevel = Nothing
        tComEncrypt = Nothing
        tComPassword = Nothing
        tAutArch = Nothing
        tAutArchInt = Nothing
        If RegKeyExists(CurrentUSR, CurrentSlot) = True Then
            tempValues(0) = Registry.GetValue(RegValue, 1, Nothing)
            tempValues(1) = Registry.GetValue(RegValue, 2, Nothing)
            tempValues(2) = Registry.GetValue(RegValue, 3, Nothing)
            tempValues(3) = Registry.GetValue(RegValue, 4, Nothing)
            tempValues(4) = Registry.GetValue(RegValue, 11, Nothing)
            tempValues(5) = Registry.GetValue(RegValue, 5, Nothing)
            tempValues(6) = Registry.GetValue(RegValue, 8, Nothing)
            tempValues(7) = Registry.GetValue(RegValue, 9, Nothing)
            tempValues(8) = Registry.GetValue(RegValue, 10, Nothing)
            tempValues(9) = Registry.GetValue(RegValue, 6, Nothing)
            tempValues(10) = Registry.GetValue(RegValue, 7, Nothing)
            If tempValues(5) = Nothing Then tempValues(5) = "Zip"
            If tempValues(6) = Nothing Then tempValues(6) = "Medium"
            If tempValues(7) = Nothing Then tempValues(7) = "None"
            If tempValues(8) = Nothing = False Then tempValues(8) = AESDecrypt(tempValues(8), "<AES-KEY>", "<AES-SALT>")
            If tempValues(9) = Nothing Then tempValues(9) = "None"
            If tempValues(10) = Nothing Then tempValues(10) = "None"
        End If
    End Sub

    ''' <summary>
    ''' Checks the stages in a chain. The sender's stage is marked current, and each stage that
    ''' passes lights the next label as available and falls through into that stage's checks. The
    ''' first failing check jumps to ValidateStop. The sender must be a WebLabel named like
    ''' "StageN_LB".
    ''' </summary>
    Private Sub PrelimValidate(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        LoadProject_Reg(CurrentSlot, False)
        Dim ConnectedTo As MA.WebLabel = sender
        ' Character 5 of the name is the stage digit; for example, "Stage3_LB".Substring(5, 1)
        ' gives "3", which is converted to 3.
        Dim i As Integer = ConnectedTo.Name.Substring(5, 1)
        ' From stage 4 every earlier label is available, so the loop colours stages 3, 2 and 1 in
        ' turn and ends when i reaches 0.
        If ConnectedTo Is Stage4_LB Then
            Global_Panel.Controls("Stage" + CStr(i) + "_LB").ForeColor = CurrentStage_Clr
            i -= 1
            While Not i = 0
                Global_Panel.Controls("Stage" + CStr(i) + "_LB").ForeColor = AvailableStage_Clr
                i -= 1
            End While
        Else
            Global_Panel.Controls("Stage" + CStr(i) + "_LB").ForeColor = CurrentStage_Clr
            If i > 1 Then i -= 1
            ' Any stage after the sender's is greyed out, so a later stage turns available again
            ' only if the chain below passes.
            If ConnectedTo Is Stage1_LB Then
                Stage2_LB.ForeColor = Color.DarkGray
                Stage3_LB.ForeColor = Color.DarkGray
                Stage4_LB.ForeColor = Color.DarkGray
            ElseIf ConnectedTo Is Stage2_LB Then
                Stage3_LB.ForeColor = Color.DarkGray
                Stage4_LB.ForeColor = Color.DarkGray
            ElseIf ConnectedTo Is Stage3_LB Then
                Stage4_LB.ForeColor = Color.DarkGray
            End If
        End If
        ' Stage 1 has no fields to check, so stage 2 is made available at once and its checks run
        ' next.
        If ConnectedTo Is Stage1_LB Then
            ConnectedTo = Stage2_LB
            ConnectedTo.ForeColor = AvailableStage_Clr
        End If
        ' Stage2_Validity slots 0 to 3 require a project name, type, source path and archive
        ' folder. A "file" or "folder" source must also exist on disk; any other type skips the
        ' existence check. The secondary archive folder is not checked.
        If ConnectedTo Is Stage2_LB Then
            If ProName = Nothing = False Then
                Stage2_Validity(0) = True
            Else
                Stage2_Validity(0) = False
            End If
            If ProType = Nothing = False Then
                Stage2_Validity(1) = True
            Else
                Stage2_Validity(1) = False
            End If
            If OrigDir = Nothing = False Then
                Stage2_Validity(2) = True
            Else
                Stage2_Validity(2) = False
            End If
            If ArchDir = Nothing = False Then
                Stage2_Validity(3) = True
            Else
                Stage2_Validity(3) = False
            End If
            If Stage2_Validity(1) = True And Stage2_Validity(2) = True Then
                Select Case ProType.ToLower
                    Case "file"
                        If FileIO.FileSystem.FileExists(OrigDir) = False Then
                            Stage2_Validity(2) = False
                        End If
                    Case "folder"
                        If FileIO.FileSystem.DirectoryExists(OrigDir) = False Then
                            Stage2_Validity(2) = False
                        End If
                End Select
            End If
            ' Any failing slot stops the chain, so stage 3 stays grey and the slot loses its
            ' "[Occupied]" mark.
            For k As Integer = 0 To 3
                If Stage2_Validity(k) = False Then
                    GoTo ValidateStop
                End If
            Next k
            ConnectedTo = Stage3_LB
            ConnectedTo.ForeColor = AvailableStage_Clr
        End If
        ' Stage3_Validity slots 0 to 2 cover the compression type, the level, and the password
        ' requirement. When the encryption is "AES 256-bit" (compared case-insensitively), a
        ' password must be present.
        If ConnectedTo Is Stage3_LB Then
            If ComType = Nothing = False Then
                Stage3_Validity(0) = True
            Else
                Stage3_Validity(0) = False
            End If
            ' A compression type of "none" skips the level and encryption checks. Among the
            ' formats, folders accept only zip, while files accept bzip, zip, gzip and 7zip.
            If ComType.ToLower = "none" Then
                Stage3_Validity(0) = True
            Else
                If ProType.ToLower = "folder" Then
                    Select Case ComType.ToLower
                        Case "none"
                            Stage3_Validity(0) = True
                        Case "bzip"
                            Stage3_Validity(0) = False
                            GoTo ValidateStop
                        Case "zip"
                            Stage3_Validity(0) = True
                            If ComLevel = Nothing = False Then
                                Stage3_Validity(1) = True
                            Else
                                Stage3_Validity(1) = False
                            End If
                            If ComEncrypt.ToLower = "aes 256-bit" Then
                                If ComPassword = Nothing = False Then
                                    Stage3_Validity(2) = True
                                Else
                                    Stage3_Validity(2) = False
                                End If
                            Else
                                Stage3_Validity(2) = True
                            End If
                            For j As Integer = 0 To 2
                                If Stage3_Validity(j) = False Then
                                    GoTo ValidateStop
                                End If
                            Next j
                        Case "gzip"
                            Stage3_Validity(0) = False
                            GoTo ValidateStop
                        Case "7zip"
                            Stage3_Validity(0) = False
                            GoTo ValidateStop
                    End Select
                ElseIf ProType.ToLower = "file" Then
                    If ComType = Nothing = False Then
                        Stage3_Validity(0) = True
                    End If
                    If ComType.ToLower = "bzip" Or ComType.ToLower = "zip" Or ComType.ToLower = "gzip" Then
                        If ComLevel = Nothing = False Then
                            Stage3_Validity(1) = True
                        Else
                            Stage3_Validity(1) = False
                        End If
                        ' Gzip always passes the password slot, so the encryption setting is
                        ' checked only for bzip and zip files.
                        If ComType.ToLower = "gzip" = False Then
                            If ComEncrypt.ToLower = "aes 256-bit" Then
                                If ComPassword = Nothing = False Then
                                    Stage3_Validity(2) = True
                                Else
                                    Stage3_Validity(2) = False
                                End If
                            Else
                                Stage3_Validity(2) = True
                            End If
                        Else
                            Stage3_Validity(2) = True
                        End If
                        For j As Integer = 0 To 2
                            If Stage3_Validity(j) = False Then
                                GoTo ValidateStop
                            End If
                        Next j
                    ElseIf ComType.ToLower = "7zip" Then
                    End If
                End If
            End If
            ' A file compressed as "7zip", or a project type other than file or folder, reaches
            ' this point without further checks.
            ConnectedTo = Stage4_LB
            ConnectedTo.ForeColor = AvailableStage_Clr
        End If
        If ConnectedTo Is Stage4_LB Then
            ' Stage 4 passes only when both the auto-archive mode (value 6) and its interval
            ' (value 7) exist. The slot key's unnamed default value is then set to "[Occupied]".
            If (IsNothing(Registry.GetValue(RegSTR + CurrentSlot, "6", Nothing))) Or IsNothing(Registry.GetValue(RegSTR + CurrentSlot, "7", Nothing)) Then GoTo ValidateStop
            Registry.SetValue(RegSTR + CurrentSlot, "", "[Occupied]")
        End If
        ' Ends the successful path here so it does not fall into the cleanup below.
        Exit Sub
ValidateStop:
        ' On any failure, the unnamed default value is deleted from the slot key opened under the
        ' current-user hive, which clears the "[Occupied]" mark.
        If RegValExists(CurrentUSR + CurrentSlot, "") Then Registry.CurrentUser.OpenSubKey(CurrentUSR + CurrentSlot, True).DeleteValue("")
    End Sub
#End Region

#Region "HotKeys"
    ''' <summary>
    ''' Shows the "Ctrl reveals password" hint the first time EncrTXT gains focus. The Intuition
    ''' "Password" flag is then set to 1, and the tooltip is cleared on every later entry.
    ''' </summary>
    Private Sub Control_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        'Password Textbox in Extraction
        On Error Resume Next
        If sender Is EncrTXT Then
            If Registry.GetValue(RegSTR + "\Intuition", "Password", Nothing) = 0 Then
                MA_ToolTip.SetToolTip(sender, "Press Control 'Ctrl' to Reveal Password")
                Registry.SetValue(RegSTR + "\Intuition", "Password", 1)
            Else
                MA_ToolTip.SetToolTip(sender, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holding Ctrl clears PasswordChar on either password box so the typed text shows;
    ''' Control_KeyUp restores "x" when Ctrl is released. Errors here are ignored.
    ''' </summary>
    Private Sub Control_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        On Error GoTo ErrorHandler
        If sender Is Stage1_EPassword Or sender Is EncrTXT Then
            If e.KeyCode = Keys.ControlKey Then
                e.SuppressKeyPress = True
                sender.PasswordChar = Nothing
            End If
        End If
        Exit Sub
ErrorHandler:
    End Sub

    ''' <summary>
    ''' Enter in the extraction password box runs Extract only when text is present and ExtractItems
    ''' is shown, then calls Stage1_EPanel(3). Escape in ExtractItems calls Extract with a synthetic
    ''' right-button click, and Escape in SecDirTXT clears it. Unlike KeyDown, errors here are
    ''' reported in a message box.
    ''' </summary>
    Private Sub Control_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        On Error GoTo ErrorHandler
        If sender Is Stage1_EPassword Then
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                If sender.Text = Nothing = False And ExtractItems.Visible Then
                    Extract(ExtractBTN, EMU_MouseClick)
                    Stage1_EPanel(3)
                End If
            ElseIf e.KeyCode = Keys.ControlKey Then
                e.SuppressKeyPress = True
                Stage1_EPassword.PasswordChar = "x"
            End If
        ElseIf sender Is ExtractItems Then
            If e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                Extract(ExtractBTN, New System.Windows.Forms.MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
            End If
        ElseIf sender Is SecDirTXT Then
            If e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                SecDirTXT.Text = Nothing
            End If
        ElseIf sender Is EncrTXT Then
            If e.KeyCode = Keys.ControlKey Then
                e.SuppressKeyPress = True
                EncrTXT.PasswordChar = "x"
            End If
        End If
        Exit Sub
ErrorHandler:
        MsgBox(ErrorToString())
    End Sub
#End Region

    ''' <summary>
    ''' A left click performs the action. A right click jumps back to the left-click branch only
    ''' when EncSett is clicked while encryption is on, or the password label is clicked while its
    ''' box is visible. A right click can therefore only turn encryption off or take the
    ''' Stage1_EPanel(3) path.
    ''' </summary>
    Private Sub Control_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'Encryption Button and Extraction Password Hijack
        If e.Button = Windows.Forms.MouseButtons.Left Then
Another:
            If sender Is Stage1_EPasswordLB Then
                Control_MouseHover(sender, e)
                If Stage1_EPassword.Visible = True Then
                    Stage1_EPanel(3)
                Else
                    Stage1_EPanel(2)
                End If
            ElseIf sender Is EncSett Then
                Control_MouseHover(sender, New System.EventArgs)
                With EncrTXT
                    ' The slot is reloaded before toggling so ComPassword holds the decrypted
                    ' stored password that refills EncrTXT. Value 9 is set to "AES 256-bit" or
                    ' "None", the strings PrelimValidate compares against.
                    LoadProject_Reg(CurrentSlot, False)
                    If .Enabled = False Then
                        Registry.SetValue(RegSTR + "\" + CurrentSlot, 9, "AES 256-bit", RegistryValueKind.String)
                        .Enabled = True
                        Validate_Stage(EncrTXT, New System.EventArgs)
                        MA_ToolTip.SetToolTip(EncSett, "Disable Encryption")
                    Else
                        Registry.SetValue(RegSTR + "\" + CurrentSlot, 9, "None", RegistryValueKind.String)
                        .Enabled = False
                        Validate_Leave(EncrTXT, New System.EventArgs)
                        MA_ToolTip.SetToolTip(EncSett, "Enable Encryption")
                    End If
                    If ComPassword = Nothing = False Then
                        .Text = ComPassword
                    Else
                        .Text = Nothing
                    End If
                End With
            ElseIf sender Is MA_NotificationIcon Then
                ' Setting TopMost on and then off brings the window to the front without leaving
                ' it pinned above other windows.
                TopMost = True
                TopMost = False
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            If sender Is EncSett And EncrTXT.Enabled = True Then
                GoTo Another
            ElseIf sender Is Stage1_EPasswordLB And Stage1_EPassword.Visible = True Then
                GoTo Another
            End If
        End If
    End Sub

End Class
