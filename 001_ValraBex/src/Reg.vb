Option Compare Text
Imports System.Runtime.InteropServices 'DLLImport
Imports Microsoft.Win32


Public Class Reg
    Private Const E_ERR_BASE As Integer = &H80044650
    Private Const S_ERR_InvalidKeyName As String = "Invalid KeyName value"
    Private Const S_ERR_InvalidValueName As String = "Invalid value name"
    Private Const S_ERR_ComponentFailure As String = "CRegistry component failure"

    'public enums
    Public Enum ERegRoot
        ''' <summary>
        ''' Each value is the Win32 handle of a predefined root key and equals the matching
        ''' RegistryHive member, so the Select Case blocks below can compare m_RootKey with
        ''' RegistryHive values and GetAllSubKeys can pass it to RegOpenKeyEx as a parent handle.
        ''' </summary>
        eRegRoot_HKeyClassesRoot = &H80000000
        eRegRoot_HKeyCurrentUser = &H80000001
        eRegRoot_HKeyLocalMachine = &H80000002
        eRegRoot_HKeyUsers = &H80000003
        eRegRoot_HKeyCurrentConfig = &H80000005
        eRegRoot_HKeyDynData = &H80000006
    End Enum


    ''' <summary>
    ''' Codes follow the Win32 registry value types; DWord and DWordLittleEndian both have the value
    ''' 4, so they are the same member value.
    ''' </summary>
    Enum ERegValue
        eRegValue_None = 0
        eRegValue_Sz = 1
        eRegValue_ExpandSz = 2
        eRegValue_Binary = 3
        eRegValue_DWord = 4
        eRegValue_DWordLittleEndian = 4
        eRegValue_DWordBigEndian = 5
        eRegValue_Link = 6
        eRegValue_MultiSz = 7
        eRegValue_ResourceList = 8
        eRegValue_FullResourceDescriptor = 9
        eRegValue_ResourceRequirementsList = 10
    End Enum

    'private constants
    Private Const READ_CONTROL As Integer = &H20000
    Private Const STANDARD_RIGHTS_READ As Integer = (READ_CONTROL)
    Private Const SYNCHRONIZE As Integer = &H100000

    Private Const KEY_QUERY_VALUE As Short = &H1
    Private Const KEY_SET_VALUE As Short = &H2
    Private Const KEY_CREATE_SUB_KEY As Short = &H4
    Private Const KEY_ENUMERATE_SUB_KEYS As Short = &H8
    Private Const KEY_NOTIFY As Short = &H10
    Private Const KEY_CREATE_LINK As Short = &H20
    ''' <summary>
    ''' &amp;H3F is the OR of the six flags above: 1 + 2 + 4 + 8 + &amp;H10 + &amp;H20 = 63.
    ''' </summary>
    Private Const KEY_ALL_ACCESS As Short = &H3F

    Private Const REG_OPTION_NON_VOLATILE As Short = 0
    Private Const REG_OPTION_VOLATILE As Short = &H1

    Private Const REG_CREATED_NEW_KEY As Short = &H1
    Private Const REG_OPENED_EXISTING_KEY As Short = &H2

    Private Const STANDARD_RIGHTS_ALL As Integer = &H1F0000
    Private Const SPECIFIC_RIGHTS_ALL As Short = &HFFFFS

    Private Const ERROR_SUCCESS As Short = &H0
    Private Const ERROR_ACCESS_DENIED As Short = 5&
    Private Const ERROR_INVALID_DATA As Short = 13&
    Private Const ERROR_MORE_DATA As Short = 234&
    ''' <summary>
    ''' 259 is the code the enumeration APIs return once the index passes the last item; the loops
    ''' below stop on any code other than success, this one included.
    ''' </summary>
    Private Const ERROR_NO_MORE_ITEMS As Short = 259&

    ''' <summary>
    ''' Size in characters of the buffer GetAllSubKeys hands RegEnumKey for each subkey name.
    ''' </summary>
    Private Const MAX_Path As Short = 256

    Private Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Private Const REG_SZ As Short = 1

    Private vCommonString2 As String

    'private types
    Private Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Boolean
    End Structure

    'private API declarations
    Private Declare Function RegOpenKeyEx Lib "advapi32" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    ''' <summary>
    ''' The same ANSI entry point is declared under several names, each with a different type for
    ''' the data argument, so a string, an integer or a byte buffer given by its first element can
    ''' be passed without conversion.
    ''' </summary>
    Private Declare Function RegSetValueExStr Lib "advapi32" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByVal szData As String, ByVal cbData As Integer) As Integer
    Private Declare Function RegSetValueExLong Lib "advapi32" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByRef szData As Integer, ByVal cbData As Integer) As Integer
    Private Declare Function RegSetValueExByte Lib "advapi32" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByRef szData As Byte, ByVal cbData As Integer) As Integer

    Private Declare Function RegCloseKey Lib "advapi32" (ByVal hKey As Integer) As Integer

    ''' <summary>
    ''' lpData is taken by value as an Integer, so a caller can pass 0 and ask only for the type and
    ''' size of a value.
    ''' </summary>
    Private Declare Function RegQueryValueExNULL Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As Integer, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegQueryValueExStr Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal szData As String, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegQueryValueExLong Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef szData As Integer, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegQueryValueExByte Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef szData As Byte, ByRef lpcbData As Integer) As Integer

    Private Declare Function RegEnumKey Lib "advapi32.dll" Alias "RegEnumKeyA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpName As String, ByVal cbName As Integer) As Integer
    Private Declare Function RegEnumValue Lib "advapi32.dll" Alias "RegEnumValueA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As String, ByRef lpcbValueName As Integer, ByVal lpReserved As Integer, ByVal lpType As Integer, ByVal lpData As Integer, ByVal lpcbData As Integer) As Integer
    Private Declare Function RegQueryInfoKey Lib "advapi32.dll" Alias "RegQueryInfoKeyA" (ByVal hKey As Integer, ByVal lpClass As String, ByRef lpcbClass As Integer, ByVal lpReserved As Integer, ByRef lpcSubKeys As Integer, ByRef lpcbMaxSubKeyLen As Integer, ByRef lpcbMaxClassLen As Integer, ByRef lpcValues As Integer, ByRef lpcbMaxValueNameLen As Integer, ByRef lpcbMaxValueLen As Integer, ByRef lpcbSecurityDescriptor As Integer, ByRef lpftLastWriteTime As Long) As Integer
    Private Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String) As Integer
    Private Declare Function RegDeleteValue Lib "advapi32.dll" Alias "RegDeleteValueA" (ByVal hKey As Integer, ByVal lpValueName As String) As Integer


    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef lpvDest As Long, ByRef lpvSource As Long, ByVal cbCopy As Integer)
    Private Declare Function ExpandEnvironmentStrings Lib "kernel32" Alias "ExpandEnvironmentStringsA" (ByVal lpSrc As String, ByVal lpDst As String, ByVal nSize As Integer) As Integer

    'public properties
    Private Shared m_RootKey As ERegRoot

    ''' <summary>
    ''' Shared, so one setting applies to every caller. Until it is set or an instance is
    ''' constructed, m_RootKey holds 0, which matches no Case in the methods that switch on it, so
    ''' those methods touch no key.
    ''' </summary>
    Public Shared Property RootKey() As ERegRoot
        Get
            RootKey = m_RootKey
        End Get
        Set(ByVal Value As ERegRoot)
            m_RootKey = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns True when the hive's CreateSubKey yields a key, which it does both for a new key and
    ''' for one that already exists. Because KeyName is ByRef, with UsePreset the caller's variable
    ''' is left holding the prefixed path.
    ''' </summary>
    Public Shared Function CreateKey(ByRef UsePreset As Boolean, ByRef KeyName As String) As Boolean
        On Error Resume Next

        CreateKey = False


        Dim Newkey As Microsoft.Win32.RegistryKey = Nothing

        If UsePreset Then KeyName = "SOFTWARE\Ixvonix Software\" + SoftName + "\" + KeyName
        Select Case m_RootKey
            Case RegistryHive.ClassesRoot
                Newkey = Registry.ClassesRoot.CreateSubKey(KeyName)
            Case RegistryHive.CurrentConfig
                Newkey = Registry.CurrentConfig.CreateSubKey(KeyName)
            Case RegistryHive.CurrentUser
                Newkey = Registry.CurrentUser.CreateSubKey(KeyName)
            Case RegistryHive.DynData
                Newkey = Registry.PerformanceData.CreateSubKey(KeyName)
            Case RegistryHive.LocalMachine
                Newkey = Registry.LocalMachine.CreateSubKey(KeyName)
            Case RegistryHive.Users
                Newkey = Registry.Users.CreateSubKey(KeyName)
        End Select
        ' Newkey stays Nothing if no Case matched or CreateSubKey raised an error, and the result
        ' then stays False.
        If Not Newkey Is Nothing Then CreateKey = True
        Newkey.Close()


    End Function


    ''' <summary>
    ''' Only an empty key can be removed: DeleteSubKey raises an error for a key that still has
    ''' subkeys or does not exist. On Error Resume Next hides that error, so the caller gets no sign
    ''' of whether anything was deleted.
    ''' </summary>
    Public Shared Sub DeleteKey(ByRef UsePreset As Boolean, ByRef KeyName As String)
        On Error Resume Next
        Dim theKeyName As String = ""
        If UsePreset Then theKeyName = "SOFTWARE\Ixvonix Software\" + SoftName + "\" + KeyName Else theKeyName = KeyName


        Select Case m_RootKey
            Case RegistryHive.ClassesRoot
                Registry.ClassesRoot.DeleteSubKey(theKeyName)
            Case RegistryHive.CurrentConfig
                Registry.CurrentConfig.DeleteSubKey(theKeyName)
            Case RegistryHive.CurrentUser
                Registry.CurrentUser.DeleteSubKey(theKeyName)
            Case RegistryHive.DynData
                Registry.PerformanceData.DeleteSubKey(theKeyName)
            Case RegistryHive.LocalMachine
                Registry.LocalMachine.DeleteSubKey(theKeyName)
            Case RegistryHive.Users
                Registry.Users.DeleteSubKey(theKeyName)

        End Select

    End Sub
    ''' <summary>
    ''' The result tracks the exception flag. DeleteValue is False on entry, set True in the Catch
    ''' and inverted at the end, so a clean run returns True and any failure returns False. A
    ''' missing key makes OpenSubKey return Nothing and the chained call fails into the Catch, and a
    ''' missing value name also fails there. If m_RootKey matches no Case, nothing is deleted and
    ''' the result is still True.
    ''' </summary>
    Public Shared Function DeleteValue(ByRef UsePreset As Boolean, KeyName As String, ValueName As String, ThrowError As Boolean) As Boolean
        Dim theKeyName As String = ""
        Dim Key As Microsoft.Win32.RegistryKey

        Dim Skey As Microsoft.Win32.RegistryKey

        Try


            If UsePreset Then theKeyName = "SOFTWARE\Ixvonix Software\" + SoftName + "\" + KeyName Else theKeyName = KeyName


            Select Case m_RootKey
                Case RegistryHive.ClassesRoot
                    Registry.ClassesRoot.OpenSubKey(theKeyName, True).DeleteValue(ValueName)
                Case RegistryHive.CurrentConfig
                    Registry.CurrentConfig.OpenSubKey(theKeyName, True).DeleteValue(ValueName)
                Case RegistryHive.CurrentUser
                    ' This branch and the LocalMachine one open the key with ReadWriteSubTree
                    ' checking and SetValue rights, while the other hives use the plain writable
                    ' flag; either way the key has to be writable for DeleteValue to succeed.
                    Key = Registry.CurrentUser.OpenSubKey(theKeyName, RegistryKeyPermissionCheck.ReadWriteSubTree, System.Security.AccessControl.RegistryRights.SetValue)
                    Key.DeleteValue(ValueName)
                    Key.Close()
                Case RegistryHive.DynData
                    Registry.PerformanceData.OpenSubKey(theKeyName, True).DeleteValue(ValueName)
                Case RegistryHive.LocalMachine
                    Skey = Registry.LocalMachine.OpenSubKey(theKeyName, RegistryKeyPermissionCheck.ReadWriteSubTree, System.Security.AccessControl.RegistryRights.SetValue)
                    Skey.DeleteValue(ValueName)
                    Skey.Close()
                Case RegistryHive.Users
                    Registry.Users.OpenSubKey(theKeyName, True).DeleteValue(ValueName)
            End Select
        Catch e As Exception
            ' ThrowError only decides whether a message is shown; the exception is not rethrown,
            ' so the caller still sees just False.
            If ThrowError Then
                SoftFunctions.Message(Messkeys.FileManager, 146, e.Message, 0, MsgBoxStyle.Critical, SoftName)
            End If
            DeleteValue = True
        End Try

        DeleteValue = Not DeleteValue

    End Function

    ''' <summary>
    ''' Names are stored from index 1. Each hit grows SubKeys to the count plus one element, so
    ''' three subkeys give an array of four with element 0 unused and a return of 3. KeyName is
    ''' relative to the RootKey hive and gets no preset prefix. If the key cannot be opened, the
    ''' loop never runs, SubKeys stays Nothing and the result is 0.
    ''' </summary>
    Public Shared Function GetAllSubKeys(KeyName As String, ByRef SubKeys As String()) As Integer
        On Error Resume Next
        'Skriv en liste over alle delkeys i en actx og retunér antallet

        SubKeys = Nothing
        GetAllSubKeys = 0
        Dim hKey As Integer
        Dim i As Integer
        Dim lRetVal As Integer
        Dim nameSize As Integer
        Dim found As Integer
        i = 0
        lRetVal = RegOpenKeyEx(m_RootKey, KeyName, 0, KEY_ENUMERATE_SUB_KEYS, hKey)
        ' Runs until RegEnumKey reports anything other than success, normally when index i passes
        ' the last subkey.
        While lRetVal = ERROR_SUCCESS
            ' A fresh 256-character null buffer is made on every pass, so no leftovers from a
            ' longer earlier name can remain.
            Dim buffer As String = New String(vbNullChar, MAX_Path)
            Dim tempName As String

            nameSize = Len(buffer)
            lRetVal = RegEnumKey(hKey, i, buffer, nameSize)

            If lRetVal = ERROR_SUCCESS Then
                GetAllSubKeys = GetAllSubKeys + 1

                ReDim Preserve SubKeys(GetAllSubKeys)
                ' The name arrives null-terminated inside the padded buffer, so the text before
                ' the first null is the name. nameSize was passed by value and still holds 256 in
                ' the fallback branch.
                found = InStr(buffer, vbNullChar)
                If found > 0 Then
                    tempName = Microsoft.VisualBasic.Left(buffer, found - 1)
                Else
                    tempName = Microsoft.VisualBasic.Left(buffer, nameSize)
                End If

                SubKeys(GetAllSubKeys) = tempName
            End If

            i = i + 1
        End While

        If hKey <> 0 Then RegCloseKey(hKey)
    End Function
    ''' <summary>
    ''' Returns the value names, not the subkeys, of KeyName under the RootKey hive, with no preset
    ''' prefix. A key that cannot be opened, or whose info query fails, yields an empty list.
    ''' </summary>
    Public Shared Function GetAllValueNames(KeyName As String) As System.Collections.ArrayList
        On Error Resume Next
        GetAllValueNames = New System.Collections.ArrayList
        Dim hKey As Integer
        Dim i As Integer
        Dim lRetVal As Integer
        Dim maxSubKeyNameLen As Integer
        Dim sName As String
        Dim nameSize As Integer
        Dim junk As Integer
        Dim t As Long
        i = 0
        lRetVal = RegOpenKeyEx(m_RootKey, KeyName, 0, KEY_QUERY_VALUE, hKey)
        If lRetVal = ERROR_SUCCESS Then
            ' Of the counts returned, only the ninth argument is kept. It receives the length of
            ' the longest value name, whatever the variable's name suggests, and every other
            ' output goes to junk.
            lRetVal = RegQueryInfoKey(hKey, "", junk, 0, junk, junk, junk, junk, maxSubKeyNameLen, junk, junk, t)
            While lRetVal = ERROR_SUCCESS
                ' The buffer is one longer than the longest name to leave room for the terminating
                ' null. nameSize must be reset on every pass because RegEnumValue overwrites it
                ' with the length of the name it wrote. Example: a longest name of 6 gives a
                ' 7-character buffer, and for the name Colors nameSize comes back as 6.
                nameSize = maxSubKeyNameLen + 1
                sName = New String(vbNullChar, nameSize)

                If nameSize = 0 Then nameSize = 1
                ' Passing 0 for type, data and data size asks for the name only.
                lRetVal = RegEnumValue(hKey, i, sName, nameSize, 0, 0, 0, 0)
                If lRetVal = ERROR_SUCCESS Then
                    ' Left with the returned count strips the null padding from the name.
                    sName = Microsoft.VisualBasic.Left(sName, nameSize)
                    GetAllValueNames.Add(sName)
                End If

                i = i + 1
            End While
        End If

        If hKey <> 0 Then RegCloseKey(hKey)
    End Function
    ''' <summary>
    ''' Always reads under HKEY_CURRENT_USER, whatever RootKey holds. Registry.GetValue returns
    ''' DefaultValue when the value is absent but Nothing when the key itself is absent, so the next
    ''' line maps that case to DefaultValue too.
    ''' </summary>
    Public Shared Function GetValue(ByRef UsePreset As Boolean, KeyName As String, ValueName As String, Optional DefaultValue As Object = Nothing) As Object
        On Error Resume Next

        If UsePreset Then KeyName = "SOFTWARE\Ixvonix Software\" + SoftName + "\" + KeyName

        GetValue = Registry.GetValue("HKEY_CURRENT_USER\" + KeyName, ValueName, DefaultValue)
        If GetValue Is Nothing Then GetValue = DefaultValue

    End Function
    ''' <summary>
    ''' Reads from the RootKey hive with no preset prefix. A missing key or an unmatched root leaves
    ''' Key as Nothing, so Key.GetValue throws and the empty Catch absorbs it; that, like a missing
    ''' value, ends with DefaultValue.
    ''' </summary>
    Public Shared Function GetValueOtherKeys(KeyName As String, ByVal ValueName As String, Optional DefaultValue As Object = Nothing) As Object
        GetValueOtherKeys = Nothing
        Try
            Dim Key As Microsoft.Win32.RegistryKey = Nothing


            Select Case m_RootKey
                Case RegistryHive.ClassesRoot
                    Key = Registry.ClassesRoot.OpenSubKey(KeyName)
                Case RegistryHive.CurrentConfig
                    Key = Registry.CurrentConfig.OpenSubKey(KeyName)
                Case RegistryHive.CurrentUser
                    Key = Registry.CurrentUser.OpenSubKey(KeyName)
                Case RegistryHive.DynData
                    Key = Registry.PerformanceData.OpenSubKey(KeyName)
                Case RegistryHive.LocalMachine
                    Key = Registry.LocalMachine.OpenSubKey(KeyName)
                Case RegistryHive.Users
                    Key = Registry.Users.OpenSubKey(KeyName)
            End Select
            GetValueOtherKeys = Key.GetValue(ValueName)
            Key.Close()
        Catch e As Exception
        End Try
        If GetValueOtherKeys Is Nothing Then GetValueOtherKeys = DefaultValue

    End Function


    ''' <summary>
    ''' Calls the API twice: first with an empty buffer and size 0 to learn the length the expansion
    ''' needs, then with a buffer built from that length to receive the expanded text.
    ''' </summary>
    Private Function ExpandEnvStr(ByRef sData As String) As String
        On Error Resume Next
        Dim lBufferLen As Integer
        Dim lReturn As Integer
        Dim sBuffer As String = ""

        lReturn = ExpandEnvironmentStrings(sData, sBuffer, lBufferLen)
        sBuffer = New String(vbNullChar, lReturn - 1)
        lReturn = ExpandEnvironmentStrings(sData, sBuffer, lReturn)

        ExpandEnvStr = sBuffer
    End Function

    ''' <summary>
    ''' Writes under HKEY_CURRENT_USER regardless of RootKey. Registry.SetValue creates the key if
    ''' it does not exist, and the value is stored as a string unless ValueType says otherwise.
    ''' Errors are swallowed, so a failed write is silent.
    ''' </summary>
    Public Shared Sub SetValue(ByRef UsePreset As Boolean, KeyName As String, ValueName As String, Value As Object, Optional ValueType As RegistryValueKind = RegistryValueKind.String)
        On Error Resume Next

        If UsePreset Then KeyName = "SOFTWARE\Ixvonix Software\" + SoftName + "\" + KeyName

        Registry.SetValue("HKEY_CURRENT_USER\" + KeyName, ValueName, Value, ValueType)
    End Sub


    ''' <summary>
    ''' Writes only into an existing key under the RootKey hive, because OpenSubKey does not create
    ''' keys. For a missing key, Key stays Nothing, both calls below raise errors that are skipped,
    ''' and nothing is written. The registry type comes from the runtime type of Value; for example,
    ''' an Integer is stored as a DWORD.
    ''' </summary>
    Public Shared Sub SetValueOtherKeys(UsePreset As Boolean, KeyName As String, ValueName As String, Value As Object)
        On Error Resume Next

        If UsePreset Then KeyName = "SOFTWARE\Ixvonix Software\" + SoftName + "\" + KeyName
        Dim Key As Microsoft.Win32.RegistryKey = Nothing


        Select Case m_RootKey
            Case RegistryHive.ClassesRoot
                Key = Registry.ClassesRoot.OpenSubKey(KeyName, True)
            Case RegistryHive.CurrentConfig
                Key = Registry.CurrentConfig.OpenSubKey(KeyName, True)
            Case RegistryHive.CurrentUser
                Key = Registry.CurrentUser.OpenSubKey(KeyName, True)
            Case RegistryHive.DynData
                Key = Registry.PerformanceData.OpenSubKey(KeyName, True)
            Case RegistryHive.LocalMachine
                Key = Registry.LocalMachine.OpenSubKey(KeyName, True)
            Case RegistryHive.Users
                Key = Registry.Users.OpenSubKey(KeyName, True)
        End Select
        Key.SetValue(ValueName, Value)
        Key.Close()
    End Sub

    ''' <summary>
    ''' The hive comes from the KeyType argument rather than from RootKey.
    ''' </summary>
    Public Shared Function KeyExists(UsePreset As Boolean, KeyName As String, KeyType As ERegRoot) As Boolean
        On Error Resume Next
        If UsePreset Then KeyName = "SOFTWARE\Ixvonix Software\" + SoftName + "\" + KeyName
        Dim Key As RegistryKey

        ' Any hive other than these three returns False. The key is opened for reading only.
        If KeyType = ERegRoot.eRegRoot_HKeyCurrentUser Then
            Key = Registry.CurrentUser.OpenSubKey(KeyName)
            If Key IsNot Nothing Then
                Key.Close()
                KeyExists = True : Exit Function
            Else
                KeyExists = False
                Exit Function
            End If
        ElseIf KeyType = ERegRoot.eRegRoot_HKeyLocalMachine Then
            Key = Registry.LocalMachine.OpenSubKey(KeyName)
            If Key IsNot Nothing Then
                Key.Close()
                KeyExists = True : Exit Function
            Else
                KeyExists = False
                Exit Function
            End If
        ElseIf KeyType = ERegRoot.eRegRoot_HKeyClassesRoot Then
            Key = Registry.ClassesRoot.OpenSubKey(KeyName)
            If Key IsNot Nothing Then
                Key.Close()
                KeyExists = True
            Else
                KeyExists = False
            End If
        End If
    End Function


    Private Sub Class_Initialize_Renamed()
        On Error Resume Next

        m_RootKey = ERegRoot.eRegRoot_HKeyClassesRoot
    End Sub

    ''' <summary>
    ''' Every instance that is constructed resets the shared RootKey to HKEY_CLASSES_ROOT,
    ''' overwriting any root chosen earlier through the property.
    ''' </summary>
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Returns True when every step succeeded. Errors are skipped by On Error Resume Next and the
    ''' later steps still run, and any of them makes the result False.
    ''' </summary>
    Public Shared Function AssociateFile(Extension As String, ByRef Description As String, ByRef Icon As String) As Boolean
        On Error Resume Next

        Dim Handle As String
        Dim strCommand As String


        ' Handle is the assembly name followed by the extension; for example, App and .xyz give
        ' App.xyz. It names the file-type key that the extension key points to.
        Handle = My.Application.Info.AssemblyName + Extension
        ' Get the path of the EXE that will become the default handler for
        ' files with this extension.
        Dim strProgPath As String = IO.Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName + ".exe")

        Dim rkClasses As RegistryKey

        ' Create the extension subkey. This tells Windows to associate files
        ' with this extension with the handler key.
        rkClasses = Registry.ClassesRoot.CreateSubKey(Extension, RegistryKeyPermissionCheck.ReadWriteSubTree)
        rkClasses.SetValue("", Handle)
        ' The content type is application/ followed by Description, so a Description of notes
        ' gives application/notes.
        rkClasses.SetValue("ContentType", ("application/" + Description))
        rkClasses.Close()

        ' Create the handler subkey and give it the description of the file type.
        rkClasses = Registry.ClassesRoot.CreateSubKey(Handle, RegistryKeyPermissionCheck.ReadWriteSubTree)
        rkClasses.SetValue("", Description)
        rkClasses.Close()

        ' Now set the icon to use when files are displayed. The path is saved
        ' in a "DefaultIcon" key. You use the same register method as above, but
        ' you supply a path\filename for the parameter.
        rkClasses = Registry.ClassesRoot.CreateSubKey(Handle & "\DefaultIcon", RegistryKeyPermissionCheck.ReadWriteSubTree)
        ' Under Option Compare Text this tests for a non-empty Icon; an empty one falls back to
        ' Main.ico in the program's directory.
        If Icon > "" Then
            rkClasses.SetValue("", Icon)
        Else
            rkClasses.SetValue("", IO.Path.Combine(My.Application.Info.DirectoryPath, "Main.ico"))
        End If
        rkClasses.Close()

        ' Associate how to start the program. To do this you create inside the
        ' handler key a key called "shell\open\command" whose value is the
        ' command line to run. The quotes keep long filenames working, and "%1"
        ' tells Windows to supply the file that was opened.
        rkClasses = Registry.ClassesRoot.CreateSubKey(Handle & "\shell\open\command", RegistryKeyPermissionCheck.ReadWriteSubTree)
        ' With the program at C:\Apps\App.exe this builds "C:\Apps\App.exe" "%1", with both parts
        ' quoted.
        strCommand = """" & strProgPath & """ ""%1"""
        rkClasses.SetValue("", strCommand)
        rkClasses.Close()
        AssociateFile = (Err.Number = 0)
    End Function

    ''' <summary>
    ''' Maps a root to its hive's name, such as HKEY_CURRENT_USER. The DynData root maps to the
    ''' performance-data hive, and a root that matches no Case returns Nothing.
    ''' </summary>
    Shared Function GetRegistryPath(rot As ERegRoot) As String
        On Error Resume Next
        Select Case rot
            Case RegistryHive.ClassesRoot
                GetRegistryPath = Registry.ClassesRoot.Name
            Case RegistryHive.CurrentConfig
                GetRegistryPath = Registry.CurrentConfig.Name
            Case RegistryHive.CurrentUser
                GetRegistryPath = Registry.CurrentUser.Name
            Case RegistryHive.DynData
                GetRegistryPath = Registry.PerformanceData.Name
            Case RegistryHive.LocalMachine
                GetRegistryPath = Registry.LocalMachine.Name
            Case RegistryHive.Users
                GetRegistryPath = Registry.Users.Name
        End Select
    End Function
End Class
