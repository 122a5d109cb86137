' Stand-in for the maker's Cypher.dll, which the program loads by reflection: the web links,
' the navigation arrow, the two-click trigger button and AES-256 text encryption, with only
' the members that the program calls.
Imports System.Drawing
Imports System.Security.Cryptography
Imports System.Windows.Forms

Namespace Cypher
    Public Class Cypher
        ' Placeholder addresses on this machine.
        Public Shared PelronorBTN_OffLNK As String = "http://localhost/evrnetwork"
        Public Shared PelronorBTN_FacLNK As String = "http://localhost/facebook"
        Public Shared PelronorBTN_TwiLNK As String = "http://localhost/twitter"
    End Class
End Namespace

Namespace Cypher.Pelronor.Controls
    ''' <summary>
    ''' An arrow for the stage strip: Direction 0 points left, 1 points right.
    ''' </summary>
    Public Class NavBTN
        Inherits Control
        Public Property Direction As Integer

        Public Sub New()
            BackColor = Color.DimGray
            Size = New Size(15, 36)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim Middle As Integer = Height \ 2
            Dim Arrow As Point() = If(Direction = 0,
                {New Point(10, Middle - 5), New Point(10, Middle + 5), New Point(4, Middle)},
                {New Point(4, Middle - 5), New Point(4, Middle + 5), New Point(10, Middle)})
            e.Graphics.FillPolygon(If(Enabled, Brushes.Gold, Brushes.DarkGray), Arrow)
        End Sub
    End Class

    ''' <summary>
    ''' A text button whose trigger turns on at one left click and off at the next; a right click
    ''' turns it off unless IgnoreRightClick is set. Link shows the button highlighted.
    ''' </summary>
    Public Class TriggerBTN
        Inherits Control
        Private Trigger, Linked As Boolean
        Public Property IgnoreRightClick As Boolean = True

        Public Sub New()
            BackColor = Color.DimGray
        End Sub

        Public ReadOnly Property IsTriggerActive As Boolean
            Get
                Return Trigger
            End Get
        End Property

        Public Property Link As Boolean
            Get
                Return Linked
            End Get
            Set(ByVal value As Boolean)
                Linked = value
                Invalidate()
            End Set
        End Property

        Public Sub KillTrigger(ByVal Unlink As Boolean, ByVal IgnoreRight As Boolean)
            Trigger = False
            IgnoreRightClick = IgnoreRight
            If Unlink Then Link = False
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then
                Trigger = Not Trigger
            ElseIf e.Button = MouseButtons.Right AndAlso Not IgnoreRightClick Then
                Trigger = False
            End If
            MyBase.OnMouseClick(e)
        End Sub

        Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnEnabledChanged(e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim TextColor As Color = If(Not Enabled, Color.DarkGray, If(Linked, Color.Gold, Color.LightGoldenrodYellow))
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, TextColor)
        End Sub
    End Class
End Namespace

Namespace Cypher.Pelronor.Functions
    ''' <summary>
    ''' AES-256 with its key and IV derived from the password and the salt; the cipher text is
    ''' Base64. Decrypting with another pair throws.
    ''' </summary>
    Public Class Encryption
        Private Shared Function Cipher(ByVal Password As String, ByVal Salt As String) As Aes
            Dim SaltBytes As Byte() = SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(Salt))
            Dim Derived As New Rfc2898DeriveBytes(Password, SaltBytes, 1000)
            Dim Result As Aes = Aes.Create()
            Result.Key = Derived.GetBytes(32)
            Result.IV = Derived.GetBytes(16)
            Return Result
        End Function

        Public Shared Function AESEncrypt(ByVal PlainText As String, ByVal Password As String, ByVal Salt As String) As String
            Dim Data As Byte() = System.Text.Encoding.UTF8.GetBytes(PlainText)
            Using Engine As Aes = Cipher(Password, Salt)
                Return Convert.ToBase64String(Engine.CreateEncryptor().TransformFinalBlock(Data, 0, Data.Length))
            End Using
        End Function

        Public Shared Function AESDecrypt(ByVal CipherText As String, ByVal Password As String, ByVal Salt As String) As String
            Dim Data As Byte() = Convert.FromBase64String(CipherText)
            Using Engine As Aes = Cipher(Password, Salt)
                Return System.Text.Encoding.UTF8.GetString(Engine.CreateDecryptor().TransformFinalBlock(Data, 0, Data.Length))
            End Using
        End Function
    End Class
End Namespace
