' Stand-in for one member that fails on this host, compiled into the program: Mono 6.8's
' Process.Start(address) never reaches the desktop's opener (xdg-open) once the address itself
' cannot be run, so such an address is handed to xdg-open here. All else is
' System.Diagnostics.Process.
Public Class Process
    Inherits System.Diagnostics.Process

    Public Overloads Shared Function Start(ByVal FileName As String) As System.Diagnostics.Process
        Try
            Return System.Diagnostics.Process.Start(FileName)
        Catch ex As ComponentModel.Win32Exception When FileName.Contains("://")
            Return System.Diagnostics.Process.Start("xdg-open", """" & FileName & """")
        End Try
    End Function
End Class
