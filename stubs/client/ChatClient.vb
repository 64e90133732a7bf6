''' <summary>
''' Stand-in for the chat client, which is not on this machine. When run, it records its own folder
''' as InstallerAppDir under HKCU\Software\Paltalk, as the client's installer does, and exits.
''' </summary>
Module ChatClient
    Sub Main()
        Dim Folder As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Paltalk")
            Key.SetValue("InstallerAppDir", Folder)
        End Using
        Console.WriteLine("InstallerAppDir = " & Folder)
    End Sub
End Module
