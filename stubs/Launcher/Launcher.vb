' Stand-in for the suite's Launcher.exe, a host program that is not rebuilt here: each call
' only writes one line naming itself and the application, to the console and to Launcher.log
' beside this file.
Namespace Launcher
    Public Class main
        Private Shared Function Report(ByVal Call_Name As String, ByVal Application As String) As Object
            Dim Line As String = Call_Name & " " & Application
            Console.WriteLine(Line)
            IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(main).Assembly.Location), "Launcher.log"), Line & Environment.NewLine)
            Return Nothing
        End Function

        Public Shared Function Launch_HC(ByVal Application As String) As Object
            Return Report("Launch_HC", Application)
        End Function

        Public Shared Function Launch_Config(ByVal Application As String) As Object
            Return Report("Launch_Config", Application)
        End Function

        Public Shared Sub Main(ByVal Args As String())
            Report("Main", String.Join(" ", Args))
        End Sub
    End Class
End Namespace
