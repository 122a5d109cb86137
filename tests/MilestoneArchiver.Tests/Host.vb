Imports System.Security.Cryptography
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the form as the program does, with a registry of the test run's own (HOME is set by
''' test.sh) and HKLM CoreSTR pointing at the stand-ins' folder.
''' </summary>
Module Host
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Host).Assembly.Location), "../../../../.."))
    Public ReadOnly Helper As String = Root & "/stubs/bin/"
    Public ReadOnly Work As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "work")
    Public Const RegSTR As String = "HKEY_CURRENT_USER\Software\Pelronor\Milestone Archiver\"

    ''' <summary>
    ''' Clears the program's registry and the work folder; the test then sets what it needs.
    ''' </summary>
    Sub Reset()
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Pelronor", "CoreSTR", Helper)
        Registry.CurrentUser.DeleteSubKeyTree("Software\Pelronor", False)
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Directory.CreateDirectory(Work)
        For Each Log As String In {Helper & "Launcher.log", Helper & "commands.log"}
            File.Delete(Log)
        Next
    End Sub

    ''' <summary>
    ''' The form as MyApplication creates it, then the Startup check.
    ''' </summary>
    Function Open() As MilestoneArchiver.MilestoneArchiver
        Dim Form As New MilestoneArchiver.MilestoneArchiver()
        Form.CCS()
        WaitFor(Function() False, 0.3)
        Return Form
    End Function

    ''' <summary>
    ''' Mono keeps registry writes in memory until the process ends; this writes them out for a
    ''' program started by a test.
    ''' </summary>
    Sub SaveRegistry(Optional ByVal Key As RegistryKey = Nothing)
        If Key Is Nothing Then
            SaveRegistry(Registry.LocalMachine.OpenSubKey("SOFTWARE\Pelronor"))
            Key = Registry.CurrentUser.OpenSubKey("Software\Pelronor")
        End If
        Key.Flush()
        For Each Name As String In Key.GetSubKeyNames()
            SaveRegistry(Key.OpenSubKey(Name))
        Next
    End Sub

    Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Double = 15) As Boolean
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        Do Until Condition()
            If Now > Deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Function Member(ByVal Target As Object, ByVal Name As String) As Object
        Return Target.GetType().GetField(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Target)
    End Function

    Function Invoke(ByVal Target As Object, ByVal Name As String, ParamArray Args() As Object) As Object
        Return Target.GetType().GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Target, Args)
    End Function

    Function Click(Optional ByVal Button As MouseButtons = MouseButtons.Left) As MouseEventArgs
        Return New MouseEventArgs(Button, 1, 0, 0, 0)
    End Function

    ''' <summary>
    ''' A saved project in Slot : NN, its files in folders of its own under Work.
    ''' </summary>
    Sub SaveProject(ByVal Form As MilestoneArchiver.MilestoneArchiver, ByVal Number As Integer, ByVal Name As String, ByVal Type As String, ByVal Method As String, Optional ByVal Password As String = Nothing, Optional ByVal Schedule As String = "None", Optional ByVal Interval As String = "None")
        Dim Key As String = RegSTR & "Slot : " & Format(Number, "00")
        Dim Source As String = Path.Combine(Work, Name, "source")
        Directory.CreateDirectory(Source)
        If Type = "File" Then
            Source = Path.Combine(Source, Name & ".txt")
            File.WriteAllText(Source, "Milestone of " & Name & " " & New String("x"c, 500))
        Else
            File.WriteAllText(Path.Combine(Source, "notes.txt"), "Notes of " & Name)
        End If
        For Each Folder As String In {"archive", "backup"}
            Directory.CreateDirectory(Path.Combine(Work, Name, Folder))
        Next
        Registry.SetValue(Key, "", "[Occupied]")
        Registry.SetValue(Key, "1", Name)
        Registry.SetValue(Key, "2", Type)
        Registry.SetValue(Key, "3", Source)
        Registry.SetValue(Key, "4", Path.Combine(Work, Name, "archive"))
        Registry.SetValue(Key, "11", Path.Combine(Work, Name, "backup"))
        Registry.SetValue(Key, "5", Method)
        Registry.SetValue(Key, "8", "High")
        Registry.SetValue(Key, "9", If(Password Is Nothing, "None", "AES 256-bit"))
        If Password IsNot Nothing Then Registry.SetValue(Key, "10", Form.AESEncrypt(Password, "<AES-KEY>", "<AES-SALT>"))
        Registry.SetValue(Key, "6", Schedule)
        Registry.SetValue(Key, "7", Interval)
    End Sub

    ''' <summary>
    ''' The text of a zip's only entry, decrypted with WinZip AES-256 (CTR, PBKDF2-SHA1) and
    ''' decompressed with BZip2, since DotNetZip cannot read that pair back.
    ''' </summary>
    Function ReadAesBZip2(ByVal Archive As String, ByVal Password As String) As String
        Dim Data As Byte() = File.ReadAllBytes(Archive)
        Dim Start As Integer = 30 + BitConverter.ToUInt16(Data, 26) + BitConverter.ToUInt16(Data, 28)
        Dim Size As Integer = BitConverter.ToInt32(Data, 18)
        Dim Keys As Byte() = New Rfc2898DeriveBytes(Password, Data.Skip(Start).Take(16).ToArray(), 1000).GetBytes(66)
        Assert.Equal(Keys.Skip(64).Take(2), Data.Skip(Start + 16).Take(2))
        Dim Plain As Byte() = Data.Skip(Start + 18).Take(Size - 28).ToArray()
        Dim Engine = Aes.Create()
        Engine.Mode = CipherMode.ECB : Engine.Padding = PaddingMode.None : Engine.Key = Keys.Take(32).ToArray()
        For Block As Integer = 0 To (Plain.Length - 1) \ 16
            Dim Counter(15) As Byte
            BitConverter.GetBytes(CLng(Block + 1)).CopyTo(Counter, 0)
            Dim Stream As Byte() = Engine.CreateEncryptor().TransformFinalBlock(Counter, 0, 16)
            For i As Integer = Block * 16 To Math.Min(Plain.Length, Block * 16 + 16) - 1
                Plain(i) = Plain(i) Xor Stream(i - Block * 16)
            Next
        Next
        Using Reader As New StreamReader(New Ionic.BZip2.BZip2InputStream(New MemoryStream(Plain)))
            Return Reader.ReadToEnd()
        End Using
    End Function

    Function Archives(ByVal Name As String, Optional ByVal Folder As String = "archive") As String()
        Return Directory.GetFileSystemEntries(Path.Combine(Work, Name, Folder)).Select(Function(Entry) Path.GetFileName(Entry)).OrderBy(Function(Entry) Entry).ToArray()
    End Function
End Module

''' <summary>
''' Each test's form is closed as Exit closes it, and its timers stopped, when the test ends.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable
    Protected Form As Global.MilestoneArchiver.MilestoneArchiver
    Private DialogError As Exception

    Public Sub Dispose() Implements IDisposable.Dispose
        If DialogError IsNot Nothing Then Throw New Exception("The dialog was not answered", DialogError)
        If Form Is Nothing Then Exit Sub
        Form.AutoArchive.Stop()
        Form.StageTimer.Stop()
        Form.FadeTimer.Stop()
        Form.Item_Exit()
        Form.AutoArchive.Stop()
    End Sub

    ''' <summary>
    ''' Answers the next dialog that the program opens: Answer gets the dialog's form.
    ''' </summary>
    Protected Sub OnDialog(ByVal Answer As Action(Of Form))
        Dim Watch As New Timer With {.Interval = 50}
        AddHandler Watch.Tick, Sub()
                                   Dim Dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(Open) Open IsNot Form AndAlso Open.Modal)
                                   If Dialog Is Nothing Then Exit Sub
                                   Watch.Stop()
                                   Try
                                       Answer(Dialog)
                                   Catch ex As Exception
                                       DialogError = ex
                                       Dialog.Close()
                                   End Try
                               End Sub
        Watch.Start()
    End Sub

    ''' <summary>
    ''' Picks a top entry of the folder dialog ("Personal" is HOME) and presses OK.
    ''' </summary>
    Protected Shared Sub ChooseFolder(ByVal Dialog As Form, Optional ByVal Entry As String = "Personal")
        Dim Tree As TreeView = Controls(Dialog).OfType(Of TreeView).First()
        Tree.SelectedNode = Tree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(Node) Node.Text = Entry)
        Controls(Dialog).OfType(Of Button).First(Function(Button) Button.Text = "OK").PerformClick()
    End Sub

    ''' <summary>
    ''' Clicks a stage label as a user does and waits for its page.
    ''' </summary>
    Protected Sub OpenStage(ByVal Label As Object, ByVal Page As Panel)
        Form.Stage_Transition(Label, Click())
        Assert.True(WaitFor(Function() Not Form.StageTimer.Enabled AndAlso Page.Visible))
    End Sub

    Protected Shared Function Controls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(Child) {Child}.Concat(Controls(Child)))
    End Function
End Class
