' Builds a window with a header strip of four stage labels between two navigation buttons, which
' are created at run time by reflection from a type in a separately loaded assembly. Load_Global
' reads registry settings through LoadRegKey first. When the header panel is still hidden it only
' shows it; when the panel is already visible it builds and wires the header, lets the form show
' and starts the stage timer. SetVisibleCore keeps the form hidden until ShowUS is set. Hover and
' leave events on the header panel, its labels and its buttons drive one shared fade timer through
' FadeType and FadeControls.
Imports System.Threading
Imports System.Reflection
Imports MA

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MilestoneArchiver
    Inherits System.Windows.Forms.Form
    ' Hides the caret
    Private Declare Function HideCaret Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean

#Region "Global Declarations"
    ''' <summary>
    ''' Releases the designer components only on an explicit dispose, and the font memory on any;
    ''' the Finally makes sure the base form is disposed even if that throws.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            ' Clearing the list after freeing means a later Dispose call finds no pointers and
            ' does not free the same memory twice.
            FontMemory.ForEach(AddressOf Runtime.InteropServices.Marshal.FreeCoTaskMem) : FontMemory.Clear()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Any request to show the form is turned into a hide while ShowUS is False, so it stays
    ''' invisible until Load_Global sets ShowUS and calls this itself; On Error Resume Next swallows
    ''' any exception from the base call.
    ''' </summary>
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        On Error Resume Next
        If Not Me.ShowUS Then
            MyBase.SetVisibleCore(False)
            Exit Sub
        End If
        MyBase.SetVisibleCore(value)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The base call, and so the Paint event, runs only at these exact client heights; at a
        ' height such as 150 during a resize the Paint event is skipped.
        If Me.ClientSize.Height = 36 Or Me.ClientSize.Height = 300 Or Me.ClientSize.Height = 196 Or Me.ClientSize.Height = 104 Or Me.ClientSize.Height = 140 Or Me.ClientSize.Height = 108 Then
            MyBase.OnPaint(e)
        End If
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MilestoneArchiver))
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.DarkGray
        Me.Label2.Location = New System.Drawing.Point(22, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 33)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Select Slot"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label2.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.DarkGray
        Me.Label3.Location = New System.Drawing.Point(80, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(81, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Project Settings"
        Me.Label3.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.DarkGray
        Me.Label4.Location = New System.Drawing.Point(161, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Compression"
        Me.Label4.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.DarkGray
        Me.Label5.Location = New System.Drawing.Point(228, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Auto-Archive"
        Me.Label5.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Crimson
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(318, 36)
        Me.Panel1.TabIndex = 10
        Me.Panel1.Visible = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.SteelBlue
        Me.Panel2.Location = New System.Drawing.Point(0, 35)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(319, 229)
        Me.Panel2.TabIndex = 11
        Me.Panel2.Visible = False
        '
        'MilestoneArchiver
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DimGray
        Me.ClientSize = New System.Drawing.Size(319, 36)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MilestoneArchiver"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Milestone Archiver"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Protected Friend CurrentSlot As String
    ''' <summary>
    ''' All eleven settings, including level and interval values, are held as strings, so numeric
    ''' use needs a conversion.
    ''' </summary>
    Protected Friend ProName, ProType, OrigDir, ArchDir, SecArchDir, ComType, ComLevel, ComEncrypt, ComPassword, AutArch, AutArchInt As String
    Public tProName, tProType, tOrigDir, tArchDir, tSecArchDir, tComType, tComLevel, tComEncrypt, tComPassword, tAutArch, tAutArchInt As String
    Protected Friend TypesInAssembly As Type
    Dim ALL_Thread As Thread
    Dim SLC_Thread As Thread
    Dim IND_Thread As Thread

    Private Nav_Prev, Nav_Next As Object
    Private Nav_Current_Sub As String

    ''' <summary>
    ''' Declared as Object so members such as Direction and Refresh are bound late at run time; this
    ''' needs Option Strict Off to compile.
    ''' </summary>
    Public Nav_Left, Nav_Right As Object

    Private ExtractBTN, DeleteBTN As Object

#End Region

    ''' <summary>
    ''' Any error jumps to ErrorHandler, which shows it and leaves, so later steps, including the
    ''' navigation reset and the fade, do not run.
    ''' </summary>
    Private Sub Load_Global()
        On Error GoTo ErrorHandler
        LoadRegKey()
        ' The first call with a hidden panel only enables and shows it; the header controls are
        ' built only on a call made while the panel is already visible.
        If Not Global_Panel.Visible Then
            Global_Panel.Enabled = True
            Global_Panel.Visible = True
        ElseIf Global_Panel.Visible Then
            Dim NavAssembly As [Assembly]
            Dim NavType As Type
            With Me
                .BackColor = MA.Grey
                .Font = New Font(Me.Font.FontFamily, 8.0!, FontStyle.Regular)
                ' Collapses to the 36-pixel header height, which is one of the heights at which
                ' OnPaint paints.
                .ClientSize = New Size(319, 36)
            End With
            ' A missing or unloadable file or type raises an error here, which lands in
            ' ErrorHandler before any control is built.
            NavAssembly = [Assembly].LoadFrom(CoreSTR & "\Cypher.dll")
            NavType = NavAssembly.GetType("Cypher.Pelronor.Controls.NavBTN")
            ' CreateInstance with an empty argument array calls the type's parameterless
            ' constructor; the result is only typed as Object.
            Nav_Left = NavType.InvokeMember("New()", BindingFlags.CreateInstance, Type.DefaultBinder, "", New Object() {})
            Nav_Right = NavType.InvokeMember("New()", BindingFlags.CreateInstance, Type.DefaultBinder, "", New Object() {})
            With Nav_Left
                ' Both navigation buttons start disabled and hidden, so only the stage labels are
                ' usable at first.
                .Direction = 0
                .Enabled = False
                .Location = New Point(0, 0)
                .Visible = False
                .Refresh()
                ' NavBTN must derive from Control. Otherwise TryCast gives Nothing, AddHandler
                ' fails, and the method ends at ErrorHandler.
                AddHandler TryCast(Nav_Left, Control).MouseClick, AddressOf Nav_MouseClick
                AddHandler TryCast(Nav_Left, Control).MouseHover, AddressOf FadeStart
                AddHandler TryCast(Nav_Left, Control).MouseLeave, AddressOf FadeStart_Hide
            End With
            ' The labels sit edge to edge: 22+58 gives 80, 80+81 gives 161, 161+67 gives 228 and
            ' 228+68 gives 296, leaving room for Nav_Right at 304.
            With Stage1_LB
                .BackColor = Color.Transparent
                ' Only the first stage gets the available colour; the other three start DarkGray.
                .ForeColor = AvailableStage_Clr
                .Location = New Point(22, 0)
                .Name = "Stage1_LB"
                .Size = New Size(58, 35)
                .TabStop = False
                .Tag = "Global"
                .Text = "Select Slot"
                .TextAlign = ContentAlignment.MiddleCenter
                .UseCompatibleTextRendering = True
                AddHandler .MouseClick, AddressOf Stage_Transition
                AddHandler .MouseHover, AddressOf FadeStart
                AddHandler .MouseLeave, AddressOf FadeStart_Hide
            End With
            With Stage2_LB
                .BackColor = Color.Transparent
                .ForeColor = Color.DarkGray
                .Location = New Point(80, 0)
                .Name = "Stage2_LB"
                .Size = New Size(81, 35)
                .TabStop = False
                .Tag = "Global"
                .Text = "Project Settings"
                .TextAlign = ContentAlignment.MiddleCenter
                .UseCompatibleTextRendering = True
                AddHandler .MouseClick, AddressOf Stage_Transition
                AddHandler .MouseHover, AddressOf FadeStart
                AddHandler .MouseLeave, AddressOf FadeStart_Hide
            End With
            With Stage3_LB
                .BackColor = Color.Transparent
                .ForeColor = Color.DarkGray
                .Location = New Point(161, 0)
                .Name = "Stage3_LB"
                .Size = New Size(67, 35)
                .TabStop = False
                .Tag = "Global"
                .Text = "Compression"
                .TextAlign = ContentAlignment.MiddleCenter
                .UseCompatibleTextRendering = True
                AddHandler .MouseClick, AddressOf Stage_Transition
                AddHandler .MouseHover, AddressOf FadeStart
                AddHandler .MouseLeave, AddressOf FadeStart_Hide
            End With
            With Stage4_LB
                .BackColor = Color.Transparent
                .ForeColor = Color.DarkGray
                .Location = New Point(228, 0)
                .Name = "Stage4_LB"
                .Size = New Size(68, 35)
                .TabStop = False
                .Tag = "Global"
                .Text = "Auto-Archive"
                .TextAlign = ContentAlignment.MiddleCenter
                .UseCompatibleTextRendering = True
                AddHandler .MouseClick, AddressOf Stage_Transition
                AddHandler .MouseHover, AddressOf FadeStart
                AddHandler .MouseLeave, AddressOf FadeStart_Hide
            End With
            With Nav_Right
                .Direction = 1
                .Enabled = False
                .Location = New Point(304, 0)
                .Visible = False
                .Refresh()
                AddHandler TryCast(Nav_Right, Control).MouseClick, AddressOf Nav_MouseClick
                AddHandler TryCast(Nav_Right, Control).MouseHover, AddressOf FadeStart
                AddHandler TryCast(Nav_Right, Control).MouseLeave, AddressOf FadeStart_Hide
            End With
            With Global_Panel
                .BackColor = Color.DimGray
                .BackgroundImage = My.Resources.GP_Background
                ' CType to Control throws if a NavBTN is not a Control, which sends the method to
                ' ErrorHandler.
                .Controls.AddRange(New Control() {Stage1_LB, Stage2_LB, Stage3_LB, Stage4_LB, CType(Nav_Left, Control), CType(Nav_Right, Control)})
                .Location = New Point(0, 0)
                ' Width comes from ClientSize, which is 319 after the resize above, so the panel
                ' spans the form.
                .Size = New Size(ClientSize.Width, 36)
                .Tag = "Global"
                AddHandler .MouseClick, AddressOf Nav_MouseClick
                AddHandler .MouseHover, AddressOf FadeStart
                AddHandler .MouseLeave, AddressOf FadeStart_Hide
                Me.Controls.Add(Global_Panel)
            End With
            ' ShowUS has to be set before SetVisibleCore(True); otherwise the override would hide
            ' the form again.
            ShowUS = True
            SetVisibleCore(True)
            CollapseBoo = True
            StageTimer.Start()
        End If
        ' Runs after either branch, so both navigation references always point back at the first
        ' stage label.
        Nav_Prev = Stage1_LB
        Nav_Next = Stage1_LB
        ' Called directly with a placeholder sender and args, so a show fade begins even without a
        ' mouse event.
        FadeStart(New Object, New EventArgs)
        Exit Sub
ErrorHandler:
        MsgBox(ErrorToString)
    End Sub

    ''' <summary>
    ''' Sets a show fade and runs one tick at once, so the first step happens without waiting for
    ''' the timer interval.
    ''' </summary>
    Private Sub FadeStart(ByVal sender As Object, ByVal e As EventArgs)
        FadeType = 0
        FadeControls = 44
        FadeTimer_Tick(FadeTimer, New EventArgs)
        FadeTimer.Start()
    End Sub

    Private Sub FadeStart_Hide(ByVal sender As Object, ByVal e As EventArgs)
        ' At the collapsed header height of 36 no hide fade starts; at other heights the fade
        ' begins from counter 0 at the next tick.
        If ClientSize.Height = 36 Then
            Exit Sub
        End If
        FadeType = 1
        FadeControls = 0
        FadeTimer.Start()
    End Sub

End Class
