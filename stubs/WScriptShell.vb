' Stand-in for the Windows Script Host's WScript.Shell object, which CreateObject("WScript.Shell")
' gets from COM on Windows. Without COM, CreateObject finds this class by its ProgId. It holds the
' two members that Functions and Tools call, over Microsoft.Win32.Registry.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")>
Public Class WScriptShell
    ''' <summary>
    ''' Turns "HKCU\Key\Name" into the key's full name ("HKEY_CURRENT_USER\Key") and the value's name.
    ''' </summary>
    Private Shared Function Key_Of(ByVal path As String, ByRef name As String) As String
        Dim Roots As New Dictionary(Of String, String) From {{"HKCU", "HKEY_CURRENT_USER"}, {"HKLM", "HKEY_LOCAL_MACHINE"}, {"HKCR", "HKEY_CLASSES_ROOT"}}
        name = path.Substring(path.LastIndexOf("\") + 1)
        Dim Key As String = path.Substring(0, path.LastIndexOf("\"))
        Dim Root As String = Key.Split("\"c)(0).ToUpper()
        If Roots.ContainsKey(Root) Then Key = Roots(Root) & Key.Substring(Root.Length)
        Return Key
    End Function

    Public Function RegRead(ByVal path As String) As Object
        Dim Name As String = Nothing
        Dim Value As Object = Registry.GetValue(Key_Of(path, Name), Name, Nothing)
        ' As the real one, reading a value that is not there throws.
        If Value Is Nothing Then Throw New ArgumentException("Unable to open registry key " & path & " for reading.")
        Return Value
    End Function

    Public Sub RegWrite(ByVal path As String, ByVal value As Object, Optional ByVal type As String = "REG_SZ")
        Dim Name As String = Nothing
        Dim Key As String = Key_Of(path, Name)
        Select Case type
            Case "REG_DWORD"
                Registry.SetValue(Key, Name, CInt(value), RegistryValueKind.DWord)
            Case "REG_EXPAND_SZ"
                Registry.SetValue(Key, Name, value, RegistryValueKind.ExpandString)
            Case Else
                Registry.SetValue(Key, Name, value, RegistryValueKind.String)
        End Select
    End Sub
End Class
