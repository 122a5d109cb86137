' Shared helpers for the application: a darker grey, loading a font from a font file on disk,
' checks for registry subkeys and values under HKEY_CURRENT_USER, and a label that shows the hand
' cursor. The registry checks skip all errors, so a missing or unreadable key gives False rather
' than an exception.
Imports Microsoft.Win32, System.ComponentModel

Public Module MA
    ''' <summary>
    ''' Each channel of Color.Gray is lowered by 10, so 128,128,128 becomes 118,118,118.
    ''' </summary>
    Public Grey As Color = Color.FromArgb(Color.Gray.R - 10, Color.Gray.G - 10, Color.Gray.B - 10)
    Public PelronorFonts_Eurostile As Drawing.Text.PrivateFontCollection = Nothing
    Private PelronorFonts_EurostileDeux As Drawing.Text.PrivateFontCollection
    Private EurostileDeux_Con As FontFamily
    ''' <summary>
    ''' Builds a new collection on every call from FontSTR &amp; "eurosti.ttf" and returns a
    ''' point-sized font from its first family; the name is joined without a separator, so FontSTR
    ''' must already end with one.
    ''' </summary>
    Friend Function EurostileDeux_Font(ByVal Size As Single, ByVal Style As Drawing.FontStyle) As Drawing.Font
        PelronorFonts_EurostileDeux = New Drawing.Text.PrivateFontCollection
        PelronorFonts_EurostileDeux.AddFontFile(MilestoneArchiver.FontSTR & "eurosti.ttf")
        EurostileDeux_Con = PelronorFonts_EurostileDeux.Families(0)
        Return New Drawing.Font(EurostileDeux_Con, Size, Style, GraphicsUnit.Point)
    End Function

    ''' <summary>
    ''' Subkey names under Loc are compared ignoring case; the result starts False, and if Loc
    ''' cannot be opened the skipped errors leave it False.
    ''' </summary>
    Public Function RegKeyExists(ByVal Loc As String, ByVal SubKeyName As String) As Boolean
        On Error Resume Next
        Dim SubKeyNames As String() = Registry.CurrentUser.OpenSubKey(Loc).GetSubKeyNames()
        For Each value In SubKeyNames
            If String.Equals(value, SubKeyName, StringComparison.OrdinalIgnoreCase) Then RegKeyExists = True
        Next
        Return RegKeyExists
    End Function

    ''' <summary>
    ''' Names are matched case-sensitively with =, and a matching value also needs data not equal to
    ''' Nothing, so data that compares equal to Nothing, such as an empty string, reports False.
    ''' </summary>
    Public Function RegValExists(ByVal Loc As String, ByVal Val As String) As Boolean
        On Error Resume Next
        Dim ValueNames As String() = Registry.CurrentUser.OpenSubKey(Loc).GetValueNames()
        For Each value In ValueNames
            If value = Val Then
                If Registry.CurrentUser.OpenSubKey(Loc).GetValue(Val, Nothing) = Nothing Then
                    RegValExists = False
                Else
                    RegValExists = True
                End If
            End If
        Next
        Return RegValExists
    End Function

    <ToolboxItem(True), ToolboxBitmap((GetType(Label)))> _
    Public Class WebLabel
        Inherits Label
        'Win API functions for the hand cursor
        Private Const WM_SETCURSOR As Integer = 32
        Private Const IDC_HAND As Long = 32649&
        Private Declare Function LoadCursor Lib "user32.dll" Alias "LoadCursor" (ByVal instance As Integer, ByVal nCursorNum As Integer) As Integer
        Private Declare Function SetCursor Lib "user32.dll" Alias "SetCursor" (ByVal nCursorNum As Integer) As Integer

        'WndProc is overridden to change the cursor
        Protected Overrides Sub WndProc(ByRef m As Message)
            On Error Resume Next
            ' While ForeColor is anything but DarkGray, the hand is set and the message is not
            ' passed to the base label, so the default cursor never replaces it; a DarkGray label
            ' keeps the normal cursor.
            If m.Msg = WM_SETCURSOR And (Not ForeColor = Color.DarkGray) Then
                SetCursor(LoadCursor(0, IDC_HAND))
                Exit Sub
            End If
            MyBase.WndProc(m)
        End Sub
    End Class
End Module
