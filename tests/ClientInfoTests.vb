Imports System.IO

''' <summary>
''' mdlPalInfo's values for the client stand-in of stubs/client (version 9.3), which
''' the test command runs first, and the Windows folder that WINDIR names.
''' </summary>
Public Class ClientInfoTests

    ''' <summary>
    ''' Runs against the client whose folder the registry names before the tests start, so PalPath
    ''' must hold paltalk.exe and the version must read 9.3.
    ''' </summary>
    <Fact>
    Public Sub Version9ValuesComeFromTheInstalledClient()
        Assert.True(File.Exists(Path.Combine(PalPath, "paltalk.exe")))
        Assert.Equal(9, PalMajorVer)
        Assert.Equal(3, PalMinorVer)
        Assert.Equal("DlgGroupChat Window Class", ChatRoomClass)
        Assert.Equal(3, SendTextIndex)
        Assert.Equal(4, ReadTextIndex)
        Assert.Equal(4, SplitterIndex)
        Assert.Equal(33286, AddAwayMessage)
        Assert.Equal(33340, LockMicCommand)
        Assert.Equal(33343, ReleaseMicCommand)
        Assert.Equal(33402, TextOnExitCommand)
        Assert.Equal(33571, TextOnStopCamCommand)
    End Sub

    ''' <summary>
    ''' The values are kept in module fields once read, so a fresh AppDomain reads them while the
    ''' registry holds no InstallerAppDir.
    ''' </summary>
    <Fact>
    Public Sub NoClientInstalledGivesNotFoundVersion0AndClassError()
        Dim Saved As String = Nothing
        ' Saves any existing InstallerAppDir so the Finally block can put it back; Installed
        ' records whether there was one.
        Dim Installed As Boolean = ReadString("HKCU", "Software\Paltalk", "InstallerAppDir", Saved)
        KillValue("HKCU", "Software\Paltalk", "InstallerAppDir")
        Dim Domain As AppDomain = AppDomain.CreateDomain("NoClient", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            Dim Probe As ClientInfoProbe = CType(Domain.CreateInstanceAndUnwrap(GetType(ClientInfoProbe).Assembly.FullName, GetType(ClientInfoProbe).FullName), ClientInfoProbe)
            ' Read joins PalPath, the version, ChatRoomClass and ReadTextIndex with spaces, so
            ' this string means PalPath "Not Found", version 0.0, class "Error" and index 0.
            Assert.Equal("Not Found 0.0 Error 0", Probe.Read())
        Finally
            AppDomain.Unload(Domain)
            ' Restores the value, only if there was one, after the domain is gone.
            If Installed Then WriteString("HKCU", "Software\Paltalk", "InstallerAppDir", Saved)
        End Try
    End Sub

    <Fact>
    Public Sub WindowsFolderComesFromWindirAndSysWow64MeansNot32Bit()
        Using Owner As New Windows.Forms.Form()
            Owner.Show()
            Assert.Equal(Environment.GetEnvironmentVariable("WINDIR"), WinPath)
            Assert.True(OSVer_x86)
            ' OSVer_x86 is read again after SysWOW64 appears, so the test relies on it being
            ' worked out on each read rather than kept.
            Directory.CreateDirectory(Path.Combine(WinPath, "SysWOW64"))
            Try
                Assert.False(OSVer_x86)
            Finally
                Directory.Delete(Path.Combine(WinPath, "SysWOW64"))
            End Try
        End Using
    End Sub

End Class

''' <summary>
''' Deriving from MarshalByRefObject lets the calling domain reach Read through a proxy, so the
''' values come from the new domain.
''' </summary>
Public Class ClientInfoProbe
    Inherits MarshalByRefObject

    Public Function Read() As String
        Return PalPath & " " & PalMajorVer & "." & PalMinorVer & " " & ChatRoomClass & " " & ReadTextIndex
    End Function
End Class
