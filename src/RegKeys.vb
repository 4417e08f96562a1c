' Wraps the ANSI advapi32 registry calls to write and read string values. Each function opens or
' creates a key, does one operation and closes the handle. UpdateKey stores every value as REG_SZ.
' GetKeyValue returns an empty string on any failure, so callers cannot tell a missing value from
' an error.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module RegKeys

' Registry Specific Access Rights
Private Const READ_CONTROL As Integer = &H20000
Private Const KEY_QUERY_VALUE As Short = (&H1s)
Private Const KEY_SET_VALUE As Short = (&H2s)
Private Const KEY_CREATE_SUB_KEY As Short = (&H4s)
Private Const KEY_ENUMERATE_SUB_KEYS As Short = (&H8s)
Private Const KEY_NOTIFY As Short = (&H10s)
Private Const KEY_CREATE_LINK As Short = (&H20s)
Private Const KEY_WRITE As Decimal = (READ_CONTROL Or KEY_SET_VALUE Or KEY_CREATE_SUB_KEY)
Private Const KEY_READ As Single = (READ_CONTROL Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY)
Private Const KEY_EXECUTE As Integer = CInt(KEY_READ)
Private Const REG_OPTION_NON_VOLATILE As Short = 0
''' <summary>
''' Every open and create in this module asks for this combined mask.
''' </summary>
Private Const KEY_ALL_ACCESS As Double = (READ_CONTROL Or KEY_QUERY_VALUE Or KEY_SET_VALUE Or KEY_CREATE_SUB_KEY Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY Or KEY_CREATE_LINK)

' Registry Key ROOT Types
Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
Public Const HKEY_CURRENT_USER As Integer = &H80000001
Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
Public Const HKEY_USERS As Integer = &H80000003
Public Const HKEY_PERFORMANCE_DATA As Integer = &H80000004

' Reg Key Data Types
Private Const REG_SZ As Short = 1 ' Unicode nul terminated string
Private Const REG_EXPAND_SZ As Short = 2 ' Unicode nul terminated string
Private Const REG_BINARY As Short = 3 ' Free form binary
Private Const REG_DWORD As Short = 4 ' 32-bit number


Private Const ERROR_NONE As Short = 0
Private Const ERROR_BADKEY As Short = 2
Private Const ERROR_ACCESS_DENIED As Short = 8
Public Const ERROR_SUCCESS As Short = 0

''' <summary>
''' Passed by reference to RegCreateKeyEx.
''' </summary>
Private Structure SECURITY_ATTRIBUTES
    Dim nLength As Integer
    Dim lpSecurityDescriptor As Integer
    Dim bInheritHandle As Boolean
End Structure

Public Declare Function RegCloseKey Lib "advapi32" (ByVal hKey As Integer) As Integer
Private Declare Function RegCreateKeyEx Lib "advapi32" Alias "RegCreateKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer
Public Declare Function RegOpenKeyEx Lib "advapi32" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
Public Declare Function RegOpenKey Lib "advapi32.dll" Alias "RegOpenKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByRef phkResult As Integer) As Integer
Private Declare Function RegQueryValueEx Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
Private Declare Function RegSetValueEx Lib "advapi32" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByVal lpData As String, ByVal cbData As Integer) As Integer
Private Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String) As Integer
Private Declare Function RegDeleteValue Lib "advapi32.dll" Alias "RegDeleteValueA" (ByVal hKey As Integer, ByVal lpValueName As String) As Integer

''' <summary>
''' RegCreateKeyEx opens the path or creates any missing part of it, then one string value is
''' written. Returns True only if both steps succeed.
''' </summary>
Public Function UpdateKey(ByVal KeyRoot As Integer, ByVal keyname As String, ByVal SubKeyName As String, ByVal SubKeyValue As String) As Boolean
    Dim RetVal As Integer
    Dim ptr_Key As Integer
    Dim Result As Integer
    Dim SA As SECURITY_ATTRIBUTES
        
    SA.nLength = 50
    SA.lpSecurityDescriptor = 0
    SA.bInheritHandle = True

    Result = RegCreateKeyEx(KeyRoot, keyname, 0, REG_SZ, 0, KEY_ALL_ACCESS, SA, ptr_Key, RetVal)
    
    If Result <> ERROR_SUCCESS Then
        GoTo UpdateKey_Error
    End If

    ' An empty value is stored as a single space, so it reads back as " " rather than "".
    If SubKeyValue = "" Then SubKeyValue = " "

    ' Code page 1252 has one byte per character, so this is the character count. The terminating
    ' null is not counted.
    Result = RegSetValueEx(ptr_Key, SubKeyName, 0, REG_SZ, SubKeyValue, System.Text.Encoding.GetEncoding(1252).GetBytes(SubKeyValue).Length)
    If Result <> ERROR_SUCCESS Then
        GoTo UpdateKey_Error
    End If

    Result = RegCloseKey(ptr_Key)

    UpdateKey = True : Exit Function

UpdateKey_Error:

    UpdateKey = False
    Result = RegCloseKey(ptr_Key)

End Function

''' <summary>
''' The arguments are passed by reference but never changed. Reads at most 1024 bytes into a buffer
''' filled with nulls.
''' </summary>
Public Function GetKeyValue(ByRef KeyRoot As Integer, ByRef keyname As String, ByRef SubKeyRef As String) As String
    Dim i As Integer
    Dim Result As Integer
    Dim RetVal As Integer
    Dim TryRead As String
    Dim Result_Renamed As String
    Dim LenSItem As Integer
    Dim ltype As Integer
    Dim ptr_Key As Integer

    Result = RegOpenKeyEx(KeyRoot, keyname, 0, KEY_ALL_ACCESS, ptr_Key)
    If Result <> ERROR_SUCCESS Then
        GoTo GetKeyValue_Error
    End If
    
    TryRead = New String(Chr(0), 1024)
        LenSItem = 1024
        RetVal = RegQueryValueEx(ptr_Key, SubKeyRef, 0, ltype, TryRead, LenSItem) ' get/creates Key

        If RetVal <> 0 Then
            GoTo GetKeyValue_Error
        End If

        ' Cuts the text at the first null, which marks the end of the returned data.
        TryRead = Left(TryRead, InStr(TryRead, Chr(0)) - 1)

        Select Case ltype
            Case REG_SZ, REG_EXPAND_SZ
                Result_Renamed = TryRead
            Case REG_BINARY
                Result_Renamed = TryRead
            Case REG_DWORD
                ' A DWORD is stored least significant byte first. Walking from the last byte back
                ' to the first puts the most significant hex digits in front.
                For i = Len(TryRead) To 1 Step -1
                    Result_Renamed = Result_Renamed & Hex(Asc(Mid(TryRead, i, 1)))
                Next i
                Result_Renamed = VB6.Format("&h" & Result_Renamed)
        End Select

        GetKeyValue = Result_Renamed

        Result = RegCloseKey(ptr_Key)
        Exit Function
        
GetKeyValue_Error:
    
    ' vbNullString compares equal to "", matching the empty checks in Protection.
    GetKeyValue = vbNullString
    Result = RegCloseKey(ptr_Key)


End Function

''' <summary>
''' With a value name, deletes that value, and "*" targets the key's unnamed default value. Without
''' one, deletes the key itself. Returns True when the last call returned 0.
''' </summary>
Public Function DeleteSetting_Renamed(ByVal KeyRoot As Integer, ByVal keyname As String, Optional ByVal Key As String = "") As Boolean
    Dim Result As Integer
    Dim ptr_Key As Integer

    ' Any non-zero length counts as True here.
    If Len(Key) Then
        Result = RegOpenKeyEx(KeyRoot, keyname, 0, KEY_ALL_ACCESS, ptr_Key)
        If Result = ERROR_SUCCESS Then
            If Key = "*" Then Key = vbNullString
            Result = RegDeleteValue(ptr_Key, Key)
        End If
    Else
        Result = RegOpenKeyEx(KeyRoot, keyname, 0, KEY_ALL_ACCESS, ptr_Key)
        If Result = ERROR_SUCCESS Then Result = RegDeleteKey(KeyRoot, keyname)
    End If
    Call RegCloseKey(ptr_Key)

    DeleteSetting_Renamed = (Result = ERROR_NONE)

End Function
End Module
