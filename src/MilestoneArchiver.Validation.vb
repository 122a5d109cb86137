' Validates each field of a four-stage wizard form and saves accepted values into a per-slot
' registry subkey under HKEY_CURRENT_USER, under numbered value names 1 to 11 plus the key's
' default value. Validate_Stage finds the active stage from which stage label has
' CurrentStage_Clr. It stores the sender's value, then paints a gold (success) or red (failure)
' frame around the sender on the current panel and records the result in that stage's validity
' array. Success continues into navigation code that sets Nav_Prev, Nav_Next and label colours to
' unlock the next stage; failure greys later stages instead. Validate_Leave removes the clipping
' region the frame painting sets, and Validate_Invalid paints only the red frame.
Imports Microsoft.Win32
Imports Microsoft.Win32.Registry
Partial Public Class MilestoneArchiver
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Control flow runs through labels. A stored value falls through to FurtherNavigation and then
    ''' escape. Any GoTo RaiseError skips both and reaches Finish. The stage If chain tests labels
    ''' in order 1 to 4, so the first label with CurrentStage_Clr wins.
    ''' </summary>
    Protected Friend Sub Validate_Stage(ByVal sender As Object, ByVal e As System.EventArgs)
        ' RegKeyTmp is the path given to the GetValue and SetValue helpers. The direct
        ' Registry.CurrentUser calls below build their own path from CurrentUSR and CurrentSlot.
        Dim RegKeyTmp As String = RegSTR & CurrentSlot
        ' Creating the slot subkey first matters because OpenSubKey returns Nothing for a missing
        ' key, and the later OpenSubKey(...).DeleteValue calls dereference that result.
        If RegKeyExists(CurrentUSR, CurrentSlot) = False Then
            Registry.CurrentUser.CreateSubKey(CurrentUSR & CurrentSlot)
        End If

        'Check what stage we are currently in
        If Stage1_LB.ForeColor = CurrentStage_Clr Then
            Nav_Current = Stage1_Panel.Name
            LeaveAllbutSender(sender, Nav_Current)
            ' Clicking the stage label reruns this method as if the slot selector had fired, so
            ' the empty-selection check applies. After the recursive call returns, this call still
            ' continues into the navigation below.
            If sender Is Stage1_LB Then
                Validate_Stage(Select_Slot, e)
            ElseIf sender Is Select_Slot AndAlso Select_Slot.SelectedItem = Nothing Then
                GoTo RaiseError
            End If

        ElseIf Stage2_LB.ForeColor = CurrentStage_Clr Then
            Nav_Current = Stage2_Panel.Name
            LeaveAllbutSender(sender, Nav_Current)
            ' Select Case True runs the first Case whose identity test holds. A sender matching no
            ' Case skips straight to FurtherNavigation and is treated as valid.
            Select Case True
                Case sender Is ProNameTXT
                    ' Each required Stage 2 field writes its text under its own numbered value (1
                    ' to 4). An empty field jumps to RaiseError without clearing the value stored
                    ' earlier.
                    With ProNameTXT
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            SetValue(RegKeyTmp, 1, .Text)
                        End If
                    End With

                Case sender Is ProtypeDUD
                    With ProtypeDUD
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            SetValue(RegKeyTmp, 2, .Text)
                        End If
                    End With

                Case sender Is OrigDirTXT
                    With OrigDirTXT
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            SetValue(RegKeyTmp, 3, .Text)
                        End If
                    End With

                Case sender Is ArchDirTXT
                    With ArchDirTXT

                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            SetValue(RegKeyTmp, 4, .Text)
                        End If
                    End With

                Case sender Is SecDirTXT
                    With SecDirTXT

                        If .Text = Nothing Then
                            If GetValue(RegKeyTmp, 11, Nothing) <> Nothing Then

                                Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue(11)
                            End If
                            GoTo RaiseError
                        Else
                            If System.IO.Directory.Exists(.Text) Then
                                SetValue(RegKeyTmp, 11, .Text)

                            Else
                                GoTo RaiseError
                            End If
                        End If
                    End With
            End Select

        ElseIf Stage3_LB.ForeColor = CurrentStage_Clr Then
            Nav_Current = Stage3_Panel.Name
            LeaveAllbutSender(sender, Nav_Current)
            Select Case True
                Case sender Is ComSele
                    With ComSele
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            SetValue(RegKeyTmp, 5, .Text)

                            ' ProType comes from value 2 saved during Stage 2. ComType rereads
                            ' value 5 just written, defaulting to the box text.
                            ProType = GetValue(RegKeyTmp, 2, Nothing)
                            ComType = GetValue(RegKeyTmp, 5, .Text)
                            ' The match is case-insensitive. Bzip, gzip and 7zip reject a project
                            ' type of "folder" after setting the panel; none and zip accept it.
                            ' For example, ComSele "GZip" with ProType "Folder" calls
                            ' Stage3EC_Panel(True, True) and then fails. A type not listed leaves
                            ' the panel unchanged and passes.
                            Select Case ComType.ToLower
                                Case "none"
                                    Stage3EC_Panel(False, False)
                                Case "bzip"
                                    Stage3EC_Panel(False, False)
                                    If ProType.ToLower = "folder" Then GoTo RaiseError
                                Case "zip"
                                    Stage3EC_Panel(True, False)
                                Case "gzip"
                                    Stage3EC_Panel(True, True)
                                    If ProType.ToLower = "folder" Then GoTo RaiseError
                                Case "7zip"
                                    Stage3EC_Panel(False, False)
                                    If ProType.ToLower = "folder" Then GoTo RaiseError
                            End Select
                        End If
                    End With

                Case sender Is ComSett
                    With ComSett
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            ' The settings text is saved as value 8, and ComType is replaced by
                            ' it.
                            SetValue(RegKeyTmp, 8, .Text)
                            ComType = .Text
                        End If
                    End With

                Case sender Is EncrTXT
                    With EncrTXT
                        ' A disabled box skips all checks and counts as valid without storing
                        ' anything.
                        If .Enabled Then
                            If .Text = Nothing Then
                                ' An empty enabled box paints red, removes values 9 and 10, and
                                ' exits at once. No validity flag is set, no labels are greyed,
                                ' and no navigation runs.
                                Validate_Invalid(sender, e)
                                If (GetValue(RegSTR & "\" & CurrentSlot, 9, Nothing) = Nothing) = False Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue(9)
                                If (GetValue(RegSTR & "\" & CurrentSlot, 10, Nothing) = Nothing) = False Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue(10)
                                Exit Sub
                            Else
                                ' Value 9 records the algorithm label as a string. Value 10 holds
                                ' the AESEncrypt result of the entered text.
                                SetValue(RegKeyTmp, 9, "AES 256-bit", RegistryValueKind.String)
                                SetValue(RegKeyTmp, 10, AESEncrypt(.Text, "<AES-KEY>", "<AES-SALT>"))
                            End If
                        End If
                    End With
            End Select
        ElseIf Stage4_LB.ForeColor = CurrentStage_Clr Then
            ' Unlike stages 1 to 3, this branch neither sets Nav_Current nor calls
            ' LeaveAllbutSender, so framing uses whatever panel name Nav_Current held before.
            Select Case True
                Case sender Is AuArcSLC
                    With AuArcSLC
                        If .SelectedItem = Nothing Then
                            GoTo RaiseError
                        Else
                            ' Only a change of mode rewrites anything. The mode goes to value 6
                            ' and value 7 is reset to that mode's default. For example, index 2
                            ' gives "3" and index 4 gives "Sun 12:00". Index 0 writes no default.
                            ' Reselecting the same mode keeps the user's value 7.
                            If GetValue(RegKeyTmp, 6, "None") <> .Text Then
                                SetValue(RegKeyTmp, 6, .Text, RegistryValueKind.String)
                                Select Case AuArcSLC.SelectedIndex
                                    Case 1
                                        SetValue(RegKeyTmp, 7, "15", RegistryValueKind.String)
                                    Case 2
                                        SetValue(RegKeyTmp, 7, "3", RegistryValueKind.String)
                                    Case 3
                                        SetValue(RegKeyTmp, 7, "12:00", RegistryValueKind.String)
                                    Case 4
                                        SetValue(RegKeyTmp, 7, "Sun 12:00", RegistryValueKind.String)
                                    Case 5
                                        SetValue(RegKeyTmp, 7, "15 12:00", RegistryValueKind.String)
                                End Select
                                ' Every write to value 7 here and in the interval cases below also
                                ' removes value "7.5" if present.
                                If RegValExists(CurrentUSR & CurrentSlot, "7.5") Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue("7.5")
                            End If
                        End If
                    End With

                Case sender Is MinuteInt
                    With MinuteInt
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            ' Each interval control overwrites the single schedule value 7, so
                            ' whichever control was validated last defines the schedule.
                            SetValue(RegKeyTmp, 7, .Text, RegistryValueKind.String)
                            If RegValExists(CurrentUSR & CurrentSlot, "7.5") Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue("7.5")
                        End If
                    End With

                Case sender Is HourInt
                    With HourInt
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            SetValue(RegKeyTmp, 7, .Text, RegistryValueKind.String)
                            If RegValExists(CurrentUSR & CurrentSlot, "7.5") Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue("7.5")
                        End If
                    End With

                Case sender Is TimeInt
                    With TimeInt
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            SetValue(RegKeyTmp, 7, .Text, RegistryValueKind.String)
                            If RegValExists(CurrentUSR & CurrentSlot, "7.5") Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue("7.5")
                        End If
                    End With

                Case sender Is WeekInt
                    With WeekInt
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            ' The weekly schedule is stored as "day time", the same shape as the
                            ' "Sun 12:00" default. WeekInt and TimeInt2 each rebuild the full
                            ' string from both controls, so editing either keeps it complete.
                            SetValue(RegKeyTmp, 7, .Text & " " & TimeInt2.Text, RegistryValueKind.String)
                            If RegValExists(CurrentUSR & CurrentSlot, "7.5") Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue("7.5")
                        End If
                    End With

                Case sender Is TimeInt2
                    With TimeInt2
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            SetValue(RegKeyTmp, 7, WeekInt.Text & " " & .Text, RegistryValueKind.String)
                            If RegValExists(CurrentUSR & CurrentSlot, "7.5") Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue("7.5")
                        End If
                    End With

                Case sender Is MonthInt
                    With MonthInt
                        If .Text = Nothing Then
                            GoTo RaiseError
                        Else
                            ' Remove(2, 2) drops the characters at positions 2 and 3, so text such
                            ' as "15th 12:00" becomes "15 12:00", matching the index 5 default.
                            ' Text shorter than four characters makes Remove throw
                            ' ArgumentOutOfRangeException.
                            SetValue(RegKeyTmp, 7, .Text.Remove(2, 2), RegistryValueKind.String)
                            If RegValExists(CurrentUSR & CurrentSlot, "7.5") Then Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue("7.5")

                        End If
                    End With
            End Select
        End If
FurtherNavigation:
        ' Only these editable control types get a frame and a validity flag. Labels and list
        ' selectors pass straight on to escape.
        If TypeOf (sender) Is DomainUpDown Or _
        TypeOf (sender) Is NumericUpDown Or _
        TypeOf (sender) Is TextBox Or _
        TypeOf (sender) Is MaskedTextBox Or _
        TypeOf (sender) Is DateTimePicker Then
            With CType(sender, Control)
                ' The region clips the control to its inner area, 2 px in from each edge. This
                ' hides its own border so the frame drawn on the parent panel shows around it.
                ' Validate_Leave later clears it.
                .Region = New Region(New Rectangle(2, 2, .Width - 4, .Height - 4))
                .Margin = New Padding(10, 0, 0, 0)

                Dim myPen As Pen
                If sender IsNot ExtractItems Then
                    myPen = New Pen(Brushes.DarkGoldenrod, 2)
                Else
                    myPen = New Pen(Brushes.CadetBlue, 2)
                End If

                ' The frame is drawn on the panel named Nav_Current, in panel coordinates taken
                ' from the control's Location. A 2 px line is offset 1 px, then a lighter 1 px
                ' line goes inside it. CreateGraphics output is not kept, so the next repaint of
                ' the panel erases the frame.
                Dim Canvas As Graphics = Controls(Nav_Current).CreateGraphics
                Canvas.DrawRectangle(myPen, New Rectangle(.Location + New Size(1, 1), .Size - New Size(2, 2)))
                If sender IsNot ExtractItems Then
                    myPen.Color = Color.Goldenrod
                Else
                    myPen.Color = Color.SkyBlue
                End If
                myPen.Width = 1
                Canvas.DrawRectangle(myPen, New Rectangle(.Location, .Size - New Size(2, 2)))

                myPen.Dispose() : Canvas.Dispose()

                ' Stage 1 has no validity array. Each flag's index is the control's position in
                ' its panel's Controls collection, so the array order follows the panel's child
                ' order.
                Select Case Nav_Current
                    Case "Stage1_Panel"

                    Case "Stage2_Panel"
                        ' Stage 2 subtracts one from the child index, so the panel's first child
                        ' (index 0) would map to -1.
                        Stage2_Validity(Stage2_Panel.Controls.IndexOf(CType(sender, Control)) - 1) = True

                    Case "Stage3_Panel"
                        Stage3_Validity(Stage3_Panel.Controls.IndexOf(CType(sender, Control))) = True

                    Case "Stage4_Panel"
                        Stage4_Validity(Stage4_Panel.Controls.IndexOf(CType(sender, Control))) = True
                End Select
            End With
        End If
        GoTo escape

RaiseError:
        ' When a required field fails, the slot's default value is deleted. This is the same value
        ' set to "[Occupied]" once Stage 4 completes, so the slot loses that mark.
        If (sender Is ProNameTXT Or sender Is ProtypeDUD Or sender Is OrigDirTXT Or sender Is ArchDirTXT Or sender Is ComSele Or sender Is AuArcSLC) AndAlso RegValExists(CurrentUSR & CurrentSlot, "") Then
            Registry.CurrentUser.OpenSubKey(CurrentUSR & CurrentSlot, True).DeleteValue("")
        End If

        ' The failure frame uses the same geometry as the success frame, in red, and clears the
        ' sender's validity flag.
        If TypeOf (sender) Is DomainUpDown Or _
        TypeOf (sender) Is NumericUpDown Or _
        TypeOf (sender) Is TextBox Or _
        TypeOf (sender) Is MaskedTextBox Or _
        TypeOf (sender) Is DateTimePicker Then
            With CType(sender, Control)
                .Region = New Region(New Rectangle(2, 2, .Width - 4, .Height - 4))
                Dim myPen As Pen = New Pen(Color.DarkRed, 2)
                Dim Canvas As Graphics = Controls(Nav_Current).CreateGraphics
                Canvas.DrawRectangle(myPen, New Rectangle(.Location + New Size(1, 1), .Size - New Size(2, 2)))
                myPen.Color = Color.Firebrick
                myPen.Width = 1
                Canvas.DrawRectangle(myPen, New Rectangle(.Location, .Size - New Size(2, 2)))
                myPen.Dispose() : Canvas.Dispose()

                Select Case Nav_Current
                    Case "Stage1_Panel"

                    Case "Stage2_Panel"
                        Stage2_Validity(Stage2_Panel.Controls.IndexOf(CType(sender, Control)) - 1) = False

                    Case "Stage3_Panel"
                        Stage3_Validity(Stage3_Panel.Controls.IndexOf(CType(sender, Control))) = False

                    Case "Stage4_Panel"
                        Stage4_Validity(Stage4_Panel.Controls.IndexOf(CType(sender, Control))) = False
                End Select
            End With
        End If

        ' Except for SecDirTXT and EncrTXT, a failure sets every stage label after the current one
        ' to DarkGray, so later stages lose AvailableStage_Clr. A failure in Stage 4 greys
        ' nothing.
        If Not sender Is SecDirTXT And Not sender Is EncrTXT Then
            If Stage1_LB.ForeColor = CurrentStage_Clr Then
                Stage2_LB.ForeColor = Color.DarkGray
                Stage3_LB.ForeColor = Color.DarkGray
                Stage4_LB.ForeColor = Color.DarkGray
            ElseIf Stage2_LB.ForeColor = CurrentStage_Clr Then
                Stage3_LB.ForeColor = Color.DarkGray
                Stage4_LB.ForeColor = Color.DarkGray
            ElseIf Stage3_LB.ForeColor = CurrentStage_Clr Then
                Stage4_LB.ForeColor = Color.DarkGray
            End If
        End If
        GoTo Finish

' The success path sets the navigation targets and label colours for the active stage. Some stages
' first check whether all required flags are set before the next label is given
' AvailableStage_Clr.
escape:

        'If all stages have been inspected
        'Then Check if there are any incomplete stages and navigate there
        If Stage1_LB.ForeColor = CurrentStage_Clr Then
            ' If Stage 4 is already available from an earlier full pass, Nav_Prev points back to
            ' it; otherwise it points to Stage 1 itself.
            If Stage4_LB.ForeColor = AvailableStage_Clr Then
                Nav_Prev = Stage4_LB
            Else
                Nav_Prev = Stage1_LB
            End If
            Nav_Current = "Stage1_Panel"
            Stage2_LB.ForeColor = AvailableStage_Clr
            Nav_Next = Stage2_LB

        ElseIf Stage2_LB.ForeColor = CurrentStage_Clr Then
            Nav_Prev = Stage1_LB
            Stage1_LB.ForeColor = AvailableStage_Clr
            Nav_Current = "Stage2_Panel"
            Stage2_LB.ForeColor = CurrentStage_Clr
            Nav_Next = Stage2_LB

            ' Stage 2 advances only once value 1 exists. When values 2 and 3 also exist, flag 2 is
            ' rechecked on disk: "file" uses FileExists and "folder" uses DirectoryExists on value
            ' 3. For example, type "Folder" with an existing directory sets it True.
            If (GetValue(RegKeyTmp, 1, Nothing) = Nothing) = False Then
                If (GetValue(RegKeyTmp, 2, Nothing) = Nothing) = False _
                And (GetValue(RegKeyTmp, 3, Nothing) = Nothing) = False Then
                    Select Case GetValue(RegKeyTmp, 2, Nothing).ToLower
                        Case "file"
                            Stage2_Validity(2) = FileIO.FileSystem.FileExists(GetValue(RegKeyTmp, 3, Nothing))
                        Case "folder"
                            Stage2_Validity(2) = FileIO.FileSystem.DirectoryExists(GetValue(RegKeyTmp, 3, Nothing))
                    End Select
                End If

                ' Count - 2 leaves the last flag out of the check, so that entry never blocks
                ' progress. On any False flag, PrelimValidate runs and Nav_Next stays on
                ' Stage2_LB.
                For i = 0 To Stage2_Validity.Count() - 2
                    If Stage2_Validity(i) = False Then
                        PrelimValidate(Stage2_LB, New System.EventArgs)
                        GoTo Finish
                    End If
                Next
                Nav_Prev = Stage1_LB
                Stage3_LB.ForeColor = AvailableStage_Clr
                Nav_Next = Stage3_LB

                PrelimValidate(Stage2_LB, New System.EventArgs)
            End If

        ElseIf Stage3_LB.ForeColor = CurrentStage_Clr Then
            Stage1_LB.ForeColor = AvailableStage_Clr
            Nav_Prev = Stage2_LB
            Stage2_LB.ForeColor = AvailableStage_Clr

            Nav_Current = "Stage3_Panel"
            Stage3_LB.ForeColor = CurrentStage_Clr
            Nav_Next = Stage3_LB

            ' The last two flags are not required here. For example, with five flags only indices
            ' 0 to 2 must be True before Stage 4 is unlocked.
            For i = 0 To Stage3_Validity.Count() - 3
                If Stage3_Validity(i) = False Then
                    GoTo Finish
                End If
            Next

            Nav_Prev = Stage2_LB
            Stage4_LB.ForeColor = AvailableStage_Clr
            Nav_Next = Stage4_LB


        ElseIf Stage4_LB.ForeColor = CurrentStage_Clr Then
            Stage1_LB.ForeColor = AvailableStage_Clr
            Stage2_LB.ForeColor = AvailableStage_Clr
            Nav_Prev = Stage3_LB
            Stage3_LB.ForeColor = AvailableStage_Clr

            Nav_Current = "Stage4_Panel"
            Stage4_LB.ForeColor = CurrentStage_Clr
            Nav_Next = Stage4_LB

            ' Once a mode is chosen, the slot's default value is marked "[Occupied]" and Nav_Next
            ' wraps to Stage 1.
            If AuArcSLC.Text <> Nothing Then
                SetValue(RegKeyTmp, "", "[Occupied]", RegistryValueKind.String)
                Nav_Next = Stage1_LB
            End If
        End If

Finish:
        ' Focus returns to the slot selector after the stage-label recursion or a failed
        ' selection.
        If sender Is Select_Slot Then
            Select_Slot.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Validate_Leave clears the region so the control draws its full area again after losing
    ''' focus. On Error Resume Next suppresses any exception raised here.
    ''' </summary>
    Protected Friend Sub Validate_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If TypeOf (sender) Is DomainUpDown Or _
        TypeOf (sender) Is NumericUpDown Or _
        TypeOf (sender) Is TextBox Or _
        TypeOf (sender) Is MaskedTextBox Or _
        TypeOf (sender) Is DateTimePicker Then

            With CType(sender, Control)
                .Region = Nothing
            End With
        End If
    End Sub

    ''' <summary>
    ''' Validate_Invalid paints the same red frame as RaiseError but leaves the registry, validity
    ''' arrays and label colours untouched. If no control is named Nav_Current, the failing drawing
    ''' statements are skipped by On Error Resume Next.
    ''' </summary>
    Protected Friend Sub Validate_Invalid(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        If TypeOf (sender) Is DomainUpDown Or _
        TypeOf (sender) Is NumericUpDown Or _
        TypeOf (sender) Is TextBox Or _
        TypeOf (sender) Is MaskedTextBox Or _
        TypeOf (sender) Is DateTimePicker Then

            With CType(sender, Control)
                .Region = New Region(New Rectangle(2, 2, .Width - 4, .Height - 4))
                Dim myPen = New Pen(Color.DarkRed, 2)
                Dim Canvas As Graphics = Controls(Nav_Current).CreateGraphics
                Canvas.DrawRectangle(myPen, New Rectangle(.Location + New Size(1, 1), .Size - New Size(2, 2)))
                myPen.Color = Color.Firebrick
                myPen.Width = 1
                Canvas.DrawRectangle(myPen, New Rectangle(.Location, .Size - New Size(2, 2)))
                myPen.Dispose() : Canvas.Dispose()
            End With
        End If
    End Sub

End Class
