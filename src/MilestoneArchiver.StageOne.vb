' Drives the first stage of the form: picking a saved project slot, showing its settings, and
' browsing, extracting or deleting the archives kept in that slot's two archive directories.
' Slot_Navigation is the hub: it loads the slot, writes a summary into Select_SlotLB, and rebuilds
' ExtractItems (display names) and ExtractItems_List (full paths) in the same order, so one index
' means the same archive in both. Extract switches the archive list between hidden and shown;
' while it is shown, ArchiveInfo replaces the summary with file details, and a second left click
' extracts the selected file by its extension. The password box and its label are shown and hidden
' through Stage1_EPanel action codes, and Extract_Password reopens the box when a password is
' rejected. Most handlers finish by calling Slot_Navigation again, which leaves the list hidden
' and the buttons matching the slot's registry state.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.IO
Imports System.Security
Imports Ionic
Partial Public Class MilestoneArchiver
    Inherits Form

    ''' <summary>
    ''' Rebuilds the whole stage for the slot named in Select_Slot. Callers always pass Select_Slot
    ''' as sender, so sender.Text and CurrentSlot name the same slot in the registry lookups below.
    ''' </summary>
    Private Sub Slot_Navigation(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select_SlotLB.ForeColor = Color.Goldenrod
        Select_SlotLB.Height = 225
        CurrentSlot = Select_Slot.Text
        ' This must run before the path fields are shortened below, because the shortening
        ' overwrites OrigDir, ArchDir and SecArchDir in place.
        LoadProject_Reg(CurrentSlot, True)
        If DeleteBTN.IsTriggerActive = True Then DeleteBTN.KillTrigger(True, True)
        ' Action 1 hides the password box and its label, so a prompt left from the previous slot
        ' does not carry over.
        Stage1_EPanel(1)
        If Not IsNothing(OrigDir) Then
            ' A path ending in a separator is left whole. Any other path is cut to ".." plus its
            ' last segment, separator included, so "C:\Work\Proj" becomes "..\Proj".
            If OrigDir.EndsWith("\") Then
            Else
                OrigDir = ".." & OrigDir.Substring(OrigDir.LastIndexOfAny({"\"c, "/"c}))
            End If
            ' A result longer than 21 characters keeps its first 21 characters and gets "..."
            ' appended, so the label lines stay short.
            If OrigDir.Length > 21 Then OrigDir = OrigDir.Remove(21) & "..."
        End If
        If Not IsNothing(ArchDir) Then
            If ArchDir.EndsWith("\") Then
            Else
                ArchDir = ".." & ArchDir.Substring(ArchDir.LastIndexOfAny({"\"c, "/"c}))
            End If
            If ArchDir.Length > 21 Then ArchDir = ArchDir.Remove(21) & "..."
        End If
        If Not IsNothing(SecArchDir) Then
            If SecArchDir.EndsWith("\") Then
            Else
                SecArchDir = ".." & SecArchDir.Substring(SecArchDir.LastIndexOfAny({"\"c, "/"c}))
            End If
            If SecArchDir.Length > 21 Then SecArchDir = SecArchDir.Remove(21) & "..."
        End If

        ' The label text is rebuilt from scratch on each visit, so nothing from an earlier slot or
        ' from ArchiveInfo's file view is kept.
        With Select_SlotLB
            .Text = "Project Name: " & ProName & vbNewLine & vbNewLine
            .Text &= "Project Type: " & ProType & vbNewLine & vbNewLine
            .Text &= "Original Directory: " & OrigDir & vbNewLine & vbNewLine
            .Text &= "Archive Directory: " & ArchDir & vbNewLine & vbNewLine
            .Text &= " Backup Archive Directory: " & SecArchDir & vbNewLine & vbNewLine
            .Text &= "Compression Method: " & ComType & vbNewLine & vbNewLine
            .Text &= "  Compression Level: " & ComLevel & vbNewLine & vbNewLine
            .Text &= "  Encryption Method: " & ComEncrypt & vbNewLine & vbNewLine
            .Text &= "Auto-Archive: " & AutArch & vbNewLine & vbNewLine
            .Text &= "  Auto-Archive Interval: " & AutArchInt & vbNewLine
        End With
        Clear_ExtractItems()
        ' Delete and extract are offered only when the slot's subkey exists and holds at least one
        ' value. An empty or missing slot disables both buttons.
        If RegKeyExists(CurrentUSR, sender.Text) AndAlso Registry.CurrentUser.OpenSubKey(CurrentUSR & sender.Text).ValueCount > 0 Then
            DeleteBTN.Enabled = True
            ' A slot stored with compression "None" has no archives to list, so extraction is
            ' switched off.
            If ComType = "None" Then
                With ExtractBTN
                    .Enabled = False
                End With
                With ExtractItems
                    .Enabled = False
                    .Visible = False
                End With
            Else
                tempExtractItems_List.Clear()
                ExtractItems_List.Clear()
                ' Registry values "4" and "11" of the slot hold its archive directory and backup
                ' archive directory. Both are scanned, and files from value 4 come first in the
                ' list.
                If Directory.Exists(Registry.GetValue(RegSTR & sender.Text, 4, Nothing)) Then
                    For Each DirectoryFile As String In Directory.GetFiles(Registry.GetValue(RegSTR & sender.Text, 4, Nothing))
                        For Each Extension As String In ZipExt
                            ' A file is added once for each ZipExt entry its name ends with, so a
                            ' name that matches two entries is listed twice.
                            If DirectoryFile.EndsWith(Extension) Then
                                tempExtractItems_List.Add(DirectoryFile)
                                ' The display name is the full path with the directory text
                                ' removed, which leaves a leading separator such as "\proj.zip".
                                ' ExtractItems_List keeps the full path at the same index.
                                ExtractItems.Items.Add(DirectoryFile.Replace(Registry.GetValue(RegSTR & sender.Text, 4, Nothing), ""))
                            End If
                        Next
                    Next
                End If
                If Directory.Exists(Registry.GetValue(RegSTR & sender.Text, 11, Nothing)) Then
                    For Each DirectoryFile As String In Directory.GetFiles(Registry.GetValue(RegSTR & sender.Text, 11, Nothing))
                        For Each Extension As String In ZipExt
                            If DirectoryFile.EndsWith(Extension) Then
                                tempExtractItems_List.Add(DirectoryFile)
                                ExtractItems.Items.Add(DirectoryFile.Replace(Registry.GetValue(RegSTR & sender.Text, 11, Nothing), ""))
                            End If
                        Next
                    Next
                End If
                ExtractItems_List = tempExtractItems_List
                With ExtractItems
                    If .Items.Count > 0 Then
                        .SelectedIndex = 0
                        ExtractBTN.Enabled = True
                    Else
                        ExtractBTN.Enabled = False
                    End If
                    ' The list stays hidden after a rebuild. Extract is what shows it, and
                    ' ExtractBTN is enabled only when at least one archive was found.
                    .Enabled = False
                    .Visible = False
                End With
            End If
        Else
            DeleteBTN.Enabled = False
            ExtractBTN.Enabled = False
            With ExtractItems
                .Enabled = False
                .Visible = False
            End With
        End If
        ' These run last so that they see the final button and list state set above.
        Slot_Select_Change(Select_Slot, e)
        Validate_Stage(Select_Slot, e)
    End Sub

    ''' <summary>
    ''' Left click deletes when DeleteBTN's trigger is not active; otherwise it only re-arms the
    ''' button. On Error Resume Next lets any failing step, such as a locked file or a bad index, be
    ''' skipped silently.
    ''' </summary>
    Private Sub Delete_Slot(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Left Then
            With sender
                If .IsTriggerActive = False Then
                    .IgnoreRightClick = True
                    .Link = False
                    ' Reloads the slot's settings without the display-path shortening done in
                    ' Slot_Navigation.
                    LoadProject_Reg(CurrentSlot, False)
                    ' When the archive list is open, only the selected archive file is deleted and
                    ' the list is refreshed. When the list is closed, the slot's whole registry
                    ' subkey is removed. If the list is enabled but not visible, or the reverse,
                    ' neither branch runs.
                    If ExtractItems.Enabled And ExtractItems.Visible Then
                        If File.Exists(ExtractItems_List(ExtractItems.SelectedIndex)) Then
                            File.Delete(ExtractItems_List(ExtractItems.SelectedIndex))
                            Update_ExtractItems(CurrentSlot)
                        End If
                    ElseIf Not ExtractItems.Enabled And Not ExtractItems.Visible Then
                        ' Passing False means a subkey that is already gone raises no error.
                        Registry.CurrentUser.DeleteSubKey(CurrentUSR & CurrentSlot, False)
                        ' After the slot is removed, selection moves to the first slot and the
                        ' stage is rebuilt for it.
                        Select_Slot.SelectedIndex = 0
                        Slot_Navigation(Select_Slot, New System.EventArgs)
                    End If
                Else
                    .IgnoreRightClick = False
                    .Link = True
                End If
            End With
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            sender.Link = False
        End If
    End Sub
    ''' <summary>
    ''' The first left click opens the archive list, and a second left click on an open list
    ''' extracts the selected archive. A right click closes the list.
    ''' </summary>
    Private Sub Extract(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            With ExtractItems
                If Not .Enabled And Not .Visible Then
                    ' An empty list cannot be opened, so control jumps to the same reset a right
                    ' click uses.
                    If .Items.Count <= 0 Then
                        GoTo ResetExtractPanel
                    Else
                        ' Rebuilding first makes the list and ExtractItems_List current before
                        ' they are shown. The label is then shortened to 200 so both fit.
                        Slot_Navigation(Select_Slot, New System.EventArgs())
                        Select_SlotLB.Height = 200
                        .Enabled = True
                        .Visible = True
                        ExtractBTN.IgnoreRightClick = False
                        .Text = Nothing
                        .SelectedIndex = 0
                        ' Replaces the slot summary with details of the first archive and shows
                        ' the password prompt if that archive has encrypted entries.
                        Archive_Navigation(ExtractItems, New System.EventArgs())
                        .Focus()
                    End If
                ElseIf .Enabled And .Visible Then
                    ' Any file name containing a dot passes this check, so extraction runs only
                    ' once an archive name is showing.
                    If .Text.Contains(".") Then
                        Dim ExtractPATH As New System.Windows.Forms.FolderBrowserDialog
                        ExtractPATH.RootFolder = System.Environment.SpecialFolder.Desktop
                        With ExtractPATH
                            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                Dim ArchiveLocation As String = GetFileLocation(ExtractItems.SelectedIndex)
                                ' SaveLocation is the chosen folder plus the archive's file name
                                ' minus its last extension. For example, "D:\Arch\proj.tar.bz2"
                                ' extracted to "C:\Out" gives "C:\Out\proj.tar".
                                Dim SaveLocation As String = ArchiveLocation.Substring(ArchiveLocation.LastIndexOfAny({"\"c, "/"c}))
                                SaveLocation = .SelectedPath & (SaveLocation.Remove(SaveLocation.LastIndexOf(".")))

                                ' The extension is read from the displayed text, not from the
                                ' stored path, and compared in lower case.
                                Dim Extension As String = ExtractItems.Text.Substring(ExtractItems.Text.LastIndexOf(".") + 1).ToLower
                                If Extension = "bz2" Then
                                    Using sourceStream As FileStream = File.OpenRead(ArchiveLocation)
                                        Using bzipStream As New Ionic.BZip2.BZip2InputStream(sourceStream)
                                            Using destStream As FileStream = File.Create(SaveLocation)
                                                ' Decompressed data is copied in 2,048-byte chunks
                                                ' until Read returns 0 at end of stream.
                                                Dim buffer(2047) As Byte
                                                Dim len As Integer = bzipStream.Read(buffer, 0, buffer.Length)
                                                Do While len > 0
                                                    destStream.Write(buffer, 0, len)
                                                    len = bzipStream.Read(buffer, 0, buffer.Length)
                                                Loop
                                            End Using
                                        End Using
                                    End Using
                                End If

                                If Extension = "zip" Then
                                    ' Zip entries keep their own names and are written under the
                                    ' chosen folder itself, not under SaveLocation.
                                    Extract_Password(ArchiveLocation, .SelectedPath, ComPassword)
                                ElseIf Extension = "gz" Then
                                    GZip_DecompressFile(ArchiveLocation, SaveLocation)
                                ElseIf Extension = "7z" Then
                                    SevenZip_DecompressFile(ArchiveLocation, SaveLocation)
                                End If
                            End If
                        End With
                    End If
                End If
            End With
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
' Also reached by the GoTo above when there is nothing to list.
ResetExtractPanel:
            Validate_Leave(ExtractItems, New System.EventArgs())
            With ExtractItems
                .Enabled = False
                .Visible = False
            End With
            ' Right clicks on ExtractBTN are ignored again until the list is next opened.
            ExtractBTN.IgnoreRightClick = True
            Slot_Navigation(Select_Slot, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Each entry is extracted on its own, overwriting existing files. A rejected password affects
    ''' only that entry, and the loop goes on to the next one.
    ''' </summary>
    Private Sub Extract_Password(ByVal File_Location As String, ByVal Save_Location As String, Optional ByVal Password As String = Nothing)
        Try
            ' Errors reading the archive, such as a missing or corrupt file, are shown in a
            ' message box.
            Using Archive As Zip.ZipFile = Zip.ZipFile.Read(File_Location)
                For Each e As Zip.ZipEntry In Archive
                    If e.UsesEncryption Then
                        Try
                            ' A non-empty password typed into a visible box overrides the one
                            ' passed in, so a retry uses the user's input.
                            If Stage1_EPassword.Visible And Not Stage1_EPassword.Text = Nothing Then Password = Stage1_EPassword.Text
                            e.ExtractWithPassword(Save_Location, Zip.ExtractExistingFileAction.OverwriteSilently, Password)
                            ' Action 4 hides and clears the password box but leaves its label as
                            ' it is.
                            Stage1_EPanel(4)
                        Catch BadPass As Zip.BadPasswordException
                            If Stage1_EPassword.Visible Then Validate_Invalid(Stage1_EPassword, New System.EventArgs)
                            ' The short pause keeps the invalid marking visible before action 2
                            ' clears the box and focuses it for another try.
                            Threading.Thread.Sleep(150)
                            Stage1_EPanel(2)
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    Else
                        e.Extract(Save_Location, Zip.ExtractExistingFileAction.OverwriteSilently)
                    End If
                Next
            End Using
        Catch exp As Exception
            MsgBox(exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mono's DomainUpDown keeps a stale selection and item text after Items.Clear, so the
    ''' selection is dropped and the items removed one by one.
    ''' </summary>
    Private Sub Clear_ExtractItems()
        ExtractItems.SelectedIndex = -1
        Do While ExtractItems.Items.Count > 0 : ExtractItems.Items.RemoveAt(0) : Loop
    End Sub

    ''' <summary>
    ''' Errors are ignored so that a selection of -1, which happens while the list is being cleared,
    ''' does not raise an out-of-range error.
    ''' </summary>
    Private Sub Archive_Navigation(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        ArchiveInfo(ExtractItems_List(ExtractItems.SelectedIndex), True)
    End Sub

    ''' <summary>
    ''' Valid only while ExtractItems_List is in step with ExtractItems. Both are filled together in
    ''' the same order.
    ''' </summary>
    Private Function GetFileLocation(ByVal Index As Integer) As String
        Return ExtractItems_List(Index)
    End Function

    ''' <summary>
    ''' Repeats Slot_Navigation's directory scan for the given slot but leaves the list open. If
    ''' nothing is left, it closes the list and disables extraction. Any error jumps to Skip and is
    ''' shown in a message box.
    ''' </summary>
    Private Sub Update_ExtractItems(ByVal Slot As String, Optional ByVal Clear_First As Boolean = True)
        On Error GoTo Skip
        If Clear_First Then Clear_ExtractItems()
        tempExtractItems_List.Clear()
        ExtractItems_List.Clear()

        If Directory.Exists(Registry.GetValue(RegSTR & Slot, 4, Nothing)) Then
            For Each DirectoryFile As String In Directory.GetFiles(Registry.GetValue(RegSTR & Slot, 4, Nothing))
                For Each Extension As String In ZipExt
                    If DirectoryFile.EndsWith(Extension) Then
                        tempExtractItems_List.Add(DirectoryFile)
                        ExtractItems.Items.Add(DirectoryFile.Replace(Registry.GetValue(RegSTR & Slot, 4, Nothing), ""))
                    End If
                Next
            Next
        End If
        If Directory.Exists(Registry.GetValue(RegSTR & Slot, 11, Nothing)) Then
            For Each DirectoryFile As String In Directory.GetFiles(Registry.GetValue(RegSTR & Slot, 11, Nothing))
                For Each Extension As String In ZipExt
                    If DirectoryFile.EndsWith(Extension) Then
                        tempExtractItems_List.Add(DirectoryFile)
                        ExtractItems.Items.Add(DirectoryFile.Replace(Registry.GetValue(RegSTR & Slot, 11, Nothing), ""))
                    End If
                Next
            Next
        End If

        ExtractItems_List = tempExtractItems_List
        ExtractItems.Update()
        If ExtractItems.Items.Count > 0 Then
            ExtractItems.Text = Nothing
            ExtractItems.SelectedIndex = 0
        Else
            ' A synthetic right click runs Extract's reset path, which hides the list and rebuilds
            ' the stage.
            Extract(ExtractBTN, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Right, 1, 0, 0, 0))
            ExtractBTN.Enabled = False
        End If
        ' Keeps the normal path from falling into the error handler.
        Exit Sub
Skip:
        MsgBox(ErrorToString)
    End Sub

    ''' <summary>
    ''' Slot here is the full path of an archive file. The label's colour changes only when
    ''' ChangeColor is True, which sets this file view apart from the slot summary.
    ''' </summary>
    Private Sub ArchiveInfo(ByVal Slot As String, Optional ByVal ChangeColor As Boolean = False)
        If ChangeColor Then Select_SlotLB.ForeColor = Color.SkyBlue
        Dim NFO As FileInfo = New FileInfo(Slot)
        Dim NFO_Path As String = NFO.DirectoryName
        Dim NFO_Extension As String = NFO.Extension
        Dim NFO_Size As String = NFO.Length
        ' A directory whose last separator is not its final character becomes "..." plus its last
        ' segment, so "D:\Backups\Proj" shows "...\Proj". A root such as "C:\" is left whole.
        If NFO_Path.LastIndexOfAny({"\"c, "/"c}) < NFO_Path.Count - 1 Then
            NFO_Path = "..." & NFO_Path.Substring(NFO_Path.LastIndexOfAny({"\"c, "/"c}))
        End If
        Select Case NFO_Extension.ToLower
            Case ".zip"
                NFO_Extension = "Zip Archive"
            Case ".bz2"
                NFO_Extension = "BZip Archive"
            Case ".gz"
                NFO_Extension = "GZip Archive"
            Case ".7z"
                NFO_Extension = "7Zip Archive"
            Case Else
                NFO_Extension = NFO.Extension
        End Select
        ' 1024 ^ 2 is 1,048,576; e.g. 1,572,864 bytes shows "1.50MB" and 2,048 bytes "2.00KB".
        ' CLng takes files of 2,147,483,648 bytes or more, which CInt cannot.
        If NFO_Size >= (1024 ^ 2) Then
            NFO_Size = Format(CLng(NFO_Size) / (1024 ^ 2), "#,0.00")
            NFO_Size &= "MB"
        ElseIf NFO_Size >= 1024 Then
            NFO_Size = Format(CLng(NFO_Size) / 1024, "#,0.00")
            NFO_Size &= "KB"
        Else
            NFO_Size = Format(CLng(NFO_Size), "#,0.00")
            NFO_Size &= "B"
        End If

        With Select_SlotLB
            ' Every occurrence of the extension text is removed from the name, not only the
            ' trailing one.
            .Text = "Archive Name:      " & NFO.Name.Replace(NFO.Extension, "") & vbNewLine & vbNewLine
            .Text &= "Directory:               " & NFO_Path & vbNewLine & vbNewLine
            .Text &= "File Type:                " & NFO_Extension & vbNewLine & vbNewLine
            .Text &= "Size:                        " & NFO_Size & vbNewLine & vbNewLine
            .Text &= "Creation Date:        " & NFO.CreationTime.ToString & vbNewLine & vbNewLine
            .Text &= "Modification Date:  " & NFO.LastWriteTime.ToString & vbNewLine & vbNewLine
            .Text &= "Last Access Date:  " & NFO.LastAccessTime
        End With

        ' For a zip, the first encrypted entry shows the password label. The input box is shown
        ' only when no password is stored in ComPassword. The method then returns early, so the
        ' panel is not reset.
        If NFO.FullName.ToLower.EndsWith(".zip") Then
            Using MyZip As Zip.ZipFile = Zip.ZipFile.Read(NFO.FullName)
                For Each e As Zip.ZipEntry In MyZip
                    If e.UsesEncryption Then
                        With Stage1_EPasswordLB
                            .Enabled = True
                            .Visible = True
                        End With
                        If ComPassword = Nothing Then
                            With Stage1_EPassword
                                .Enabled = True
                                .Visible = True
                            End With
                        End If
                        Exit Sub
                    End If
                Next
            End Using
        End If
        ' Reached for non-zip files and unencrypted zips. Action 1 hides the password box and
        ' label.
        Stage1_EPanel(1)
    End Sub

    ''' <summary>
    ''' EP_Action 2 opens the password box empty and focused. Every other action first hides and
    ''' clears the box, then action 1 also hides the label, 3 moves focus to the archive list, 4
    ''' leaves the label alone, and any other value toggles the label's visibility.
    ''' </summary>
    Private Sub Stage1_EPanel(Optional ByVal EP_Action As Integer = 0)
        On Error Resume Next
        If EP_Action <> 2 Then
            ' Validate_Leave runs both before and after the box is reset, so the box is in its
            ' normal state whether it held invalid input or not.
            Validate_Leave(Stage1_EPassword, New System.EventArgs())
            With Stage1_EPassword
                .Visible = False
                .Enabled = False
                .Text = Nothing
                .BackColor = Nothing
            End With
            Validate_Leave(Stage1_EPassword, New System.EventArgs())

            Select Case EP_Action
                Case 1
                Case 3
                    With ExtractItems
                        .Focus()
                    End With
                    Exit Sub
                Case 4
                    Exit Sub
                ' Covers the default 0: a hidden label is shown and the method returns; a visible
                ' label falls through and is hidden.
                Case Else
                    If Stage1_EPasswordLB.Visible = False Then
                        With Stage1_EPasswordLB
                            .Enabled = True
                            .Visible = True
                        End With
                        Exit Sub
                    End If
            End Select
            With Stage1_EPasswordLB
                .Enabled = False
                .Visible = False
            End With
        Else
            With Stage1_EPassword
                .Text = Nothing
                .Enabled = True
                .Visible = True
            End With
            With Stage1_EPasswordLB
                .Visible = True
                .Enabled = True
            End With
            ' Gives the password box the same handling a slot change gets, then focuses it for
            ' typing.
            Slot_Select_Change(Stage1_EPassword, New System.EventArgs)
            Stage1_EPassword.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Toggles the password prompt. When the label is hidden, the box is hidden and the label is
    ''' shown. When the label is visible, focus first moves to Select_Slot so it does not stay on a
    ''' control about to be hidden, then both are hidden.
    ''' </summary>
    Private Sub Stage1_EPanel_()
        On Error Resume Next
        If Stage1_EPasswordLB.Visible = False Then
            Stage1_EPassword.Visible = False
            Stage1_EPassword.Enabled = False
            Stage1_EPasswordLB.Enabled = True
            Stage1_EPasswordLB.Visible = True
        Else
            Validate_Leave(Stage1_EPassword, New System.EventArgs())
            Me.ActiveControl = Select_Slot
            Stage1_EPassword.Visible = False
            Stage1_EPassword.Enabled = False
            Stage1_EPasswordLB.Visible = False
            Stage1_EPasswordLB.Enabled = False
        End If
    End Sub

End Class
