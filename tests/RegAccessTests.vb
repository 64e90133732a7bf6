Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' mdlRegAccess on keys of the tests' own under HKCU\Software, removed at the end.
''' </summary>
Public Class RegAccessTests
    Implements IDisposable

    ''' <summary>
    ''' Dispose removes both keys after each test, since xUnit makes and disposes a new instance per
    ''' test; passing False to DeleteSubKeyTree means no error when a test left nothing behind.
    ''' </summary>
    Private Const KeysRoot As String = "ModuleTestsKeys"
    Private Const ValuesKey As String = "Software\ModuleTestsValues\Deep"

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree("Software\" & KeysRoot, False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\ModuleTestsValues", False)
    End Sub

    <Fact>
    Public Sub KeysAreCreatedFoundListedAndKilled()
        Dim Names As String() = Nothing
        ' Both the short and long hive names are accepted, and key names match in any case, as the
        ' upper-cased KeysRoot shows.
        Assert.True(CreateKey("HKCU", "Software", KeysRoot))
        Assert.True(CreateKey("HKEY_CURRENT_USER", "Software\" & KeysRoot, "child"))
        Assert.True(KeyExists("HKCU", "Software", KeysRoot.ToUpper))
        Assert.False(KeyExists("HKCU", "Software\" & KeysRoot, "other"))
        Assert.True(HaveSubKey("HKCU", "Software\" & KeysRoot))
        ' EnumKeys fills Names with the subkey names, here just the one created above.
        Assert.True(EnumKeys("HKCU", "Software\" & KeysRoot, Names))
        Assert.Equal(New String() {"child"}, Names)

        ' A key that still has subkeys is refused.
        Assert.False(KillKey("HKCU", "Software", KeysRoot))
        ' The child goes first; only then can the parent be killed.
        Assert.True(KillKey("HKCU", "Software\" & KeysRoot, "child"))
        Assert.False(HaveSubKey("HKCU", "Software\" & KeysRoot))
        Assert.True(KillKey("HKCU", "Software", KeysRoot))
        Assert.False(KeyExists("HKCU", "Software", KeysRoot))
    End Sub

    <Fact>
    Public Sub UnknownHiveNameGivesFalse()
        Dim Value As String = "kept"
        ' Each call names a hive that is not recognised; the failed read leaves Value as it was.
        Assert.False(CreateKey("HKXX", "Software", KeysRoot))
        Assert.False(WriteString("HKEY_NOWHERE", ValuesKey, "a", "b"))
        Assert.False(ReadString("HKXX", "Software", "a", Value))
        Assert.Equal("kept", Value)
    End Sub

    <Fact>
    Public Sub MissingParentKeyGivesFalse()
        Dim Names As String() = Nothing
        Dim Objects As Object() = Nothing
        Dim Kinds As RegistryValueKind() = Nothing
        ' Dispose has removed KeysRoot, so the parent is missing; unlike the value writers,
        ' CreateKey does not make it.
        Assert.False(CreateKey("HKCU", "Software\" & KeysRoot, "child"))
        Assert.False(KeyExists("HKCU", "Software\" & KeysRoot, "child"))
        Assert.False(EnumKeys("HKCU", "Software\" & KeysRoot, Names))
        Assert.False(HaveSubKey("HKCU", "Software\" & KeysRoot))
        ' ValuesKey is also absent at this point, so value lookups and listings fail too.
        Assert.False(ValueExists("HKCU", ValuesKey, "Text"))
        Assert.False(EnumValues("HKCU", ValuesKey, Names, Objects, Kinds))
    End Sub

    <Fact>
    Public Sub ValuesOfEachKindMakeTheRoundTrip()
        Dim Text As String = Nothing, Expand As String = Nothing, Hex As String = "x"
        Dim Lines As String() = Nothing, Picked As String() = Nothing
        Dim Number As Integer, PickedNumber As Integer

        ' The writers create the missing keys of the path first.
        Assert.True(WriteString("HKCU", ValuesKey, "Text", "plain text"))
        ' A text with no %name% references reads back unchanged.
        Assert.True(WriteExpandString("HKCU", ValuesKey, "Expand", "no references"))
        Assert.True(WriteMultiString("HKCU", ValuesKey, "Lines", New String() {"one", "two"}))
        ' -1 is written as a DWORD and read back as -1, so the sign survives the trip.
        Assert.True(WriteDWORD("HKCU", ValuesKey, "Number", -1))
        ' Three hex digits read back as four, 0ABC, in upper case.
        Assert.True(WriteBinary("HKCU", ValuesKey, "Hex", "abc"))
        ' WriteValue picks the kind from the value: an Integer reads back through ReadDWORD and a
        ' String array through ReadMultiString.
        Assert.True(WriteValue("HKCU", ValuesKey, "PickedNumber", 42))
        Assert.True(WriteValue("HKCU", ValuesKey, "PickedLines", New String() {"x", "y"}))

        Assert.True(ReadString("HKCU", ValuesKey, "Text", Text))
        Assert.Equal("plain text", Text)
        Assert.True(ReadExpandString("HKCU", ValuesKey, "Expand", Expand))
        Assert.Equal("no references", Expand)
        Assert.True(ReadMultiString("HKCU", ValuesKey, "Lines", Lines))
        Assert.Equal(New String() {"one", "two"}, Lines)
        Assert.True(ReadDWORD("HKCU", ValuesKey, "Number", Number))
        Assert.Equal(-1, Number)
        ' An odd count of digits gets a leading zero; the seeded ByRef is replaced, not added to.
        Assert.True(ReadBinary("HKCU", ValuesKey, "Hex", Hex))
        Assert.Equal("0ABC", Hex)
        Assert.True(ReadDWORD("HKCU", ValuesKey, "PickedNumber", PickedNumber))
        Assert.Equal(42, PickedNumber)
        Assert.True(ReadMultiString("HKCU", ValuesKey, "PickedLines", Picked))
        Assert.Equal(New String() {"x", "y"}, Picked)
    End Sub

    <Fact>
    Public Sub MissingValueOrOtherKindGivesFalseAndLeavesTheByRef()
        Dim Text As String = "seed", Hex As String = "seed"
        Dim Number As Integer = 7
        Dim Lines As String() = {"seed"}
        ' Writes Number so ValuesKey exists; the failures below then come from a missing value or
        ' a value of another kind, not a missing key.
        Assert.True(WriteDWORD("HKCU", ValuesKey, "Number", 5))

        Assert.False(ReadString("HKCU", ValuesKey, "Missing", Text))
        ' Number is a DWORD, so each string, expand-string, binary and multi-string reader refuses
        ' it and keeps its seed.
        Assert.False(ReadString("HKCU", ValuesKey, "Number", Text))
        Assert.Equal("seed", Text)
        Assert.False(ReadExpandString("HKCU", ValuesKey, "Number", Text))
        Assert.Equal("seed", Text)
        Assert.False(ReadBinary("HKCU", ValuesKey, "Number", Hex))
        Assert.Equal("seed", Hex)
        Assert.False(ReadMultiString("HKCU", ValuesKey, "Number", Lines))
        Assert.Equal(New String() {"seed"}, Lines)
        Assert.False(ReadDWORD("HKCU", ValuesKey, "Missing", Number))
        Assert.Equal(7, Number)
    End Sub

    <Fact>
    Public Sub ValuesAreFoundListedAndKilled()
        Dim Names As String() = Nothing
        Dim Objects As Object() = Nothing
        Dim Kinds As RegistryValueKind() = Nothing
        WriteString("HKCU", ValuesKey, "Text", "t")
        WriteDWORD("HKCU", ValuesKey, "Number", 3)

        ' Value names match in any case.
        Assert.True(ValueExists("HKCU", ValuesKey, "TEXT"))
        Assert.True(EnumValues("HKCU", ValuesKey, Names, Objects, Kinds))
        ' The listing order is not relied on: Index finds Number, and 1 - Index is the other of
        ' the two values.
        Dim Index As Integer = Array.IndexOf(Names, "Number")
        Assert.Equal(2, Names.Length)
        Assert.Equal(3, Objects(Index))
        Assert.Equal(RegistryValueKind.DWord, Kinds(Index))
        Assert.Equal(RegistryValueKind.String, Kinds(1 - Index))

        Assert.True(KillValue("HKCU", ValuesKey, "Text"))
        ' The second kill finds nothing to remove and returns False.
        Assert.False(KillValue("HKCU", ValuesKey, "Text"))
        Assert.False(ValueExists("HKCU", ValuesKey, "Text"))
    End Sub

End Class
