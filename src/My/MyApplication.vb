' Handles application startup and unhandled exceptions. At startup the main form's CCS runs, then
' the command-line arguments are scanned in order, and the first /indc_ switch whose archive call
' finishes without throwing ends the scan. An unhandled exception shows an error box, removes the
' tray icon and ends the process.
Namespace My

    Partial Friend Class MyApplication

        'Used to check if there are any commands at startup
#Region "=--> Startup"

        Protected Friend Sub MA_Startup() Handles Me.Startup
            My.Forms.MilestoneArchiver.CCS()

            Dim cmds As System.Collections.ObjectModel.ReadOnlyCollection(Of String) _
                            = My.Application.CommandLineArgs
            ' If an archive call throws, the loop moves on to the next argument. If it finishes,
            ' the loop exits, so at most one switch takes effect.
            For i As Integer = 0 To cmds.Count - 1  ' Loop Through Commands
                If cmds(i).ToLower = "/indc_all" Then '=--> If command = reg key = Commence NOW!
                    Try
                        My.Forms.MilestoneArchiver.All_ArchiveMI()
                    Catch ex As Exception
                        Continue For
                    End Try
                    Exit For
                ElseIf cmds(i).ToLower = "/indc_slc" Then
                    Try
                        My.Forms.MilestoneArchiver.SLC_ArchiveMI()
                    Catch ex As Exception
                        Continue For
                    End Try
                    Exit For
                ElseIf cmds(i).ToLower.StartsWith("/indc_") Then
                    Try
                        ' Drops the six-character /indc_ prefix from the lowered argument, so
                        ' /INDC_Work gives the title work.
                        Dim Title As String = cmds(i).ToLower.Remove(0, 6)
                        ' Slot keys use two-digit numbers, so slot 7 becomes Slot : 07 and slot 12
                        ' stays Slot : 12.
                        For SlotNumber As Integer = 1 To 15
                            Dim slotcheck As String = "Slot : "
                            If SlotNumber < 10 Then
                                slotcheck = slotcheck & "0" & SlotNumber
                            Else
                                slotcheck = slotcheck & SlotNumber
                            End If
                            If MA.RegKeyExists(My.Forms.MilestoneArchiver.CurrentUSR, slotcheck) = True Then '= If SLOT:
                                If MA.RegValExists(My.Forms.MilestoneArchiver.CurrentUSR & slotcheck, 1) = True Then '== IF TITLE VAL Exist
                                    ' Value 1 of the slot key holds its title, and it is lowered
                                    ' so the match ignores case.
                                    If Microsoft.Win32.Registry.CurrentUser.OpenSubKey(My.Forms.MilestoneArchiver.CurrentUSR & slotcheck).GetValue("1", Nothing).ToString.ToLower = Title Then
                                        My.Forms.MilestoneArchiver.IND_ArchiveMI(slotcheck)
                                        ' The first matching slot is archived and all further
                                        ' argument handling stops.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        Continue For
                    End Try
                    ' Reached when no slot title matches, and this also ends the scan.
                    Exit For
                End If
            Next
        End Sub
#End Region

        'Used to report mishaps :)
#Region "=--> Exceptions"

        Protected Friend Sub MA_Exception() Handles Me.UnhandledException
            MessageBox.Show("Fatal Program Error", "MA 2.0 - Fatal Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The tray icon is disposed before End so that it does not stay behind in the
            ' notification area.
            My.Forms.MilestoneArchiver.MA_NotificationIcon.Dispose()
            End
        End Sub

#End Region

    End Class
End Namespace
