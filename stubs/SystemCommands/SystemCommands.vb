' Stand-in for the system commands that the program starts (shutdown, and the opener of web
' addresses), reached through the scripts in stubs/path: it only records each call, the
' command's name and its arguments, in commands.log beside this file.
Module SystemCommands
    Sub Main(ByVal Args As String())
        IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "commands.log"), String.Join(" ", Args) & Environment.NewLine)
    End Sub
End Module
