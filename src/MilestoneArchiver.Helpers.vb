' Part of the main form: image swaps for the password label and EncSett, a startup check for
' required files, the embedded font loaded from memory, link strings and AES calls read by
' reflection from Cypher.dll, and file-to-file compression with LZMA through 7zW.dll, GZip and
' BZip2. Each compression helper takes a source and destination path and does nothing if the
' source is missing. Errors are swallowed throughout, so failure shows only as a missing or
' partial output file, an unchanged field, or Nothing.
Imports System.Runtime.InteropServices, System.Reflection
Imports System.IO, Ionic.Zlib, Ionic.BZip2

Partial Public Class MilestoneArchiver
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A left press always shows the pressed image; a right press does so only on
    ''' Stage1_EPasswordLB while Stage1_EPassword is visible, and every other button exits before
    ''' reaching LeftClick.
    ''' </summary>
    Private Sub Control_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Left Then
            GoTo LeftClick
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            If sender Is Stage1_EPasswordLB And Stage1_EPassword.Visible Then GoTo LeftClick
        End If
        Exit Sub
LeftClick:
        If sender Is Stage1_EPasswordLB Then
            Stage1_EPasswordLB.BackgroundImage = My.Resources.Password_Press
        ElseIf sender Is EncSett Then
            EncSett.BackgroundImage = My.Resources.enc_press
        End If
    End Sub
    ''' <summary>
    ''' Hover and leave set the hover and normal images of the same two controls that MouseDown
    ''' presses; any other sender is ignored.
    ''' </summary>
    Private Sub Control_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If sender Is Stage1_EPasswordLB Then
            Stage1_EPasswordLB.BackgroundImage = My.Resources.Password_Hover
        ElseIf sender Is EncSett Then
            EncSett.BackgroundImage = My.Resources.enc_hover
        End If
    End Sub
    Private Sub Control_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If sender Is Stage1_EPasswordLB Then
            Stage1_EPasswordLB.BackgroundImage = My.Resources.Password_Normal
        ElseIf sender Is EncSett Then
            EncSett.BackgroundImage = My.Resources.enc_normal
        End If
    End Sub
    ''' <summary>
    ''' Counts missing required files and, if even one is missing, End stops the whole process at
    ''' once. CoreSTR paths are joined with a backslash while the font path is joined directly to
    ''' FontSTR.
    ''' </summary>
    Protected Friend Sub CCS()
        On Error Resume Next
        Dim ErrorTotal As Integer = 0
        If Not FileIO.FileSystem.FileExists(CoreSTR & "\Launcher.exe") Then ErrorTotal += 1
        If Not FileIO.FileSystem.FileExists(CoreSTR & "\Cypher.dll") Then ErrorTotal += 1
        If Not FileIO.FileSystem.FileExists(CoreSTR & "\7zW.dll") Then ErrorTotal += 1
        If Not FileIO.FileSystem.FileExists(CoreSTR & "\Interop.IWshRuntimeLibrary.dll") Then ErrorTotal += 1
        If Not FileIO.FileSystem.FileExists(FontSTR & "eurosti.ttf") Then ErrorTotal += 1
        If ErrorTotal > 0 Then End
    End Sub
    ''' <summary>
    ''' One unmanaged block is added per LoadFont_Eurostile call, so the list grows with each font
    ''' request.
    ''' </summary>
    Private FontMemory As New List(Of IntPtr)
    ''' <summary>
    ''' Copies the bundled font bytes into unmanaged memory, because AddMemoryFont takes a pointer
    ''' rather than an array. The collection reads its font from that memory while it is in use,
    ''' so the memory is kept in FontMemory and freed when the form is disposed. Any failure is
    ''' swallowed, leaving the collection as built so far.
    ''' </summary>
    Public Sub LoadFont_Eurostile()
        Try
            ' The new collection replaces the module-level one in MA that ApplyFont_Eurostile
            ' reads.
            PelronorFonts_Eurostile = New Drawing.Text.PrivateFontCollection
            Dim fontMemPointer As IntPtr = Marshal.AllocCoTaskMem(My.Resources.Eurosti.Length)
            Marshal.Copy(My.Resources.Eurosti, 0, fontMemPointer, My.Resources.Eurosti.Length)
            PelronorFonts_Eurostile.AddMemoryFont(fontMemPointer, My.Resources.Eurosti.Length)
            FontMemory.Add(fontMemPointer)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Being the default property, the form can be indexed as form(12, FontStyle.Bold) to get a
    ''' 12-point bold font. Each read reloads the font into a new collection and memory block first;
    ''' any failure returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property ApplyFont_Eurostile(ByVal Size As Single, ByVal Style As FontStyle) As Font
        Get
            Try
                LoadFont_Eurostile()
                Return New Font(PelronorFonts_Eurostile.Families(0), Size, Style, GraphicsUnit.Point)
            Catch ex As Exception

            End Try
        End Get
    End Property
    ''' <summary>
    ''' Reads fields of Cypher.Cypher by name into WebLNK slots 0 to 2; slot 3 is filled only when
    ''' ApplicationName is given, from the field named with it as suffix, so "X" reads
    ''' PelronorBTN_OffLNK_X. A field that fails to read leaves its slot unchanged.
    ''' </summary>
    Private Sub GetLNKs(Optional ByVal ApplicationName As String = Nothing)
        On Error Resume Next
        If Not FileIO.FileSystem.FileExists(CoreSTR & "\Cypher.dll") Then Exit Sub
        Dim asmInstance As Assembly = Assembly.LoadFrom(CoreSTR & "\Cypher.dll")
        Dim aType As Type = asmInstance.GetType("Cypher.Cypher")
        WebLNK(0) = aType.InvokeMember("PelronorBTN_OffLNK", BindingFlags.GetField, Type.DefaultBinder, "", New Object() {})
        WebLNK(1) = aType.InvokeMember("PelronorBTN_FacLNK", BindingFlags.GetField, Type.DefaultBinder, "", New Object() {})
        WebLNK(2) = aType.InvokeMember("PelronorBTN_TwiLNK", BindingFlags.GetField, Type.DefaultBinder, "", New Object() {})
        If Not ApplicationName Is Nothing Then WebLNK(3) = aType.InvokeMember("PelronorBTN_OffLNK_" & ApplicationName, BindingFlags.GetField, Type.DefaultBinder, "", New Object() {})
    End Sub

    ''' <summary>
    ''' Loads 7zW.dll on each call and invokes LZMA_CompressFile(source, destination) by name; a
    ''' missing library or any error returns silently.
    ''' </summary>
    Private Sub SevenZip_CompressFile(ByVal sourceFile As String, ByVal destinationFile As String)
        On Error GoTo RECOVR
        If Not FileIO.FileSystem.FileExists(sourceFile) Then Exit Sub
        If Not File.Exists(CoreSTR & "\7zW.dll") Then Exit Sub
        Dim asmInstance As Assembly = Assembly.LoadFrom(CoreSTR & "\7zW.dll")
        Dim aType As Type = asmInstance.GetType("_7zW.Compression")
        aType.InvokeMember("LZMA_CompressFile", Reflection.BindingFlags.InvokeMethod, Type.DefaultBinder, "", New Object() {sourceFile, destinationFile})
        Exit Sub
RECOVR:
    End Sub

    ''' <summary>
    ''' Mirror of SevenZip_CompressFile, calling LZMA_DecompressFile instead.
    ''' </summary>
    Private Sub SevenZip_DecompressFile(ByVal sourceFile As String, ByVal destinationFile As String)
        On Error GoTo RECOVR
        If Not FileIO.FileSystem.FileExists(sourceFile) Then Exit Sub
        If Not File.Exists(CoreSTR & "\7zW.dll") Then Exit Sub
        Dim asmInstance As Assembly = Assembly.LoadFrom(CoreSTR & "\7zW.dll")
        Dim aType As Type = asmInstance.GetType("_7zW.Compression")
        aType.InvokeMember("LZMA_DecompressFile", Reflection.BindingFlags.InvokeMethod, Type.DefaultBinder, "", New Object() {sourceFile, destinationFile})
        Exit Sub
RECOVR:
    End Sub

    ''' <summary>
    ''' n starts at -1 so the loop is entered without writing; each pass writes the previous read
    ''' and reads again until Read returns 0. The GZipStream is disposed before raw, so its trailer
    ''' reaches the file before it closes.
    ''' </summary>
    Private Sub GZip_CompressFile(ByVal sourceFile As String, ByVal destinationFile As String, Optional ByVal compressionLevel As CompressionLevel = CompressionLevel.Default)
        On Error GoTo RECOVR
        If Not FileIO.FileSystem.FileExists(sourceFile) Then Exit Sub
        Using input As Stream = File.OpenRead(sourceFile)
            Using raw As FileStream = File.Create(destinationFile)
                Using csOutput As Stream = New GZipStream(raw, CompressionMode.Compress, compressionLevel)
                    ' VB gives the upper bound, so this buffer holds 4097 bytes.
                    Dim buffer() As Byte = New Byte(4096) {}
                    Dim n As Integer = -1
                    While (n <> 0)
                        If (n > 0) Then csOutput.Write(buffer, 0, n)
                        n = input.Read(buffer, 0, buffer.Length)
                    End While
                End Using
            End Using
        End Using
        Exit Sub
RECOVR:
    End Sub
    ''' <summary>
    ''' leaveOpen is True, so input is closed by its own Using. The destination is created before
    ''' any data is read, so a corrupt source can leave an empty or partial file.
    ''' </summary>
    Private Sub GZip_DecompressFile(ByVal sourceFile As String, ByVal destinationFile As String)
        On Error GoTo RECOVR
        If Not FileIO.FileSystem.FileExists(sourceFile) Then Exit Sub
        Dim buffer() As Byte = New Byte(4096) {}
        Dim n As Integer = 1
        Using input As Stream = File.OpenRead(sourceFile)
            Using decompressor As Stream = New GZipStream(input, CompressionMode.Decompress, True)
                Using output As Stream = File.Create(destinationFile)
                    Do
                        n = decompressor.Read(buffer, 0, buffer.Length)
                        If (n > 0) Then output.Write(buffer, 0, n)
                    Loop While (n > 0)
                End Using
            End Using
        End Using
        Exit Sub
RECOVR:
    End Sub
    ''' <summary>
    ''' Reads in 2049-byte chunks until Read returns 0; disposing the BZip2OutputStream writes the
    ''' end of the compressed stream.
    ''' </summary>
    Private Sub BZip_CompressFile(ByVal sourceFile As String, ByVal destinationFile As String)
        On Error GoTo RECOVR
        If Not IO.File.Exists(sourceFile) Then Exit Sub
        Using input As IO.FileStream = IO.File.OpenRead(sourceFile)
            Using raw As IO.FileStream = IO.File.Create(destinationFile)
                Using compressor As BZip2OutputStream = New BZip2OutputStream(raw)
                    Dim buffer As Byte() = New Byte(2048) {}
                    Dim n As Integer = input.Read(buffer, 0, buffer.Length)
                    Do While (n > 0)
                        compressor.Write(buffer, 0, n)
                        n = input.Read(buffer, 0, buffer.Length)
                    Loop
                End Using
            End Using
        End Using
        Exit Sub
RECOVR:
    End Sub
    ''' <summary>
    ''' Same read-until-zero loop as BZip_CompressFile, reading through BZip2InputStream and writing
    ''' plain bytes.
    ''' </summary>
    Private Sub BZip_DecompressFile(ByVal sourceFile As String, ByVal destinationFile As String)
        On Error GoTo RECOVR
        If Not IO.File.Exists(sourceFile) Then Exit Sub
        Using raw As IO.FileStream = IO.File.OpenRead(sourceFile)
            Using decompressor As BZip2InputStream = New BZip2InputStream(raw)
                Using output As IO.FileStream = IO.File.Create(destinationFile)
                    Dim buffer As Byte() = New Byte(2048) {}
                    Dim n As Integer = decompressor.Read(buffer, 0, buffer.Length)
                    Do While (n > 0)
                        output.Write(buffer, 0, n)
                        n = decompressor.Read(buffer, 0, buffer.Length)
                    Loop
                End Using
            End Using
        End Using
        Exit Sub
RECOVR:
    End Sub
    ''' <summary>
    ''' Returns whatever Encryption.AESEncrypt in Cypher.dll returns for (PlainText, Password,
    ''' Salt); without a file check, a missing library or any error drops to ErrMsg and the function
    ''' returns Nothing.
    ''' </summary>
    Public Function AESEncrypt(ByVal PlainText As String, ByVal Password As String, ByVal Salt As String) As Object
        On Error GoTo ErrMsg
        Dim asmInstance As Assembly = Assembly.LoadFrom(CoreSTR & "\Cypher.dll")
        Dim aType As Type = asmInstance.GetType("Cypher.Pelronor.Functions.Encryption")
        Return aType.InvokeMember("AESEncrypt", Reflection.BindingFlags.InvokeMethod, Type.DefaultBinder, "", New Object() {PlainText, Password, Salt})
ErrMsg:
    End Function

    ''' <summary>
    ''' The first argument is passed as the text to decrypt; any error returns Nothing, as in
    ''' AESEncrypt.
    ''' </summary>
    Public Function AESDecrypt(ByVal PlainText As String, ByVal Password As String, ByVal Salt As String) As Object
        On Error GoTo ErrMsg
        Dim asmInstance As Assembly = Assembly.LoadFrom(CoreSTR & "\Cypher.dll")
        Dim aType As Type = asmInstance.GetType("Cypher.Pelronor.Functions.Encryption")
        Return aType.InvokeMember("AESDecrypt", Reflection.BindingFlags.InvokeMethod, Type.DefaultBinder, "", New Object() {PlainText, Password, Salt})
ErrMsg:
    End Function

    ''' <summary>
    ''' Both delegate types share the signature Sub(Slot As String), so a method of that shape can
    ''' be bound to either.
    ''' </summary>
    Public Delegate Sub Create_Archive_Dele(ByVal Slot As String)
    Public Delegate Sub Milestone_Archive_Delegate(ByVal Slot As String)

    End Class
