' Wraps Microsoft.Win32 registry calls in Boolean functions that take a hive name, a parent key
' path and a key or value name. Each public function maps the hive name through GetShort, picks
' the matching root key in the same Select Case, opens ParentKey writable, does its work and then
' closes the key, ignoring errors from that last Close. The Read functions report failure by
' returning False and leave their ByRef output as it was. The Write functions first call
' CreateKeyAsNeeded, which walks ParentKey one segment at a time with KeyExists and CreateKey so
' the whole path exists before the value is set. No state is kept between calls.
Imports Microsoft.Win32


Module mdlRegAccess

    ''' <summary>
    ''' Creates KeyName directly under ParentKey, which must already exist. Returns False for an
    ''' unknown hive name or a missing ParentKey. It also returns True when KeyName is already
    ''' there, because CreateSubKey opens an existing key.
    ''' </summary>
    Public Function CreateKey(ByVal HKey As String, ByVal ParentKey As String, ByVal KeyName As String) As Boolean
        'creates a NEW key
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        ' After GetShort, "HKEY_LOCAL_MACHINE" arrives here as "HKLM". Any other text falls to
        ' Case Else, including a hive name with a path attached, such as "HKLM\Software". Passing
        ' True opens the key writable, the same as in every function below, even the readers.
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select
        If rkey Is Nothing Then Return False

        rkey.CreateSubKey(KeyName)
        CreateKey = True
        ' The result is set before Close, so a failing Close cannot change what is returned.
        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try
    End Function
    ''' <summary>
    ''' Removes KeyName under ParentKey and returns True only if DeleteSubKey succeeds. DeleteSubKey
    ''' throws for a key that still has children and for a KeyName that is not there. A missing
    ''' ParentKey leaves rkey as Nothing, so that call throws as well. The Catch turns each of these
    ''' into False, and an unknown hive returns False before that.
    ''' </summary>
    Public Function KillKey(ByVal HKey As String, ByVal ParentKey As String, ByVal KeyName As String) As Boolean
        'deletes an EXISTING key
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        Try
            rkey.DeleteSubKey(KeyName)
            KillKey = True
        Catch
            KillKey = False
        End Try

        ' When ParentKey was missing, rkey is Nothing here, and this Try absorbs the exception
        ' that Close raises.
        Try
            rkey.Close()
        Catch
            'don't care
        End Try
    End Function
    ''' <summary>
    ''' Reports whether ParentKey has a direct child named KeyName, comparing without regard to
    ''' case, so "software" matches "Software". An unknown hive or a missing ParentKey gives False,
    ''' not an exception. CreateKeyAsNeeded relies on this to decide which segments it must create.
    ''' </summary>
    Public Function KeyExists(ByVal HKey As String, ByVal ParentKey As String, ByVal KeyName As String) As Boolean
        Dim bKeyExists As Boolean = False
        Dim rkey As RegistryKey
        Dim sKeys As String()
        Dim iCount As Integer
        Dim i As Integer
        'check to see if a key exists
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select
        If rkey Is Nothing Then Return False

        ' GetSubKeyNames lists only direct children, so a nested KeyName such as "A\B" never
        ' matches.
        sKeys = rkey.GetSubKeyNames
        iCount = sKeys.Length
        If iCount > 0 Then
            For i = 0 To iCount - 1
                If sKeys(i).ToLower = KeyName.ToLower Then
                    bKeyExists = True
                    ' The key is closed before the early return because this path skips the
                    ' closing code further down.
                    Try
                        rkey.Close()
                    Catch
                        'don't care if this fails
                    End Try
                    Return bKeyExists
                End If
            Next
        End If

        Try
            rkey.Close()
        Catch

            'don't care if this fails
        End Try


        Return bKeyExists

    End Function
    ''' <summary>
    ''' KeyNames receives the direct children of ParentKey, or an empty array when there are none.
    ''' Returns False for an unknown hive name or a missing ParentKey.
    ''' </summary>
    Public Function EnumKeys(ByVal HKey As String, ByVal ParentKey As String, ByRef KeyNames As String()) As Boolean
        'return an array of subkey names(if any)
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select
        If rkey Is Nothing Then Return False

        ' KeyNames is assigned only here, so on a False return the caller's array keeps whatever
        ' it held before.
        KeyNames = rkey.GetSubKeyNames

        EnumKeys = True
        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try
    End Function
    ''' <summary>
    ''' Returns True when ParentKey has at least one direct child, whatever its name. Unlike
    ''' KeyExists, it looks only at SubKeyCount. An unknown hive or a missing ParentKey also gives
    ''' False, the same as a key with no children, so False alone does not tell these cases apart.
    ''' </summary>
    Public Function HaveSubKey(ByVal HKey As String, ByVal ParentKey As String) As Boolean
        'returns True if a subkey of ParentKey exists
        Dim bHaveSubKey As Boolean = False
        Dim rkey As RegistryKey
        Dim iCount As Integer
        'check to see if a key exists
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select
        If rkey Is Nothing Then Return False

        iCount = rkey.SubKeyCount
        If iCount > 0 Then bHaveSubKey = True

        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try

        Return bHaveSubKey

    End Function
    ''' <summary>
    ''' Stores sValue as REG_SZ under sName and replaces any existing value of that name, whatever
    ''' its kind. CreateKeyAsNeeded gets the hive name before conversion, and it passes that name on
    ''' to KeyExists and CreateKey, which convert it themselves.
    ''' </summary>
    Public Function WriteString(ByVal HKey As String, ByVal ParentKey As String, _
    ByVal sName As String, ByVal sValue As String) As Boolean
        'writes or creates a REG_SZ value
        ' This will make sure that parent keys exist before trying to create a value
        CreateKeyAsNeeded(HKey, ParentKey)
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        ' Exceptions from SetValue are not caught, so they reach the caller instead of becoming
        ' False; a Nothing sValue is one such case.
        rkey.SetValue(sName, sValue, RegistryValueKind.String)
        WriteString = True
        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try
    End Function
    ''' <summary>
    ''' Copies the REG_SZ value sName into sValue and returns True. A value of another kind, such as
    ''' REG_EXPAND_SZ or REG_DWORD, gives False and leaves sValue unchanged. A missing value does
    ''' the same, because GetValueKind throws for a name that does not exist and the Catch swallows
    ''' it.
    ''' </summary>
    Public Function ReadString(ByVal HKey As String, ByVal ParentKey As String, _
    ByVal sName As String, ByRef sValue As String) As Boolean
        'return a REG_SZ value(or False on error)
        Dim rkey As RegistryKey
        Dim bReadString As Boolean = False
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        ' A missing ParentKey leaves rkey as Nothing. The resulting exception is caught here and
        ' again around Close, so the function still returns False.
        Try
            If rkey.GetValueKind(sName) = RegistryValueKind.String Then
                Dim o As Object = rkey.GetValue(sName)
                sValue = o.ToString
                bReadString = True
            End If
        Catch ex As Exception

        End Try

        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try

        Return bReadString
    End Function
    ''' <summary>
    ''' Works like WriteString but stores the kind REG_EXPAND_SZ, so text such as "%TEMP%\x" is
    ''' written literally, with the variable reference left unexpanded.
    ''' </summary>
    Public Function WriteExpandString(ByVal HKey As String, ByVal ParentKey As String, _
    ByVal sName As String, ByVal sValue As String) As Boolean
        'writes or creates a REG_EXPAND_SZ value
        ' This will make sure that parent keys exist before trying to create a value
        CreateKeyAsNeeded(HKey, ParentKey)
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        rkey.SetValue(sName, sValue, RegistryValueKind.ExpandString)
        WriteExpandString = True
        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try
    End Function
    ''' <summary>
    ''' Works like ReadString but accepts only REG_EXPAND_SZ, so a plain REG_SZ value under sName
    ''' gives False.
    ''' </summary>
    Public Function ReadExpandString(ByVal HKey As String, ByVal ParentKey As String, _
    ByVal sName As String, ByRef sValue As String) As Boolean
        'return a REG_EXPAND_SZ value(or False on error)
        Dim rkey As RegistryKey
        Dim bReadExpandString As Boolean = False
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        Try
            If rkey.GetValueKind(sName) = RegistryValueKind.ExpandString Then
                ' GetValue without options returns REG_EXPAND_SZ data with environment variables
                ' already expanded. A stored "%TEMP%\x" therefore comes back as the full temporary
                ' folder path, not as the raw text.
                Dim o As Object = rkey.GetValue(sName)
                sValue = o.ToString
                bReadExpandString = True
            End If
        Catch ex As Exception

        End Try

        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try

        Return bReadExpandString
    End Function
    ''' <summary>
    ''' Stores the array as REG_MULTI_SZ, one registry string per element; for example, {"a","b"} is
    ''' stored as two strings.
    ''' </summary>
    Public Function WriteMultiString(ByVal HKey As String, ByVal ParentKey As String, _
        ByVal sName As String, ByVal sValue As String()) As Boolean
        'writes or creates a REG_MULTI_SZ value
        ' This will make sure that parent keys exist before trying to create a value
        CreateKeyAsNeeded(HKey, ParentKey)
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        rkey.SetValue(sName, sValue, RegistryValueKind.MultiString)
        WriteMultiString = True
        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try
    End Function
    Public Function ReadMultiString(ByVal HKey As String, ByVal ParentKey As String, ByVal sName As String, ByRef sValue As String()) As Boolean
        'return a REG_MULTI_SZ value(or False on error)
        Dim rkey As RegistryKey
        Dim bReadMultiString As Boolean = False
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        Try
            If rkey.GetValueKind(sName) = RegistryValueKind.MultiString Then
                ' GetValue returns REG_MULTI_SZ data as a String array, so this cast does no
                ' conversion.
                sValue = CType(rkey.GetValue(sName), String())
                bReadMultiString = True
            End If
        Catch ex As Exception

        End Try

        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try

        Return bReadMultiString
    End Function
    ''' <summary>
    ''' Stores iValue as a 32-bit REG_DWORD under sName, creating the parent path first.
    ''' </summary>
    Public Function WriteDWORD(ByVal HKey As String, ByVal ParentKey As String, _
        ByVal sName As String, ByVal iValue As Integer) As Boolean
        'writes or creates a REG_DWORD value
        ' This will make sure that parent keys exist before trying to create a value
        CreateKeyAsNeeded(HKey, ParentKey)
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        ' A negative Integer is written with its two's-complement bits, so -1 is stored as
        ' 0xFFFFFFFF.
        rkey.SetValue(sName, iValue, RegistryValueKind.DWord)
        WriteDWORD = True
        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try
    End Function
    Public Function ReadDWORD(ByVal HKey As String, ByVal ParentKey As String, _
    ByVal sName As String, ByRef iValue As Integer) As Boolean
        'return a REG_DWORD value
        Dim rkey As RegistryKey
        Dim bReadDWORD As Boolean = False
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        Try
            If rkey.GetValueKind(sName) = RegistryValueKind.DWord Then
                Dim o As Object = rkey.GetValue(sName)
                ' GetValue returns a REG_DWORD as an Integer, so its text parses back exactly: a
                ' stored 0xFFFFFFFF returns as -1, which matches how WriteDWORD writes it. Any
                ' other kind, such as REG_QWORD, fails the check above and gives False.
                iValue = Integer.Parse(o.ToString())
                bReadDWORD = True
            End If
        Catch ex As Exception

        End Try


        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try

        Return bReadDWORD
    End Function
    ''' <summary>
    ''' Takes the bytes as hex text, two digits per byte, and stores them as REG_BINARY. An empty
    ''' string makes a zero-length value, because iCount is 0 and b is an empty array.
    ''' </summary>
    Public Function WriteBinary(ByVal HKey As String, ByVal ParentKey As String, _
    ByVal sName As String, ByVal sValue As String) As Boolean
        'writes or creates a REG_BINARY value
        ' This will make sure that parent keys exist before trying to create a value
        CreateKeyAsNeeded(HKey, ParentKey)
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        Dim iLen As Integer = sValue.Length
        Dim sInput As String
        ' An odd count gets a leading "0", so "ABC" becomes "0ABC" and is stored as the two bytes
        ' 10 and 188. The padding goes at the front, so the first digit forms a byte on its own.
        If (iLen Mod 2) = 0 Then
            'length is an even number of chars
            sInput = sValue
        Else
            sInput = "0" + sValue
        End If

        ' The length is even at this point, so the division by 2 is exact. For "0ABC" it gives 2,
        ' and b holds indexes 0 and 1.
        Dim iCount As Integer = sInput.Length / 2
        Dim b(0 To iCount - 1) As Byte
        Dim i, j As Integer
        Dim sTemp As String
        ' Each pass reads two characters starting at j = i * 2: pass 0 reads characters 0 and 1,
        ' and pass 1 reads 2 and 3.
        For i = 0 To iCount - 1
            j = i * 2
            sTemp = sInput(j) + sInput(j + 1)
            ' Each pair of hex digits forms one byte, e.g. "BC" gives 188. Upper and lower case
            ' both parse. A character that is not a hex digit closes the key and throws out of
            ' this function instead of returning False.
            Try
                b(i) = CType(Convert.ToInt32(sTemp, 16), Byte)
            Catch
                rkey.Close()
                Throw
            End Try
        Next

        rkey.SetValue(sName, b, RegistryValueKind.Binary)
        WriteBinary = True
        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try
    End Function
    ''' <summary>
    ''' Turns a REG_BINARY value into uppercase hex text, two digits per byte, which is the form
    ''' WriteBinary accepts. Because WriteBinary pads odd input, "ABC" written and read back comes
    ''' out as "0ABC", and lowercase input comes back uppercase.
    ''' </summary>
    Public Function ReadBinary(ByVal HKey As String, ByVal ParentKey As String, _
    ByVal sName As String, ByRef sValue As String) As Boolean
        'return a REG_BINARY value(or False on error)
        Dim rkey As RegistryKey
        Dim bReadBinary As Boolean = False
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        Try
            If rkey.GetValueKind(sName) = RegistryValueKind.Binary Then
                ' oAny is declared as Object, so its Length and indexing are resolved at run time
                ' against the Byte array that GetValue returns for REG_BINARY.
                Dim oAny As Object = rkey.GetValue(sName)
                Dim iTemp As Integer
                Dim sTemp As String
                Dim i As Integer
                Dim iLen As Integer

                ' sValue is cleared only after the kind check passes, so a False result leaves the
                ' caller's string untouched. A zero-length value returns "" with True.
                sValue = ""
                For i = 0 To (oAny.Length - 1)
                    ' Each byte is turned into decimal text and parsed back to an Integer, then
                    ' formatted with "X" as uppercase hex. Byte 10 gives "A", which is padded
                    ' below to "0A", and byte 188 gives "BC".
                    iTemp = Integer.Parse(oAny(i).ToString)
                    sTemp = iTemp.ToString("X")
                    iLen = sTemp.Length
                    If iLen = 0 Then
                        sTemp = "00"
                    ElseIf iLen = 1 Then
                        sTemp = "0" + sTemp
                    End If
                    sValue = sValue + sTemp
                Next
                bReadBinary = True
            End If
        Catch ex As Exception

        End Try


        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try

        Return bReadBinary
    End Function
    ''' <summary>
    ''' Deletes one value under ParentKey. DeleteValue throws when ValName is not there, and a
    ''' missing ParentKey makes the call throw on the Nothing key. Both cases are caught and return
    ''' False, as an unknown hive does.
    ''' </summary>
    Public Function KillValue(ByVal HKey As String, ByVal ParentKey As String, ByVal ValName As String) As Boolean
        'deletes an EXISTING value
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        Try
            rkey.DeleteValue(ValName)
            KillValue = True
        Catch
            KillValue = False
        End Try

        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try
    End Function
    ''' <summary>
    ''' Looks for ValName among the value names of ParentKey. Only names are compared, so a value of
    ''' any kind counts.
    ''' </summary>
    Public Function ValueExists(ByVal HKey As String, ByVal ParentKey As String, ByVal ValName As String) As Boolean
        'checks if a value exists
        Dim rkey As RegistryKey
        Dim sVals As String()
        Dim iCount As Integer
        Dim i As Integer
        Dim bValueExists As Boolean = False
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select
        If rkey Is Nothing Then Return False

        sVals = rkey.GetValueNames()
        iCount = sVals.Length
        If iCount > 0 Then
            For i = 0 To iCount - 1
                ' Names are compared without case, and the first match ends the search.
                If sVals(i).ToLower = ValName.ToLower Then
                    bValueExists = True
                    Exit For
                End If
            Next
        End If

        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try
        Return bValueExists
    End Function
    ''' <summary>
    ''' Fills three parallel arrays for the values under ParentKey: index i of ValObjects and
    ''' ValTypes describes the name at index i of ValNames. An unknown hive or a missing ParentKey
    ''' returns False and leaves all three arrays untouched.
    ''' </summary>
    Public Function EnumValues(ByVal HKey As String, ByVal ParentKey As String, ByRef ValNames As String(), _
        ByRef ValObjects As Object(), ByRef ValTypes As RegistryValueKind()) As Boolean
        'return values
        Dim bGotIt As Boolean = False
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select
        If rkey Is Nothing Then Return False

        ValNames = rkey.GetValueNames()
        ' An upper bound of Length - 1 gives exactly Length elements. A key with no values gives 0
        ' To -1, so all three arrays come back empty with True.
        ReDim ValObjects(0 To ValNames.Length - 1)
        ReDim ValTypes(0 To ValNames.Length - 1)
        Dim i As Integer
        For i = 0 To ValNames.Length - 1
            ' GetValue expands REG_EXPAND_SZ data, so ValObjects holds the expanded text while
            ' ValTypes still reports ExpandString.
            ValObjects(i) = rkey.GetValue(ValNames(i))
            ValTypes(i) = rkey.GetValueKind(ValNames(i))
        Next
        bGotIt = True

        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try

        Return bGotIt
    End Function
    ''' <summary>
    ''' Lets SetValue choose the registry kind from the object's type. An Integer becomes REG_DWORD,
    ''' a String array REG_MULTI_SZ and a Byte array REG_BINARY. Other types, a Long included, are
    ''' stored as REG_SZ text taken from ToString.
    ''' </summary>
    Public Function WriteValue(ByVal HKey As String, ByVal ParentKey As String, _
    ByVal sName As String, ByVal objValue As Object) As Boolean
        'writes or creates any type value
        ' This will make sure that parent keys exist before trying to create a value
        CreateKeyAsNeeded(HKey, ParentKey)
        Dim rkey As RegistryKey
        HKey = GetShort(HKey)
        Select Case HKey
            Case "HKCU"
                rkey = Registry.CurrentUser.OpenSubKey(ParentKey, True)
            Case "HKLM"
                rkey = Registry.LocalMachine.OpenSubKey(ParentKey, True)
            Case "HKCR"
                rkey = Registry.ClassesRoot.OpenSubKey(ParentKey, True)
            Case "HKUS"
                rkey = Registry.Users.OpenSubKey(ParentKey, True)
            Case "HKPD"
                rkey = Registry.PerformanceData.OpenSubKey(ParentKey, True)
            Case "HKDD"
                rkey = Registry.DynData.OpenSubKey(ParentKey, True)
            Case "HKCC"
                rkey = Registry.CurrentConfig.OpenSubKey(ParentKey, True)
            Case Else
                Return False
        End Select

        rkey.SetValue(sName, objValue)
        WriteValue = True
        Try
            rkey.Close()
        Catch
            'don't care if this fails
        End Try
    End Function
    ''' <summary>
    ''' Replaces each full hive name with the four-letter code that the Select Case blocks test for.
    ''' CompareMethod.Text makes this ignore case, so "hkey_users" becomes "HKUS". Text that is
    ''' already a short code passes through unchanged. The replacement applies anywhere in the
    ''' string, not only at its start.
    ''' </summary>
    Private Function GetShort(ByVal sPath As String) As String
        'find and replace full names with short names
        sPath = Replace(sPath, "HKEY_CURRENT_USER", "HKCU", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_LOCAL_MACHINE", "HKLM", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_CLASSES_ROOT", "HKCR", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_USERS", "HKUS", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_PERFORMANCE_DATA", "HKPD", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_DYN_DATA", "HKDD", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_CURRENT_CONFIG", "HKCC", , , CompareMethod.Text)
        Return sPath
    End Function

    ''' <summary>
    ''' Makes sure every segment of ParentKey exists, creating the missing ones from the top down,
    ''' because CreateKey adds only one level under an existing parent. For "Software\A\B" it checks
    ''' "Software" under the root, then "A" under "Software", then "B" under "Software\A". Callers
    ''' ignore its Boolean result.
    ''' </summary>
    Private Function CreateKeyAsNeeded(ByVal HKey As String, ByVal ParentKey As String) As Boolean
        Dim Ky As String
        Dim ParentKyArray() As String = ParentKey.Split("\")
        ' "" stands for the hive root only while the first segment is looked up. It is then
        ' replaced by that segment, not prefixed to it, so later paths carry no leading backslash.
        Dim ParentKy As String = ""
        For Each Ky In ParentKyArray
            ' Each step depends on the previous pass having created or confirmed ParentKy, so the
            ' segments must be handled in path order.
            If Not KeyExists(HKey, ParentKy, Ky) Then
                CreateKey(HKey, ParentKy, Ky)
            End If
            If ParentKy = "" Then
                ParentKy = Ky
            Else
                ParentKy = ParentKy + "\" + Ky
            End If
        Next Ky
    End Function


End Module
