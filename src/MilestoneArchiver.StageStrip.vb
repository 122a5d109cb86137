Imports MA

Partial Public Class MilestoneArchiver
    Inherits System.Windows.Forms.Form

#Region "Form"

    Private Sub FadeTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FadeTimer.Tick
        ' Any error in a tick is skipped and the next statement runs, so a failing repaint still
        ' advances the counter.
        On Error Resume Next

        ' FadeControls counts ticks: values 0 to 44 each add one and repaint, so 45 repaints
        ' happen before the tick that finds 45 settles the arrows.
        If FadeControls = 45 Then
            ' FadeType 1 hides and disables the arrows and moves each 5 pixels outward; 0 restores
            ' them at 0 and 304; any other value leaves them as they are but still ends the fade.
            If FadeType = 1 Then
                Nav_Left.Visible = False
                Nav_Right.Visible = False
                Nav_Left.Enabled = False
                Nav_Right.Enabled = False
                Nav_Left.Location = New Point(-5, 0)
                Nav_Right.Location = New Point(309, 0)
            ElseIf FadeType = 0 Then
                Nav_Left.Visible = True
                Nav_Right.Visible = True
                Nav_Left.Enabled = True
                Nav_Right.Enabled = True
                Nav_Left.Location = New Point(0, 0)
                Nav_Right.Location = New Point(304, 0)
            End If

            ' Resetting the counter before stopping lets the next fade start again from zero.
            FadeControls = 0
            FadeTimer.Stop()
        Else
            FadeControls += 1
            PaintBackground()
        End If

    End Sub

    Private Sub Nav_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error Resume Next
        If e.Button = MouseButtons.Left Then 'Sets CurrentStage
            ' A 36-high client area, or a greyed current stage (a right click greys every label
            ' before the window has collapsed), restarts the walk at stage 1 and makes that label
            ' clickable again.
            If Me.ClientSize.Height = 36 OrElse Global_Panel.Controls(Nav_Current.Replace("Panel", "LB")).ForeColor = Color.DarkGray Then
                Nav_Current = "Stage1_Panel"
                Stage1_LB.ForeColor = AvailableStage_Clr
            End If
            If sender Is Nav_Left Then 'If we clicked Prev, 
                Stage_Transition(Nav_Prev, EMU_MouseClick)
                Exit Sub
            ElseIf sender Is Nav_Right Then 'If we clicked Next,
                Stage_Transition(Nav_Next, EMU_MouseClick)
                Exit Sub
            ElseIf sender Is Global_Panel Then
                ' The label name comes from Nav_Current, so "Stage1_Panel" becomes "Stage1_LB".
                Stage_Transition(Global_Panel.Controls(Nav_Current.Replace("Panel", "LB")), EMU_MouseClick)
            End If

        ElseIf e.Button = MouseButtons.Right Then
            ' A right click does nothing once stage 1 is already greyed; otherwise the
            ' right-button args send Stage_Transition into its greying branch.
            If Not Stage1_LB.ForeColor = Color.DarkGray Then
                Stage_Transition(Stage1_LB, e)
            End If

        End If

    End Sub

    Protected Friend Sub Stage_Transition(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = MouseButtons.Left Then
            ' sender is typed Object, so Cursor is set by late binding before the cast below.
            sender.Cursor = Cursors.Default
            With CType(sender, WebLabel)
                If .ForeColor = CurrentStage_Clr Or .ForeColor = AvailableStage_Clr Then
                    ' The sender is included in this demotion: a current sender turns available
                    ' here and is promoted again just below. After both steps the sender is
                    ' current and no other control in Global_Panel keeps the current colour.
                    For Each Cont In Global_Panel.Controls
                        If Cont.ForeColor = CurrentStage_Clr Then
                            Cont.ForeColor = AvailableStage_Clr
                        End If
                    Next
                    If .ForeColor = AvailableStage_Clr Then
                        .ForeColor = CurrentStage_Clr
                    End If
                    ' CollapseBoo is set only while the window is taller than 36; StageTimer
                    ' starts either way.
                    If Me.ClientSize.Height > 36 Then
                        CollapseBoo = True
                    End If
                    StageTimer.Start()

                ' A greyed label hands off to Nav_MouseClick with Global_Panel as sender, which
                ' moves to Nav_Current's label, or restarts at stage 1 when that label is greyed
                ' too.
                ElseIf .ForeColor = Color.DarkGray Then
                    Nav_MouseClick(Global_Panel, EMU_MouseClick)
                End If
            End With
        ElseIf e.Button = MouseButtons.Right Then
            ' Only WebLabel controls are greyed; the late-bound Forecolor spelling still resolves
            ' because VB names are case-insensitive.
            For Each Cont In Global_Panel.Controls
                If TypeOf Cont Is WebLabel Then
                    Cont.Forecolor = Color.DarkGray
                End If

            Next
            CollapseBoo = True
            StageTimer.Start()
            For Each Cont In Me.Controls
                If TypeOf Cont Is Panel Then
                    ' This parses as (Cont.Tag = "Global") = False, so panels tagged "Global" stay
                    ' shown and enabled.
                    If Cont.Tag = "Global" = False Then
                        Cont.Enabled = False
                        Cont.Visible = False
                    End If
                End If
            Next
            ' Both arrows now lead to Stage1_LB, so the next left click on either one returns to
            ' stage 1.
            Nav_Prev = Stage1_LB
            Nav_Next = Stage1_LB
            Call FadeStart(New Object, New EventArgs)

        End If


    End Sub
#End Region
#Region "Gradient Background"

#End Region
#Region "Stage1_Panel"
    ''' <summary>
    ''' Builds the Stage I controls on the first call only. It then brings up the current slot,
    ''' which Slot_Navigation summarises, and focuses the slot selector.
    ''' </summary>
    Protected Friend Sub Load_StageI()
        ' The panel is given seven controls when built, so fewer than seven means it has not been
        ' built yet; later calls only re-enable and show it.
        If Stage1_Panel.Controls.Count < 7 Then
            With Select_Slot
                .BackColor = Color.White
                .Cursor = Cursors.Arrow
                ' Format pads to two digits, giving "Slot : 01" to "Slot : 15"; CurrentSlot is
                ' looked up among these exact strings below.
                For i As Integer = 1 To 15
                    .Items.Add("Slot : " & Format(i, "00"))
                Next
                .Location = New Point(6, 6)
                .Name = "Select_Slot"
                .ReadOnly = True
                .Size = New Size(74, 19)
                .TabStop = False
                .Tag = "Stage I"
                AddHandler .SelectedItemChanged, AddressOf Slot_Navigation
                ' The two Enter handlers run in the order they are added, Validate_Stage before
                ' Slot_Select_Change.
                AddHandler .Enter, AddressOf Validate_Stage
                AddHandler .Enter, AddressOf Slot_Select_Change
                AddHandler .Leave, AddressOf Validate_Leave
                AddHandler .GotFocus, AddressOf Hide_Caret
            End With

            With Select_SlotLB
                .AutoSize = False
                .BackColor = Color.Transparent
                .ForeColor = Color.Goldenrod
                .Location = New Point(92, 6)
                .Name = "Select_SlotLB"
                .Size = New Size(221, 225)
                .Tag = "Stage I"
            End With

            With ExtractItems
                .BackColor = Color.White
                .Cursor = Cursors.Arrow
                .Enabled = False
                .Location = New Point(92, 210)
                .Name = "ExtractItems"
                .ReadOnly = True
                .Size = New Size(221, 19)
                .TabStop = False
                .Tag = "Stage I"
                .Visible = False
                ' The hidden list is filled and reset with each slot; its changes show details
                ' only while it is shown, so the slot's summary stays.
                AddHandler .SelectedItemChanged, Sub(Item, Args) If ExtractItems.Visible Then Archive_Navigation(Item, Args)
                ' Mono's DomainUpDown raises KeyDown but never KeyUp, so Esc is taken on KeyDown.
                AddHandler .KeyDown, AddressOf Control_KeyUp
                AddHandler .Enter, AddressOf Slot_Select_Change
                AddHandler .Leave, AddressOf Validate_Leave
            End With

            With Stage1_EPassword
                .Enabled = False
                .Location = New Point(92, 235)
                .Name = "Stage1_EPassword"
                .PasswordChar = "x"c
                .Size = New Size(195, 19)
                .TabStop = False
                .Tag = "Stage I"
                .Visible = False
                AddHandler .KeyDown, AddressOf Control_KeyDown
                AddHandler .KeyUp, AddressOf Control_KeyUp
            End With

            With Stage1_EPasswordLB
                .BackColor = Color.Transparent
                .BackgroundImage = My.Resources.Password_Normal
                .Enabled = False
                .Location = New Point(293, 235)
                .Name = "Stage1_EPasswordLB"
                .Size = New Size(20, 19)
                .Tag = "Stage I"
                .Visible = False
                AddHandler .MouseClick, AddressOf Control_MouseClick
                AddHandler .MouseDown, AddressOf Control_MouseDown
                AddHandler .MouseHover, AddressOf Control_MouseHover
                AddHandler .MouseLeave, AddressOf Control_MouseLeave
            End With

            ' The extract and delete buttons come from Cypher.dll, as the navigation arrows do.
            Dim BTNType As Type = Reflection.Assembly.LoadFrom(CoreSTR & "\Cypher.dll").GetType("Cypher.Pelronor.Controls.TriggerBTN")
            ' Each button is created from the loaded type with an empty argument array, that is,
            ' through its parameterless constructor.
            ExtractBTN = BTNType.InvokeMember("New()", Reflection.BindingFlags.CreateInstance, Type.DefaultBinder, "", New Object() {})
            DeleteBTN = BTNType.InvokeMember("New()", Reflection.BindingFlags.CreateInstance, Type.DefaultBinder, "", New Object() {})
            With ExtractBTN
                .Enabled = False
                .Location = New Point(6, 40)
                .Size = New Size(74, 20)
                .Text = "Extract"
                ' The click handler is attached through the Control view of the button, the same
                ' cast used when it is added to the panel.
                AddHandler TryCast(ExtractBTN, Control).MouseClick, AddressOf Extract
            End With
            With DeleteBTN
                .Enabled = False
                .Location = New Point(6, 66)
                .Size = New Size(74, 20)
                .Text = "Delete"
                AddHandler TryCast(DeleteBTN, Control).MouseClick, AddressOf Delete_Slot
            End With

            With Stage1_Panel
                .BackColor = Color.Transparent
                .Controls.AddRange(New Control() {Select_Slot, Select_SlotLB, ExtractItems, Stage1_EPassword, _
                                    Stage1_EPasswordLB, CType(ExtractBTN, Control), CType(DeleteBTN, Control)})
                .Name = "Stage1_Panel"
                ' The panel sits just below the 36-high strip and takes the client width at build
                ' time; its default anchoring does not resize it afterwards.
                .Location = New Point(0, 36)
                .Size = New Size(ClientSize.Width, 264)
                Me.Controls.Add(Stage1_Panel)
            End With
        Else
            Stage1_Panel.Enabled = True
            Stage1_Panel.Visible = True
        End If

        ' A slot changed by the selector is summarised by its SelectedItemChanged handler;
        ' otherwise the summary is brought up here.
        Dim SlotIndex As Integer = Math.Max(Select_Slot.Items.IndexOf(CurrentSlot), 0)
        If Select_Slot.SelectedIndex = SlotIndex Then
            Slot_Navigation(Select_Slot, New System.EventArgs)
        Else
            Select_Slot.SelectedIndex = SlotIndex
        End If
        ' Focusing the selector can raise its Enter handlers, which validate the stage and then
        ' handle the slot change.
        Select_Slot.Focus()
    End Sub
#End Region
End Class
