Imports Microsoft.Win32

''' <summary>
''' The program's settings, kept in the registry under HKEY_CURRENT_USER\Software\Alrevo\Alrevo50,
''' one key per section.
''' </summary>
Public Class Settings
    ''' <summary>
    ''' Each settings section is a subkey of this path below HKEY_CURRENT_USER, and GetString and
    ''' SaveString append a backslash and the section name to it.
    ''' </summary>
    Private Const KeyPath As String = "Software\Alrevo\Alrevo50"
    Private Const KeyPath40 As String = "Software\Alrevo\Alrevo40"

    Public Shared Function GetString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String) As String
        ' The key opens read-only. A missing section key and a missing value both give Default.
        Using SectionKey As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyPath & "\" & Section)
            If SectionKey Is Nothing Then Return [Default]
            Return CStr(SectionKey.GetValue(Key, [Default]))
        End Using
    End Function

    Public Shared Sub SaveString(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        ' CreateSubKey opens the key for writing, and when it does not exist yet it creates the
        ' key together with any missing parents.
        Using SectionKey As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyPath & "\" & Section)
            SectionKey.SetValue(Key, Value)
        End Using
    End Sub

    ''' <summary>
    ''' Takes the settings of version 4.0 over once, while this version has none yet.
    ''' </summary>
    Public Shared Sub CopySettings40()
        Using OldKey As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyPath40), NewKey As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyPath)
            If OldKey Is Nothing Then Return
            ' Values written directly under the new path do not stop the copy. Only an existing
            ' section key does.
            If NewKey IsNot Nothing AndAlso NewKey.SubKeyCount > 0 Then Return
            For Each Section As String In OldKey.GetSubKeyNames
                Using SectionKey As RegistryKey = OldKey.OpenSubKey(Section)
                    ' Only the values of each section key are copied, not any deeper subkeys, and
                    ' each value is saved as a string through CStr.
                    For Each Key As String In SectionKey.GetValueNames
                        SaveString(Section, Key, CStr(SectionKey.GetValue(Key)))
                    Next
                End Using
            Next
        End Using
    End Sub
End Class
