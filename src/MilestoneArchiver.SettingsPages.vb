' Builds and reopens the settings panels for stages II, III and IV, and runs the pickers that fill
' stage II's path fields. Each Load_Stage method creates its panel's controls, wires their events
' to shared handlers such as Validate_Stage and Validate_Leave, and adds the panel to the form.
' Construction happens only while the panel has fewer children than it ends up with, so later
' calls just enable and show it again, and no handler is attached twice. Every loader ends by
' re-running validation and PrelimValidate against that stage's label. Browse chooses a file or
' folder dialog from the stage II project type and the clicked field, writes the chosen path into
' that field and re-validates. Browse_Enter and Browse_MouseClick decide when Browse opens.
Imports Ionic.Zip
Imports System.IO
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports MA
Partial Public Class MilestoneArchiver
    Inherits System.Windows.Forms.Form

#Region " Stage II Class Objects "

#Region " Stage II Methods "

    ''' <summary>
    ''' The AddRange below puts exactly six controls on Stage2_Panel, so the guard of fewer than six
    ''' is true only on the first call. Later calls skip straight to enabling and showing the panel.
    ''' Both paths then load project data, validate, focus the project name and run the preliminary
    ''' check.
    ''' </summary>
    Protected Friend Sub Load_StageII()

        ' Creating Textboxen...
        If Stage2_Panel.Controls.Count < 6 Then
            With PrSetLB
                .AutoSize = False
                .BackColor = Color.Transparent
                .ForeColor = Color.Goldenrod
                .Location = New Point(24, 6)
                .Name = "PrSetLB"
                .SendToBack()
                .Size = New Size(87, 112)
                .TabStop = False
                .Tag = "Stage II"
                ' One label holds all five captions, each followed by a blank line, so its rows
                ' line up with the five inputs placed about 23 pixels apart (y = 6, 29, 53, 76,
                ' 99).
                .Text = "Project Name:" & vbCrLf & vbCrLf & "Project Type:" & vbCrLf & vbCrLf & "Original Directory:" & vbCrLf & vbCrLf & "Archive Directory:" & vbCrLf & vbCrLf & "Backup Archive:"
            End With

            With ProNameTXT
                .Location = New Point(134, 6)
                .Name = "ProName"
                .SendToBack()
                .Size = New Size(173, 17)
                .TabStop = False
                .Tag = "Stage II"
                ' The control is not yet on the panel at this point, so focus is set again near
                ' the end of the method once the panel is on the form.
                .Focus()
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Leave, AddressOf Validate_Leave
                ' TextChanged is wired to Validate_Stage, so every keystroke in the name re-checks
                ' the stage.
                AddHandler .TextChanged, AddressOf Validate_Stage
            End With

            ' Browse reads these indices: "File" is 0 and opens a file dialog for the original
            ' path, "Folder" is 1 and opens a folder dialog. ReadOnly means the user can only spin
            ' between the two items, not type.
            With ProtypeDUD
                .BackColor = Color.White
                .Cursor = Cursors.Arrow
                .Items.Add("File")
                .Items.Add("Folder")
                .Name = "ProType"
                .Location = New Point(134, 29)
                .ReadOnly = True
                .SendToBack()
                .Size = New Size(173, 17)
                .TabStop = False
                .Tag = "Stage II"
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .GotFocus, AddressOf Hide_Caret
                AddHandler .SelectedItemChanged, AddressOf Validate_Stage
            End With

            ' The field is read-only, so its path comes only from Browse. Handlers of one event
            ' run in the order they were added: on Enter, Validate_Stage runs before Browse_Enter,
            ' and on double-click, Hide_Selection runs before Browse_MouseClick.
            With OrigDirTXT
                .BackColor = Color.White
                .Cursor = Cursors.Arrow
                .Location = New Point(134, 53)
                .Name = "OrigDir"
                .ReadOnly = True
                .SendToBack()
                .Size = New Size(173, 17)
                .TabStop = False
                .Tag = "Stage II"
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Enter, AddressOf Browse_Enter
                AddHandler .GotFocus, AddressOf Hide_Caret
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .MouseDoubleClick, AddressOf Hide_Selection
                AddHandler .MouseDoubleClick, AddressOf Browse_MouseClick
                AddHandler .TextChanged, AddressOf Validate_Stage
            End With

            With ArchDirTXT
                .BackColor = Color.White
                .Cursor = Cursors.Arrow
                .Location = New Point(134, 76)
                .Name = "ArchDir"
                .ReadOnly = True
                .SendToBack()
                .Size = New Size(173, 17)
                .TabStop = False
                .Tag = "Stage II"
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Enter, AddressOf Browse_Enter
                AddHandler .GotFocus, AddressOf Hide_Caret
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .MouseDoubleClick, AddressOf Hide_Selection
                AddHandler .MouseDoubleClick, AddressOf Browse_MouseClick
                AddHandler .TextChanged, AddressOf Validate_Stage
            End With

            With SecDirTXT
                .BackColor = Color.White
                .Cursor = Cursors.Arrow
                .Location = New Point(134, 99)
                .Name = "SecDir"
                .ReadOnly = True
                .SendToBack()
                .Size = New Size(173, 17)
                .TabStop = False
                .Tag = "Stage II"
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Enter, AddressOf Browse_Enter
                AddHandler .GotFocus, AddressOf Hide_Caret
                ' Only the backup field also forwards KeyUp to Control_KeyUp.
                AddHandler .KeyUp, AddressOf Control_KeyUp
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .MouseDoubleClick, AddressOf Hide_Selection
                AddHandler .MouseDoubleClick, AddressOf Browse_MouseClick
                AddHandler .TextChanged, AddressOf Validate_Stage
            End With

            With Stage2_Panel
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                .BackColor = Color.Transparent
                ' Keep this order. Browse_Enter maps a field's panel index minus one into
                ' Stage2_Validity, with PrSetLB taking index 0. That makes ProNameTXT 0,
                ' ProtypeDUD 1, OrigDirTXT 2, ArchDirTXT 3 and SecDirTXT 4.
                .Controls.AddRange(New Control() {PrSetLB, ProNameTXT, _
                                    ProtypeDUD, OrigDirTXT, ArchDirTXT, SecDirTXT})
                .Name = "Stage2_Panel"
                .Location = New Point(0, 36)
                .Size = New Size(319, 192)


                Me.Controls.Add(Stage2_Panel)

            End With
        Else

            Stage2_Panel.Enabled = True
            Stage2_Panel.Visible = True
        End If

        ' Project data is loaded before validation so that Validate_Stage judges the loaded values
        ' rather than empty fields.
        Load_Project(Stage2_LB, New System.EventArgs)
        Validate_Stage(Stage2_LB, New System.EventArgs)
        ProNameTXT.Focus()
        Hide_Selection(ProNameTXT, New System.EventArgs)
        PrelimValidate(Stage2_LB, New System.EventArgs)
    End Sub
    ''' <summary>
    ''' The dialog depends on sender and on the project type. The original path gets a file dialog
    ''' when the type index is 0 and a folder dialog when it is 1. The archive and backup fields
    ''' always get a folder dialog. If the original path is clicked with no type selected (index
    ''' -1), no branch matches and only the closing Validate_Stage runs. A runtime error jumps to
    ''' err_catch, shows the error text and skips that validation.
    ''' </summary>
    Protected Friend Sub Browse(ByVal sender As Object, ByVal e As System.EventArgs)

        On Error GoTo err_catch

        Dim BF As New FolderBrowserDialog

        If ProtypeDUD.SelectedIndex = 0 And sender Is OrigDirTXT Then
            Dim File_Dialog As New OpenFileDialog

            With File_Dialog
                If sender.Text = Nothing Then
                    .InitialDirectory = "0"
                Else
                    .InitialDirectory = sender.text
                End If
                .Title = "Select File to be Archived"
                .ValidateNames = True

            End With
            ' Any result other than Cancel is accepted, and the file name is written straight into
            ' the clicked textbox.
            If File_Dialog.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
                CType(sender, TextBox).Text = File_Dialog.FileName
                ' Picking a new original path removes the "7.5" value under the current slot key,
                ' as a rewrite of value 7 does. Archive and backup picks leave that value alone.
                If RegValExists(CurrentUSR & CurrentSlot, "7.5") Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue("7.5")
            End If

            File_Dialog.Dispose()

        ElseIf ProtypeDUD.SelectedIndex = 1 And sender Is OrigDirTXT Then
            With BF
                .RootFolder = System.Environment.SpecialFolder.Desktop

                If sender Is OrigDirTXT Then
                    .Description = "Select Directory to be Archived."
                Else
                    .Description = "Select Directory to Store Archives."
                End If

            End With

            ' The field's leave handling runs before the modal dialog opens, as though focus had
            ' moved off it.
            Validate_Leave(OrigDirTXT, New System.EventArgs)

            ' Only OK writes the path and clears the "7.5" value. A cancelled dialog leaves both
            ' the text and the registry as they were.
            If BF.ShowDialog = Windows.Forms.DialogResult.OK Then
                CType(sender, TextBox).Text = BF.SelectedPath
                If RegValExists(CurrentUSR & CurrentSlot, "7.5") Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue("7.5")
            End If

            BF.Dispose()

        ElseIf sender Is ArchDirTXT Then
            With BF
                .RootFolder = System.Environment.SpecialFolder.Desktop
                .Description = "Select Archive  Directory."

            End With

            ' This branch and the backup branch below only set the text. They do not touch the
            ' "7.5" registry value.
            Validate_Leave(ArchDirTXT, New System.EventArgs)

            If BF.ShowDialog = Windows.Forms.DialogResult.OK Then
                CType(sender, TextBox).Text = BF.SelectedPath
            End If

        ElseIf sender Is SecDirTXT Then
            With BF
                .RootFolder = System.Environment.SpecialFolder.Desktop
                .Description = "Select Secondary Archive  Directory."

            End With

            Validate_Leave(SecDirTXT, New System.EventArgs)


            If BF.ShowDialog = Windows.Forms.DialogResult.OK Then
                CType(sender, TextBox).Text = BF.SelectedPath
            End If

        End If
        BF.Dispose()

        ' The stage is re-validated whichever branch ran, even when the dialog was cancelled.
        Validate_Stage(sender, e)

        Exit Sub
err_catch:
        ' ErrorToString with no argument returns the message of the current Err, so the user sees
        ' the raw runtime error text.
        MsgBox(ErrorToString)

    End Sub
    ''' <summary>
    ''' When the entered field's Stage2_Validity entry is False and BrowseDbl_Boo is False, entering
    ''' the field opens the picker at once. For example, OrigDirTXT sits at panel index 3 and so
    ''' reads entry 2. Otherwise the code reads the Browse value under the Intuition registry key.
    ''' If it is 0, the double-click hint tooltip is shown and 1 is stored as a DWORD. If it is 1,
    ''' the tooltip is removed, so the hint appears on only one entry before being cleared.
    ''' </summary>
    Private Sub Browse_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        If Stage2_Validity(Stage2_Panel.Controls.IndexOf(sender) - 1) = False And BrowseDbl_Boo = False Then
            Browse(sender, e)
        ElseIf Registry.GetValue(RegSTR & "\Intuition", "Browse", 0) = 0 Then
            MA_ToolTip.SetToolTip(sender, "Double-Click to Browse Folders")
            Registry.SetValue(RegSTR & "\Intuition", "Browse", 1, Microsoft.Win32.RegistryValueKind.DWord)
        ElseIf Registry.GetValue(RegSTR & "\Intuition", "Browse", 0) = 1 Then
            MA_ToolTip.SetToolTip(sender, Nothing)
        End If

    End Sub
    ''' <summary>
    ''' This is wired to MouseDoubleClick on the three path fields. Only a left-button double-click
    ''' opens Browse, and a fresh EventArgs is passed because Browse uses e only to forward it to
    ''' Validate_Stage.
    ''' </summary>
    Private Sub Browse_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            Browse(sender, New System.EventArgs)

        End If

    End Sub
#End Region
#End Region

#Region " Stage III Class Objects "
#Region " Stage III Methods "

    ''' <summary>
    ''' On Error Resume Next lets any failing property set or handler hook be skipped silently while
    ''' the remaining steps still run. Stage3_Panel receives six controls, matching the guard. The
    ''' panel is added to the form before ExteCom, ComSett, EncrTXT and EncSett are configured, but
    ''' those controls are already its children, so their settings apply in place. Unlike stage II,
    ''' validation runs before Load_Project here.
    ''' </summary>
    Protected Friend Sub Load_StageIII() ' Loads up StageIII...here.

        On Error Resume Next
        If Stage3_Panel.Controls.Count < 6 Then
            With ComMeth
                .BackColor = Color.Transparent
                .ForeColor = Color.Goldenrod
                .Location = New Point(24, 6)
                .Name = "ComMeth"
                .Size = New Size(111, 17)
                .Tag = "Stage III"
                .Text = "Compression Method: "
            End With

            With ComSele
                .Cursor = Cursors.Arrow
                .BackColor = Color.White
                ' The index order is None = 0, BZip = 1, Zip = 2, GZip = 3 and 7Zip = 4.
                .Items.AddRange(New String() {"None", "BZip", "Zip", "GZip", "7Zip"})
                .Location = New Point(141, 4)
                .Name = "ComSele"
                .ReadOnly = True
                .Size = New Size(166, 19)
                .TabStop = False
                .Tag = "Stage III"
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .GotFocus, AddressOf Hide_Caret
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .SelectedItemChanged, AddressOf Validate_Stage
            End With

            With Stage3_Panel
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                .BackColor = Color.Transparent
                .Controls.AddRange(New Control() {ComSele, ComSett, EncrTXT, ComMeth, ExteCom, EncSett})
                .Name = "Stage3_Panel"
                .Location = New Point(0, 36)
                .Size = New Size(319, 120)
                Me.Controls.Add(Stage3_Panel)
            End With

            With ExteCom
                .BackColor = Color.Transparent
                .ForeColor = Color.Goldenrod
                .Location = New Point(24, 44)
                .Name = "ExteCom"
                .Size = New Size(111, 50)
                .Tag = "Stage III"
                .Text = "Compression Level: " & vbCrLf & vbCrLf & "Encryption: "

            End With

            With ComSett
                .Cursor = Cursors.Arrow
                .BackColor = Color.White
                ' The index order is Very Low = 0 through Insane = 4.
                .Items.AddRange(New String() {"Very Low", "Low", "Medium", "High", "Insane"})
                .Location = New Point(141, 43)
                .Name = "ComSett"
                .ReadOnly = True

                ' Medium (index 2) is chosen only during the first build. Re-showing the panel
                ' does not reset the level here.
                .SelectedIndex = 2
                .Size = New Size(166, 19)
                .TabStop = False
                .Tag = "Stage III"
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .GotFocus, AddressOf Hide_Caret
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .SelectedItemChanged, AddressOf Validate_Stage

            End With

            With EncrTXT
                .BackColor = Color.White
                ' The password box starts disabled, and nothing in this method enables it.
                .Enabled = False
                .Location = New Point(141, 66)
                .Name = "EncryptTXT"
                ' Typed characters are masked with 'x'.
                .PasswordChar = "x"c
                .Size = New Size(141, 19)
                .TabStop = False
                .Tag = "Stage III"
                AddHandler .Enter, AddressOf Control_Enter
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .KeyDown, AddressOf Control_KeyDown
                AddHandler .KeyUp, AddressOf Control_KeyUp
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .TextChanged, AddressOf Validate_Stage
            End With

            ' EncSett is a picture button. Single and double clicks go to the same
            ' Control_MouseClick handler, so a quick second click still reaches it.
            With EncSett
                .BackColor = Color.Transparent
                .BackgroundImage = My.Resources.enc_normal
                .Location = New Point(287, 66)
                .Name = "EncSett"
                .Size = New Size(20, 19)
                .TabStop = False
                .Tag = "Stage III"
                AddHandler .MouseClick, AddressOf Control_MouseClick
                AddHandler .MouseDoubleClick, AddressOf Control_MouseClick
                AddHandler .MouseDown, AddressOf Control_MouseDown
                AddHandler .MouseHover, AddressOf Control_MouseHover
                AddHandler .MouseLeave, AddressOf Control_MouseLeave
            End With

        Else

            Stage3_Panel.Enabled = True
            Stage3_Panel.Visible = True
        End If

        ' Stage III validates before loading project values, the opposite order to stage II.
        Validate_Stage(Stage3_LB, New EventArgs)
        Load_Project(Stage3_LB, New EventArgs)
        ComSele.Focus()
        PrelimValidate(Stage3_LB, New System.EventArgs)

    End Sub
#End Region
#End Region

#Region " Stage IV Class Objects "
#Region " Stage IV Methods "

    ''' <summary>
    ''' On Error Resume Next applies as in stage III. The panel receives nine controls: the interval
    ''' selector, six hidden and disabled pickers, the caption label and the AuArchHP label. The
    ''' guard of fewer than nine again limits construction to the first call. Unlike the other
    ''' stages, this loader calls no Load_Project. It validates, runs AutoArch directly and then the
    ''' preliminary check.
    ''' </summary>
    Protected Friend Sub Load_StageIV() ' Loads up Stage 4
        On Error Resume Next
        If Stage4_Panel.Controls.Count < 9 Then
            With AuArchLB
                .AutoSize = False
                .BackColor = Color.Transparent
                .ForeColor = Color.Goldenrod
                .Location = New Point(24, 6)
                .Name = "AuArchLB"
                .SendToBack()
                .Size = New Size(111, 14)
                .TabStop = False
                .Tag = "Stage IV"
                ' The second caption sits two lines down, beside the pickers' row at y = 28.
                .Text = "Auto-Archive Interval:" & vbCrLf & vbCrLf & "Interval Options:"
            End With

            With AuArcSLC
                .Cursor = Cursors.Arrow
                .ForeColor = Color.White
                ' The index order is None = 0, Minute = 1, Hour = 2, Daily = 3, Weekly = 4 and
                ' Monthly = 5.
                .Items.AddRange(New String() {"None", "Minute", "Hour", "Daily", "Weekly", "Monthly"})
                .Location = New Point(141, 4)
                .Name = "AuArcSLC"
                .ReadOnly = True
                .Size = New Size(153, 19)
                .TabStop = False
                .Tag = "Stage IV"

                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .GotFocus, AddressOf Hide_Caret
                ' Handlers run in the order they were added, so on a change AutoArch runs before
                ' Validate_Stage.
                AddHandler .SelectedItemChanged, AddressOf AutoArch
                AddHandler .SelectedItemChanged, AddressOf Validate_Stage
            End With

            With AuArchHP
                .AutoSize = False
                .BackColor = Color.Transparent
                .ForeColor = Color.Goldenrod
                .Location = New Point(16, 61)
                .Name = "AuArchHP"
                .Size = New Size(286, 13)
                .TabStop = False
                .Tag = "Stage IV"
                ' AuArchHP starts with no text and spans the panel width, centred below the
                ' pickers.
                .Text = Nothing
                .TextAlign = ContentAlignment.TopCenter
                .Visible = True
            End With

            ' The pickers share the row at y = 28 and overlap in place, all starting hidden and
            ' disabled. "mm" shows minutes only, "HH" shows a 24-hour hour, "HH:mm" shows a time
            ' of day, and "dd - HH:mm" shows a day of the month with a time.
            With MinuteInt
                .Cursor = Cursors.Arrow
                .CustomFormat = "mm"
                .Enabled = False
                .Format = DateTimePickerFormat.Custom
                .Location = New Point(244, 28)
                .Name = "MinuteInt"
                .Size = New Size(50, 19)
                .ShowUpDown = True
                .TabStop = False
                .Tag = "Stage IV"
                .Visible = False
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .ValueChanged, AddressOf Validate_Stage
            End With

            With HourInt
                .Cursor = Cursors.Arrow
                .CustomFormat = "HH"
                .Enabled = False
                .Format = DateTimePickerFormat.Custom
                .Location = New Point(244, 28)
                .Name = "HourInt"
                .Size = New Size(50, 19)
                .ShowUpDown = True
                .TabStop = False
                .Tag = "Stage IV"
                .Visible = False
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .ValueChanged, AddressOf Validate_Stage
            End With
            With TimeInt
                .Cursor = Cursors.Arrow
                .CustomFormat = "HH:mm"
                .Enabled = False
                .Format = DateTimePickerFormat.Custom
                .Location = New Point(239, 28)
                .Name = "TimeInt"
                .Size = New Size(55, 19)
                .ShowUpDown = True
                .TabStop = False
                .Tag = "Stage IV"
                .Visible = False
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .ValueChanged, AddressOf Validate_Stage

            End With

            ' The day indices run from Sun = 0 to Sat = 6. The box is read-only, so days are
            ' chosen by spinning only.
            With WeekInt
                .Cursor = Cursors.Arrow
                .Enabled = False
                .Items.AddRange(New String() {"Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat"})
                .Location = New Point(141, 28)
                .Name = "WeekInt"
                .ReadOnly = True
                .Size = New Size(85, 19)
                .TabStop = False
                .Tag = "Stage IV"
                .Visible = False
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .GotFocus, AddressOf Hide_Caret
                AddHandler .SelectedItemChanged, AddressOf Validate_Stage

            End With

            With TimeInt2
                .Cursor = Cursors.Arrow
                .CustomFormat = "HH:mm"
                .Enabled = False
                .Format = DateTimePickerFormat.Custom
                .Location = New Point(232, 28)
                .Name = "TimeInt2"
                .ShowUpDown = True
                .Size = New Size(62, 19)
                .TabStop = False
                .Tag = "Stage IV"
                .Visible = False
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .ValueChanged, AddressOf Validate_Stage
            End With

            With MonthInt
                .Cursor = Cursors.Arrow
                .CustomFormat = "dd - HH:mm"
                .Enabled = False
                .Format = DateTimePickerFormat.Custom
                .Location = New Point(141, 28)
                .Name = "MonthInt"
                .Size = New Size(153, 19)
                .ShowUpDown = True
                .TabStop = False
                .Tag = "Stage IV"
                .Visible = False
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .ValueChanged, AddressOf Validate_Stage

            End With

            With Stage4_Panel
                ' The count here is nine, which the guard above tests against.
                .Controls.AddRange(New Control() {AuArcSLC, MinuteInt, HourInt, TimeInt, WeekInt, TimeInt2, _
                                        MonthInt, AuArchLB, AuArchHP})
                .Name = "Stage4_Panel"
                .Location = New Point(0, 36)
                .Size = New Size(319, 72)
                Me.Controls.Add(Stage4_Panel)
                ' Mono's DateTimePicker has no Text until its handle exists, and these start hidden.
                For Each Picker As DateTimePicker In {MinuteInt, HourInt, TimeInt, TimeInt2, MonthInt} : Picker.Handle.ToString() : Next

            End With
        Else
            Stage4_Panel.Enabled = True
            Stage4_Panel.Visible = True
        End If

        Validate_Stage(Stage4_LB, New System.EventArgs)
        ' AutoArch is called directly, with no event arguments, so it runs on every load and not
        ' only when the interval selection changes.
        AutoArch()
        AuArcSLC.Focus()
        ' Each stage loader ends with PrelimValidate on its own stage label.
        PrelimValidate(Stage4_LB, New System.EventArgs)
    End Sub
#End Region
#End Region
End Class
