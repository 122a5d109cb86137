' Archives up to 15 project slots stored in the registry, either on a timer schedule or on request
' from the tray menu. Each archive is a plain copy, a .bz2, .gz or .7z file, or a Zip archive,
' named after the project with a sequence number. The ALL, SLC and IND request threads pass their
' slots one at a time to Archive_Slot. Archive_Slot starts Create_Archive on a new thread that
' carries the caller's name, then suspends the caller until Create_Archive resumes it after
' success or failure. The timer handler instead starts an unnamed Create_Archive thread for each
' due slot and does not wait for it. Slot settings live in numbered values under RegSTR, with
' value "7.5" holding each slot's next due time or monthly flag.
Imports Microsoft.Win32
Imports System.IO
Imports System.Diagnostics
Imports Ionic.Zip
Imports Ionic.Zlib
Imports Ionic.BZip2
Imports System.ComponentModel
Imports System.Threading
Partial Public Class MilestoneArchiver
    Inherits System.Windows.Forms.Form

#Region "Functions - Auto-Archive Procedures"
    ''' <summary>
    ''' Toggles auto-archive suspension. A checked item means archiving is suspended, so the timer
    ''' is started and the registry flag cleared; otherwise the timer is stopped and the flag set to
    ''' 1. Errors from either step are swallowed.
    ''' </summary>
    Private Sub AASuspend_MA()
        If MA_ContextMenu.MenuItems.ContainsKey("Item_SusArchive") = True Then
            If MA_ContextMenu.MenuItems.Item("Item_SusArchive").Checked = True Then
                Try
                    AutoArchive.Start()
                    Registry.SetValue(RegSTR, "Suspend Auto-Archive", 0, RegistryValueKind.DWord)
                Catch ex As Exception

                End Try
            Else
                Try
                    AutoArchive.Stop()
                    Registry.SetValue(RegSTR, "Suspend Auto-Archive", 1, RegistryValueKind.DWord)
                Catch ex As Exception

                End Try
            End If
            ' The check mark is taken from AASuspend_Boo after LoadRegKey runs, not from the
            ' branch taken above.
            LoadRegKey()
            MA_ContextMenu.MenuItems.Item("Item_SusArchive").Checked = AASuspend_Boo
        End If
    End Sub
    ''' <summary>
    ''' Runs on every timer tick and checks all 15 slots. A slot is archived only when it is
    ''' occupied, has values 1, 2, 3, 4, 6 and 7, and its schedule says it is due. Its next due time
    ''' is written before the archive thread starts, so later ticks do not start it again.
    ''' </summary>
    Public Sub AutoArchive_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoArchive.Tick
        Dim SlotToLoad As String = "Slot : 01"
        For i As Integer = 1 To 15
            ' Keys are zero-padded to two digits: i = 7 gives "Slot : 07" and i = 12 gives "Slot :
            ' 12".
            If i >= 10 Then
                SlotToLoad = "Slot : " & i
            Else
                SlotToLoad = "Slot : 0" & i
            End If
            If MA.RegKeyExists(CurrentUSR, SlotToLoad) = True Then
                If Registry.GetValue(RegSTR & "\" & SlotToLoad, "", Nothing) = "[Occupied]" Then
                    ' Value 5 is not required here. A slot missing any listed value is not
                    ' scheduled and gets the balloon in the Else branch instead.
                    If Not Registry.GetValue(RegSTR & "\" & SlotToLoad, "1", Nothing) Is Nothing And Not Registry.GetValue(RegSTR & "\" & SlotToLoad, "2", Nothing) Is Nothing And Not Registry.GetValue(RegSTR & "\" & SlotToLoad, "3", Nothing) Is Nothing And Not Registry.GetValue(RegSTR & "\" & SlotToLoad, "4", Nothing) Is Nothing And Not Registry.GetValue(RegSTR & "\" & SlotToLoad, "6", Nothing) Is Nothing And Not Registry.GetValue(RegSTR & "\" & SlotToLoad, "7", Nothing) Is Nothing Then
                        ' Value 6 picks the schedule kind, compared case-insensitively, and "none"
                        ' or an unknown kind never archives. Value 7 holds the period or time for
                        ' that kind.
                        Select Case Registry.GetValue(RegSTR & "\" & SlotToLoad, "6", "None").ToString.ToLower
                            Case "none"
                                Continue For
                            Case "minute"
                                ' A missing or unparsable due time is set to now, so the first
                                ' tick after a minute schedule is configured archives at once.
                                If Not IsDate(Registry.GetValue(RegSTR & "\" & SlotToLoad, "7.5", Nothing)) Then
                                    Registry.SetValue(RegSTR & "\" & SlotToLoad, "7.5", DateTime.Now)
                                End If
                                If DateTime.Compare(DateTime.Now, DateTime.Parse(Registry.GetValue(RegSTR & "\" & SlotToLoad, "7.5", DateTime.Now))) >= 0 Then
                                    ' The next due time is now plus value 7 minutes, with 15 as
                                    ' the default. With 15 stored, a slot due at 10:00 that is
                                    ' ticked at 10:02 becomes due at 10:17, so lateness carries
                                    ' forward.
                                    Registry.SetValue(RegSTR & "\" & SlotToLoad, "7.5", DateTime.Now.AddMinutes(Registry.GetValue(RegSTR & "\" & SlotToLoad, "7", 15)))
                                Else
                                    Continue For
                                End If
                            Case "hour"
                                If Not IsDate(Registry.GetValue(RegSTR & "\" & SlotToLoad, "7.5", Nothing)) Then
                                    Registry.SetValue(RegSTR & "\" & SlotToLoad, "7.5", DateTime.Now)
                                End If
                                If DateTime.Compare(DateTime.Now, DateTime.Parse(Registry.GetValue(RegSTR & "\" & SlotToLoad, "7.5", DateTime.Now))) >= 0 Then
                                    ' As for minutes, but value 7 counts hours, with 3 as the
                                    ' default.
                                    Registry.SetValue(RegSTR & "\" & SlotToLoad, "7.5", DateTime.Now.AddHours(Registry.GetValue(RegSTR & "\" & SlotToLoad, "7", 3)))
                                Else
                                    Continue For
                                End If
                            Case "daily"
                                If Not IsDate(Registry.GetValue(RegSTR & "\" & SlotToLoad, "7.5", Nothing)) Then
                                    Registry.SetValue(RegSTR & "\" & SlotToLoad, "7.5", DateTime.Now)
                                End If
                                If DateTime.Compare(DateTime.Now, DateTime.Parse(Registry.GetValue(RegSTR & "\" & SlotToLoad, "7.5", DateTime.Now))) >= 0 Then
                                    Dim AddSetPeriod As String = Registry.GetValue(RegSTR & "\" & SlotToLoad, "7", "12:00")
                                    AddSetPeriod &= ":00"
                                    ' DateTime.Parse of a bare time gives today's date. So "12:00"
                                    ' becomes "12:00:00" and the next due time is tomorrow at
                                    ' noon, whatever time the tick ran.
                                    Dim NextDue As Date = DateTime.Parse(AddSetPeriod).AddDays(1)
                                    Registry.SetValue(RegSTR & "\" & SlotToLoad, "7.5", NextDue)
                                Else
                                    Continue For
                                End If
                            Case "weekly"
                                Try
                                    ' Value 7 must be exactly nine characters, such as "Sun
                                    ' 12:00". Its first three letters are matched against the
                                    ' current day's English name, so the slot archives only on
                                    ' that weekday.
                                    If Registry.GetValue(RegSTR & SlotToLoad, "7", Nothing).ToString.Length = 9 Then
                                        If DateTime.Now.DayOfWeek.ToString.ToLower.Substring(0, 3) = Registry.GetValue(RegSTR & SlotToLoad, "7", Nothing).ToString.ToLower.Substring(0, 3) Then
                                            ' When value 7.5 is missing, the default of now makes
                                            ' the slot due at once.
                                            If DateTime.Compare(DateTime.Now, DateTime.Parse(Registry.GetValue(RegSTR & "\" & SlotToLoad, "7.5", DateTime.Now))) >= 0 Then
                                                Dim AddSetPeriod As String = Registry.GetValue(RegSTR & SlotToLoad, "7", "Sun 12:00")
                                                ' Remove(0, 4) drops the day and the space: "Sun
                                                ' 12:00" becomes "12:00", then "12:00:00". The next
                                                ' due time is one week after today at that time.
                                                AddSetPeriod = AddSetPeriod.Remove(0, 4)
                                                AddSetPeriod &= ":00"
                                                Dim NextDue As Date = DateTime.Parse(AddSetPeriod).AddDays(7)
                                                Registry.SetValue(RegSTR & "\" & SlotToLoad, "7.5", NextDue)
                                            Else
                                                Continue For
                                            End If
                                        Else
                                            Continue For
                                        End If
                                    Else
                                        Continue For
                                    End If
                                Catch ex As Exception
                                    ' Any error while reading or parsing the weekly setting shows
                                    ' a message box on the tick and skips the slot.
                                    MsgBox("Error - Weekly")
                                    Continue For
                                End Try
                            Case "monthly"
                                ' Value 7 reads "DD HH:mm", eight characters with a two-digit day;
                                ' the default "15 12:00" means the 15th at noon. Here value 7.5 is
                                ' a "0"/"1" flag marking this month's run as done, not a date.
                                Dim ArchiveString As String = Registry.GetValue(RegSTR & "\" & SlotToLoad, "7", "15 12:00")
                                If ArchiveString.Length = 8 Then
                                    ' Once the configured day is over, the flag is reset to "0" so
                                    ' next month's run can fire. On day 6 with "05 09:30", or on
                                    ' the 1st with "31 09:30", the flag goes back to "0".
                                    If Registry.GetValue(RegSTR & "\" & SlotToLoad, "7.5", 0) = 1 Then
                                        If DateTime.Now.Day <> ArchiveString.Substring(0, 2) Then
                                            Registry.SetValue(RegSTR & "\" & SlotToLoad, "7.5", "0", RegistryValueKind.String)
                                        End If
                                        Continue For
                                    Else
                                        If DateTime.Now.Day = ArchiveString.Substring(0, 2) Then
                                            ' The due moment is built from the current year and
                                            ' month plus the stored day and time. With "05 09:30"
                                            ' on the 5th, the first tick at or after 09:30
                                            ' archives and sets the flag to "1", so later ticks
                                            ' that day skip the slot.
                                            If DateTime.Compare(DateTime.Now, DateTime.Parse(DateTime.Now.Year & "-" & DateTime.Now.Month & "-" & ArchiveString.Substring(0, 2) & " " & ArchiveString.Substring(3, 5))) >= 0 Then
                                                Registry.SetValue(RegSTR & "\" & SlotToLoad, "7.5", "1", RegistryValueKind.String)
                                            Else
                                                Continue For
                                            End If
                                        Else
                                            Continue For
                                        End If
                                    End If
                                Else
                                    Continue For
                                End If
                            Case Else : Continue For
                        End Select
                        ' The thread is given no Name, so none of the SLC, IND or ALL cases in
                        ' Create_Archive match it. A scheduled run therefore resumes nothing and
                        ' shows no failure balloon.
                        Control.CheckForIllegalCrossThreadCalls = False
                        Dim Archival_Thread As New Threading.Thread(AddressOf Create_Archive)
                        ' The thread runs at lowest priority while the form is shown and at
                        ' highest while it is hidden.
                        If Me.Visible = True Then
                            Archival_Thread.Priority = ThreadPriority.Lowest
                        Else
                            Archival_Thread.Priority = ThreadPriority.Highest
                        End If
                        Archival_Thread.Start(SlotToLoad)
                    Else
                        ' The balloon names the slot by value 1, falling back to the slot key when
                        ' value 1 is missing.
                        Me.MA_NotificationIcon.ShowBalloonTip(5000, Nothing, "Archive could not be performed on " & Registry.GetValue(Me.RegSTR & "\" & SlotToLoad, 1, SlotToLoad), ToolTipIcon.None)
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds one slot's output from the array filled by tempLoadProject_Reg: index 0 is the base
    ''' name, 1 is "file" or "folder", 2 the source, 3 and 4 the primary and fallback save folders,
    ''' 5 the format, 6 the level, 7 the encryption and 8 its password.
    ''' </summary>
    Public Sub Create_Archive(ByVal Slot As String)
        Control.CheckForIllegalCrossThreadCalls = False
        Dim tempLoadArray(10) As String
        Dim SequenceNo As String = Nothing
        Dim SaveLoc As String
        tempLoadProject_Reg(Slot, tempLoadArray)
        ' An empty source skips all work and falls through to the failure handling below the If.
        If tempLoadArray(2) = Nothing Then
        Else
            ' And binds tighter than Or, so this aborts when a "file" source file or a "folder"
            ' source directory is missing. Any other kind passes this check.
            If tempLoadArray(1).ToLower = "file" And Not FileIO.FileSystem.FileExists(tempLoadArray(2)) Or tempLoadArray(1).ToLower = "folder" And Not FileIO.FileSystem.DirectoryExists(tempLoadArray(2)) Then
                GoTo All_Thread_Aborted
            End If
            ' Index 3 is used if it names an existing folder. Otherwise, including when it is
            ' empty, index 4 is tried through FallbackSC, and the archive is abandoned if that is
            ' empty or missing too.
            If tempLoadArray(3) = Nothing Then
FallbackSC:
                If tempLoadArray(4) = Nothing Then
                    GoTo All_Thread_Aborted
                Else
                    If FileIO.FileSystem.DirectoryExists(tempLoadArray(4)) Then
                        SaveLoc = tempLoadArray(4)
                    Else
                        GoTo All_Thread_Aborted
                    End If
                End If
            Else
                If FileIO.FileSystem.DirectoryExists(tempLoadArray(3)) Then
                    SaveLoc = tempLoadArray(3)
                Else
                    GoTo FallbackSC
                End If
            End If
            SequenceNo = GetSequenceNo(Slot, SaveLoc, tempLoadArray(0))
            ' With save folder "D:\Backups", name "Notes" and sequence 3, this gives
            ' "D:\Backups\Notes-3". Each format then appends its own extension.
            SaveLoc &= "\" & tempLoadArray(0) & "-" & SequenceNo
            Select Case tempLoadArray(5).ToLower
                Case "none"
                    Select Case tempLoadArray(1).ToLower
                        Case "file"
                            ' A copied file keeps the source's extension, so "report.docx" yields
                            ' "Notes-3.docx". A copied folder gets no extension.
                            FileIO.FileSystem.CopyFile(tempLoadArray(2), SaveLoc & FileIO.FileSystem.GetFileInfo(tempLoadArray(2)).Extension)
                        Case "folder"
                            FileIO.FileSystem.CopyDirectory(tempLoadArray(2), SaveLoc)
                    End Select
                Case "bzip"
                    ' BZip2, GZip and 7-Zip are applied to single files only; a folder slot with
                    ' any of them jumps to the Zip branch instead.
                    If tempLoadArray(1).ToLower = "folder" Then
                        GoTo ZipArchive
                    ElseIf tempLoadArray(1).ToLower = "file" Then
                        BZip_CompressFile(tempLoadArray(2), SaveLoc & FileIO.FileSystem.GetFileInfo(tempLoadArray(2)).Extension & ".bz2")
                    End If
                Case "zip"
ZipArchive:
                    Using Archive As New Ionic.Zip.ZipFile
                        Dim ArchEntry As Ionic.Zip.ZipEntry, arcInt As Integer
                        With Archive
                            Select Case tempLoadArray(1).ToLower
                                Case "file"
                                    ' A file is stored at the archive root. A folder is stored
                                    ' under its last path segment, taken together with its leading
                                    ' separator, so "C:\Work\Proj" becomes "\Proj".
                                    .AddFile(tempLoadArray(2), "")
                                Case "folder"
                                    .AddDirectory(tempLoadArray(2), tempLoadArray(2).Substring(tempLoadArray(2).LastIndexOfAny({"\"c, "/"c})))
                            End Select
                            ' Every entry gets BZip2 compression and the level named in index 6,
                            ' with unknown levels falling back to Level5. AES-256 is applied only
                            ' when index 7 is "aes 256-bit" and a password is present.
                            For arcInt = 0 To .Count - 1
                                ArchEntry = Archive(arcInt)
                                ArchEntry.CompressionMethod = CompressionMethod.BZip2
                                Select Case tempLoadArray(6).ToLower
                                    Case "very low"
                                        ArchEntry.CompressionLevel = CompressionLevel.BestSpeed
                                    Case "low"
                                        ArchEntry.CompressionLevel = Ionic.Zlib.CompressionLevel.Level3
                                    Case "medium"
                                        ArchEntry.CompressionLevel = Ionic.Zlib.CompressionLevel.Level5
                                    Case "high"
                                        ArchEntry.CompressionLevel = Ionic.Zlib.CompressionLevel.Level7
                                    Case "insane"
                                        ArchEntry.CompressionLevel = Ionic.Zlib.CompressionLevel.BestCompression
                                    Case Else
                                        ArchEntry.CompressionLevel = Ionic.Zlib.CompressionLevel.Level5
                                End Select
                                If tempLoadArray(7).ToLower = "aes 256-bit" And tempLoadArray(8) <> Nothing Then
                                    ArchEntry.Encryption = Ionic.Zip.EncryptionAlgorithm.WinZipAes256
                                    ArchEntry.Password = tempLoadArray(8)
                                End If
                            Next
                            .Comment = "Milestone Archive of '" & tempLoadArray(0) & "'."
                            ' The library stages the archive in the system temp folder before
                            ' writing it with the extension held in ZipExt(1).
                            .TempFileFolder = FileIO.SpecialDirectories.Temp
                            .Save(SaveLoc & ZipExt(1))
                        End With
                    End Using
                Case "gzip"
                    If tempLoadArray(1).ToLower = "folder" Then
                        GoTo ZipArchive
                    ElseIf tempLoadArray(1).ToLower = "file" Then
                        ' Uses the same level names and Level5 fallback as the Zip entries.
                        Dim GZip_CompressLevel As Ionic.Zlib.CompressionLevel
                        Select Case tempLoadArray(6).ToLower
                            Case "very low"
                                GZip_CompressLevel = CompressionLevel.BestSpeed
                            Case "low"
                                GZip_CompressLevel = Ionic.Zlib.CompressionLevel.Level3
                            Case "medium"
                                GZip_CompressLevel = Ionic.Zlib.CompressionLevel.Level5
                            Case "high"
                                GZip_CompressLevel = Ionic.Zlib.CompressionLevel.Level7
                            Case "insane"
                                GZip_CompressLevel = Ionic.Zlib.CompressionLevel.BestCompression
                            Case Else
                                GZip_CompressLevel = Ionic.Zlib.CompressionLevel.Level5
                        End Select
                        GZip_CompressFile(tempLoadArray(2), SaveLoc & FileIO.FileSystem.GetFileInfo(tempLoadArray(2)).Extension & ".gz", GZip_CompressLevel)
                    End If
                Case "7zip"
                    If tempLoadArray(1).ToLower = "folder" Then
                        GoTo ZipArchive
                    ElseIf tempLoadArray(1).ToLower = "file" Then
                        SevenZip_CompressFile(tempLoadArray(2), SaveLoc & FileIO.FileSystem.GetFileInfo(tempLoadArray(2)).Extension & ".7z")
                    End If
            End Select
            ' Reaching this point means the output was written. The caller named by this thread's
            ' name is resumed only if it is actually suspended.
            Select Case Threading.Thread.CurrentThread.Name
                Case "SLC"
                    If SLC_Thread.ThreadState = Threading.ThreadState.Suspended Then
                        SLC_Thread.Resume()
                    End If
                Case "IND"
                    If IND_Thread.ThreadState = Threading.ThreadState.Suspended Then
                        IND_Thread.Resume()
                    End If
                Case "ALL"
                    If ALL_Thread.ThreadState = Threading.ThreadState.Suspended Then
                        ALL_Thread.Resume()
                    End If
            End Select
            Exit Sub
        End If
' On failure the tray icon shows the failed image for two seconds with a balloon naming the
' project, or the slot key when no name was loaded. The busy icon then returns for one second
' before the caller is resumed. The three cases differ only in which thread they resume.
All_Thread_Aborted:
        Select Case Threading.Thread.CurrentThread.Name
            Case "SLC"
                OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.busyIco_failed)
                If tempLoadArray(0) <> Nothing Then
                    OnTray(Sub() MA_NotificationIcon.ShowBalloonTip(5000, "", tempLoadArray(0) & " - Archive Failed", ToolTipIcon.None))
                Else
                    OnTray(Sub() MA_NotificationIcon.ShowBalloonTip(2000, "", Slot & " - Archive Failed", ToolTipIcon.None))
                End If
                Threading.Thread.Sleep(2000)
                OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.busyIco)
                Threading.Thread.Sleep(1000)
                If SLC_Thread.ThreadState = Threading.ThreadState.Suspended Then
                    SLC_Thread.Resume()
                End If
            Case "IND"
                OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.busyIco_failed)
                If tempLoadArray(0) <> Nothing Then
                    OnTray(Sub() MA_NotificationIcon.ShowBalloonTip(5000, "", tempLoadArray(0) & " - Archive Failed", ToolTipIcon.None))
                Else
                    OnTray(Sub() MA_NotificationIcon.ShowBalloonTip(2000, "", Slot & " - Archive Failed", ToolTipIcon.None))
                End If
                Threading.Thread.Sleep(2000)
                OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.busyIco)
                Threading.Thread.Sleep(1000)
                If IND_Thread.ThreadState = Threading.ThreadState.Suspended Then
                    IND_Thread.Resume()
                End If
            Case "ALL"
                OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.busyIco_failed)
                If tempLoadArray(0) <> Nothing Then
                    OnTray(Sub() MA_NotificationIcon.ShowBalloonTip(5000, "", tempLoadArray(0) & " - Archive Failed", ToolTipIcon.None))
                Else
                    OnTray(Sub() MA_NotificationIcon.ShowBalloonTip(2000, "", Slot & " - Archive Failed", ToolTipIcon.None))
                End If
                Threading.Thread.Sleep(2000)
                OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.busyIco)
                Threading.Thread.Sleep(1000)
                If ALL_Thread.ThreadState = Threading.ThreadState.Suspended Then
                    ALL_Thread.Resume()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Picks N for Name-N in SaveLocation, and returns the Integer as a String. Registry values 2,
    ''' 3 and 5 give the slot's type, source path and format, from which it works out the extension
    ''' the output will have. A file Name-N.ext and a folder Name-N both count as taken.
    ''' </summary>
    Private Function GetSequenceNo(ByVal Slot As String, ByVal SaveLocation As String, ByVal FileName As String) As String
        ' The first number from 1 upward that is unused is taken, probing up to the file count
        ' minus one; otherwise the file count plus one, or the first unused number above it, is
        ' returned. With 4 files present, TotalLocalFiles is 5, numbers 1 to 3 are probed, and 5
        ' is returned if all of them are taken.
        Dim TotalLocalFiles As Integer = FileIO.FileSystem.GetFiles(SaveLocation).Count + FileIO.FileSystem.GetDirectories(SaveLocation).Count + 1
        If SaveLocation.EndsWith("\") = False Then
            SaveLocation &= "\"
        End If
        Dim IteratedPath As String = SaveLocation & FileName & "-"
        Dim Extension As String
        ' For a "File" slot whose format is not exactly "Zip", the extension is the source's own
        ' plus the compression suffix, so "a.txt" with "bzip" gives ".txt.bz2". A folder slot uses
        ' "" for "none", ".zip" for "zip", and no extension otherwise.
        If Registry.GetValue(RegSTR & Slot, 2, Nothing) = "File" Then
            If Registry.GetValue(RegSTR & Slot, 5, Nothing) = "Zip" = False Then
                If Registry.GetValue(RegSTR & Slot, 3, Nothing) = Nothing = False Then
                    Dim tempPath As String = Registry.GetValue(RegSTR & Slot, 3, Nothing)
                    If tempPath.Contains(".") Then
                        Extension = FileIO.FileSystem.GetFileInfo(tempPath).Extension
                    End If
                    Select Case Registry.GetValue(RegSTR & Slot, 5, Nothing).ToString.ToLower
                        Case "bzip"
                            Extension &= ".bz2"
                        Case "gzip"
                            Extension &= ".gz"
                        Case "7zip"
                            Extension &= ".7z"
                    End Select
                End If
            Else
                Extension = ".zip"
            End If
        Else
            Select Case Registry.GetValue(RegSTR & Slot, 5, Nothing).ToString.ToLower
                Case "none"
                    Extension = ""
                Case "zip"
                    Extension = ".zip"
            End Select
        End If
        ' This loop fills gaps: if Notes-1 was deleted while Notes-2 remains, 1 is reused.
        For i As Integer = 1 To TotalLocalFiles - 2 Step 1
            If File.Exists(IteratedPath & i & Extension) = False And Directory.Exists(IteratedPath & i) = False Then
                Return i
            End If
        Next
        ' Beyond the probed range, the number starts at the entry count plus one and rises until
        ' neither a file nor a folder with that number exists.
        Do While File.Exists(IteratedPath & TotalLocalFiles & Extension) Or Directory.Exists(IteratedPath & TotalLocalFiles)
            TotalLocalFiles += 1
        Loop
        Return TotalLocalFiles
    End Function
    ''' <summary>
    ''' Refuses to start while AutoArchive_Background is busy. Otherwise it stops the timer, starts
    ''' InduceArchive_Background, and restarts the timer only when the suspend item is unchecked.
    ''' </summary>
    Protected Friend Sub Induce_Archive()
        If AutoArchive_Background.IsBusy = False Then
            AutoArchive.Stop()
            InduceArchive_Background.RunWorkerAsync()
            If MA_ContextMenu.MenuItems.ContainsKey("Item_SusArchive") Then
                ' A suspended auto-archive stays stopped.
                If Not MA_ContextMenu.MenuItems("Item_SusArchive").Checked Then
                    AutoArchive.Start()
                Else
                    AutoArchive.Stop()
                End If
            End If
        Else
            MA_NotificationIcon.ShowBalloonTip(5000, Nothing, "Archival in process, please try again later.", ToolTipIcon.None)
        End If
    End Sub
    ''' <summary>
    ''' Each of these three methods stores a new request thread in the field that Create_Archive
    ''' resumes by name. Any error while starting the thread is ignored.
    ''' </summary>
    Protected Friend Sub All_ArchiveMI()
        Try
            ALL_Thread = New Thread(AddressOf ALL_Arch)
            ALL_Thread.Start()
        Catch ex As Exception
        End Try
    End Sub
    Protected Friend Sub SLC_ArchiveMI()
        Try
            SLC_Thread = New Thread(AddressOf SLC_Arch)
            SLC_Thread.Start()
        Catch ex As Exception
        End Try
    End Sub
    Protected Friend Sub IND_ArchiveMI(ByVal Slot As String)
        Try
            IND_Thread = New Thread(AddressOf IND_Arch)
            IND_Thread.Start(Slot)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The Archive submenu items keep their slot key in Tag.
    ''' </summary>
    Private Sub Individual_Archive(ByVal sender As Object, ByVal e As EventArgs)
        IND_ArchiveMI(sender.Tag)
    End Sub
    ''' <summary>
    ''' Asks which saved projects to archive, remembers the choice for /indc_slc and archives them.
    ''' </summary>
    Private Sub Load_Archive_File(ByVal sender As Object, ByVal e As EventArgs)
        ' The remembered selection is read first, so slots whose key appears in it start out
        ' checked.
        ArchRemember_STR = Registry.GetValue(ConfigSTR, "ArchRemember", "")
        Dim Selector As New Form With {.Text = "Selective Archive", .ClientSize = New Size(220, 250), .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False, .StartPosition = FormStartPosition.CenterScreen}
        Dim Projects As New CheckedListBox With {.CheckOnClick = True, .Location = New Point(6, 6), .Size = New Size(208, 206)}
        Dim Archive_BTN As New Button With {.DialogResult = DialogResult.OK, .Location = New Point(73, 218), .Text = "Archive"}
        For i As Integer = 1 To 15
            ' Items read "Slot : 01 - Name"; the first nine characters are the slot key.
            ProjectSelector_STR = "Slot : " & Format(i, "00")
            If Registry.GetValue(RegSTR & ProjectSelector_STR, "", Nothing) = "[Occupied]" Then
                ' Only occupied slots are listed, labelled with their value 1.
                Projects.Items.Add(ProjectSelector_STR & " - " & Registry.GetValue(RegSTR & ProjectSelector_STR, 1, Nothing), ArchRemember_STR.Contains(ProjectSelector_STR))
            End If
        Next
        Selector.Controls.AddRange(New Control() {Projects, Archive_BTN})
        Selector.AcceptButton = Archive_BTN
        ' Closing the dialog any other way leaves the remembered selection unchanged and archives
        ' nothing.
        If Selector.ShowDialog() = DialogResult.OK Then
            ' Substring(0, 9) cuts "Slot : 03 - Notes" back to "Slot : 03". The keys are joined
            ' with SlotSeparator, which SLC_Arch splits on.
            ArchRemember_STR = String.Join(SlotSeparator, Projects.CheckedItems.Cast(Of String).Select(Function(Item) Item.Substring(0, 9)))
            Registry.SetValue(ConfigSTR, "ArchRemember", ArchRemember_STR)
            SLC_ArchiveMI()
        End If
        Selector.Dispose()
    End Sub
    ''' <summary>
    ''' Archives one slot on a thread named for the caller, then suspends the caller until
    ''' Create_Archive resumes it. The archive starts only once the caller is suspended, so that
    ''' a quick archive cannot end before there is anything to resume.
    ''' </summary>
    Private Sub Archive_Slot(ByVal Slot As String, ByVal Caller As String)
        Control.CheckForIllegalCrossThreadCalls = False
        Dim Archival_Thread As New Thread(AddressOf Create_Archive) With {.Name = Caller}
        Dim Waiting As Thread = Thread.CurrentThread
        ThreadPool.QueueUserWorkItem(Sub()
                                         ' The pool thread polls every millisecond until the
                                         ' caller's state reads Suspended.
                                         Do Until Waiting.ThreadState = Threading.ThreadState.Suspended : Thread.Sleep(1) : Loop
                                         Archival_Thread.Start(Slot)
                                     End Sub)
        ' This returns only after Create_Archive resumes this thread, so each caller handles its
        ' slots strictly one after another.
        Thread.CurrentThread.Suspend()
    End Sub
    ''' <summary>
    ''' Makes a tray change on the thread that runs the message loop, which the archive threads
    ''' wait for: Mono's NotifyIcon is not safe to change from another thread.
    ''' </summary>
    Private Sub OnTray(ByVal Change As MethodInvoker)
        ' Invoke blocks the calling thread until the change has run on the form's thread, and it
        ' requires the form's handle to exist.
        Invoke(Change)
    End Sub
    Private Sub IND_Arch(ByVal Slot As Object)
        ' The busy icon stays until Archive_Slot returns, which is after the archive has either
        ' finished or failed. The normal icon is then restored.
        OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.busyIco)
        Archive_Slot(Slot, "IND")
        OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.Ebony_Ivory)
    End Sub
    Private Sub ALL_Arch()
        OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.busyIco)
        ' Slots are archived in order from 01 to 15, skipping unoccupied ones, and each waits for
        ' the one before it to finish.
        For i As Integer = 1 To 15
            Dim Slot As String = "Slot : " & Format(i, "00")
            If Registry.GetValue(RegSTR & Slot, "", Nothing) = "[Occupied]" Then Archive_Slot(Slot, "ALL")
        Next
        OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.Ebony_Ivory)
    End Sub
    ''' <summary>
    ''' Archives the remembered selection, then shuts the computer down when SLC_Shutdown is set.
    ''' </summary>
    Private Sub SLC_Arch()
        ArchRemember_STR = Registry.GetValue(ConfigSTR, "ArchRemember", "")
        ' Empty entries are dropped, so an empty remembered selection archives nothing but still
        ' changes the icons and can still shut down.
        SLC = ArchRemember_STR.Split(New String() {SlotSeparator}, StringSplitOptions.RemoveEmptyEntries)
        OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.busyIco)
        For Each Slot As String In SLC
            Archive_Slot(Slot, "SLC")
        Next
        OnTray(Sub() MA_NotificationIcon.Icon = My.Resources.Ebony_Ivory)
        ' Any nonzero SLC_Shutdown value runs the Windows shutdown command with no delay. This
        ' happens after every selected slot has been handled, including failed ones.
        If CBool(Registry.GetValue(ConfigSTR, "SLC_Shutdown", 0)) Then Process.Start("shutdown", "-s -t 00")
    End Sub
#End Region

End Class
