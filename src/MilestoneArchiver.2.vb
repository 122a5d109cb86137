Imports MA

Partial Public Class MilestoneArchiver
    Inherits System.Windows.Forms.Form

#Region "Form"

    Private Sub FadeTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FadeTimer.Tick
        On Error Resume Next

        ' The fade runs 45 repaints; only on the tick after the 45th do the arrows change, then
        ' the counter resets so the next fade starts from zero.
        If FadeControls = 45 Then
            If FadeType = 1 Then
                Nav_Left.Visible = False
                Nav_Right.Visible = False
                Nav_Left.Enabled = False
                Nav_Right.Enabled = False
                ' Hidden arrows sit 5 pixels further out (0 to -5, 304 to 309) than when shown.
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
            ' A 36-high client area restarts the walk at stage 1 and makes that label clickable
            ' again.
            If Me.ClientSize.Height = 36 Then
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
                ' Maps the current panel name to its label, e.g. "Stage1_Panel" becomes
                ' "Stage1_LB".
                Stage_Transition(Global_Panel.Controls(Nav_Current.Replace("Panel", "LB")), EMU_MouseClick)
            End If

        ElseIf e.Button = MouseButtons.Right Then
            If Not Stage1_LB.ForeColor = Color.DarkGray Then
                Stage_Transition(Stage1_LB, e)
            End If

        End If

    End Sub

    Protected Friend Sub Stage_Transition(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = MouseButtons.Left Then
            sender.Cursor = Cursors.Default
            With CType(sender, WebLabel)
                If .ForeColor = CurrentStage_Clr Or .ForeColor = AvailableStage_Clr Then
                    ' Clears the old highlight first so only one label keeps CurrentStage_Clr.
                    For Each Cont In Global_Panel.Controls
                        If Cont.ForeColor = CurrentStage_Clr Then
                            Cont.ForeColor = AvailableStage_Clr
                        End If
                    Next
                    If .ForeColor = AvailableStage_Clr Then
                        .ForeColor = CurrentStage_Clr
                    End If
                    If Me.ClientSize.Height > 36 Then
                        CollapseBoo = True
                    End If
                    StageTimer.Start()

                ElseIf .ForeColor = Color.DarkGray Then
                    ' A greyed label forwards to the current stage's label, so EMU_MouseClick must
                    ' carry the left button or nothing happens.
                    Nav_MouseClick(Global_Panel, EMU_MouseClick)
                End If
            End With
        ElseIf e.Button = MouseButtons.Right Then
            For Each Cont In Global_Panel.Controls
                If TypeOf Cont Is WebLabel Then
                    Cont.Forecolor = Color.DarkGray
                End If

            Next
            CollapseBoo = True
            StageTimer.Start()
            For Each Cont In Me.Controls
                If TypeOf Cont Is Panel Then
                    ' Panels tagged "Global" stay visible; every other panel is hidden and
                    ' disabled.
                    If Cont.Tag = "Global" = False Then
                        Cont.Enabled = False
                        Cont.Visible = False
                    End If
                End If
            Next
            ' After greying, either arrow leads back to stage 1.
            Nav_Prev = Stage1_LB
            Nav_Next = Stage1_LB
            Call FadeStart(New Object, New EventArgs)

        End If


    End Sub
#End Region
#Region "Gradient Background"

#End Region
#Region "Stage1_Panel"

#End Region
End Class
