Imports System
Imports Microsoft.Win32
''' <summary>
''' All keys live under HKEY_LOCAL_MACHINE.
''' </summary>
Module RegistryHelper
    ''' <summary>
    ''' Supplies "SOFTWARE" as the subkey under HKEY_LOCAL_MACHINE and passes the path and value
    ''' through unchanged.
    ''' </summary>
    Public Function SaveRegistryKeyValue(ByVal path As String, ByVal key As String, ByVal value As Object) As Boolean
        Return SaveRegistryKeyValue("SOFTWARE", path, key, value)
    End Function

    ''' <summary>
    ''' Missing keys along the path are created. Errors are logged and return False.
    ''' </summary>
    Public Function SaveRegistryKeyValue(ByVal subKey As String, ByVal path As String, ByVal key As String, ByVal value As Object) As Boolean
        Static RegRootKeyName As String = "HKEY_LOCAL_MACHINE\SOFTWARE"
        Static RegRootKeyNameLen As Integer = RegRootKeyName.Length
        Dim i As Integer
        Dim regKey As RegistryKey = Nothing
        Dim keyNames As String()

        Try
            ' A Nothing value is rejected before any key is opened, so the Finally block has no
            ' handle to close.
            If value Is Nothing Then
                Debug.WriteLine("Cannot set registry key " + key + " Value cannot be null")
                Return False

            Else
                ' Opens the base subkey for writing, creating it if it does not exist.
                regKey = Registry.LocalMachine.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree)
                ' With a path of two or fewer backslash-separated parts the loop does not run, and
                ' the value is written directly under subKey.
                keyNames = path.Split("\"c)
                ' The first two path parts are skipped. For example,
                ' "HKEY_LOCAL_MACHINE\SOFTWARE\A\B" resolves to subKey\A\B.
                For i = 2 To keyNames.Length - 1
                    Dim childKey As RegistryKey = regKey.CreateSubKey(keyNames(i), RegistryKeyPermissionCheck.ReadWriteSubTree)
                    ' Each parent handle is closed as soon as its child is opened, so only one
                    ' handle is open at a time and the Finally block closes the last one.
                    regKey.Close()
                    regKey = childKey
                    If regKey Is Nothing Then
                        Return False
                    End If
                Next

                ' SetValue chooses the registry value kind from the runtime type of value.
                regKey.SetValue(key, value)
            End If
            Return True

        Catch e As Exception
            Trace.WriteLine("Error Writing Registry Information: " + e.Message)
        Finally
            If regKey IsNot Nothing Then
                regKey.Close()
            End If
        End Try

        ' This line is reached only after an exception has been caught and logged.
        Return False
    End Function

    Public Function GetRegistryKeyValue(ByVal path As String, ByVal key As String) As Object
        ' Reads under HKEY_LOCAL_MACHINE\SOFTWARE using the same path-splitting rule as the write
        ' overload.
        Return GetRegistryKeyValue("SOFTWARE", path, key)
    End Function

    ''' <summary>
    ''' Opens keys read-only. Returns Nothing when any key on the path is missing or reading
    ''' fails.
    ''' </summary>
    Public Function GetRegistryKeyValue(ByVal subKey As String, ByVal path As String, ByVal key As String) As Object
        Dim i As Integer
        Static RootKeyName As String = "HKEY_LOCAL_MACHINE\SOFTWARE"
        Static RootKeyNameLen As Integer = RootKeyName.Length
        Dim regKey As RegistryKey = Nothing
        Dim keyNames As String()
        Dim regKeyValue As Object = Nothing

        Try
            regKey = Registry.LocalMachine.OpenSubKey(subKey, False)
            keyNames = path.Split("\"c)
            ' The loop skips the first two path parts, just as the write method does, so both
            ' methods resolve the same path to the same key.
            For i = 2 To keyNames.Length - 1
                Dim childKey As RegistryKey = regKey.OpenSubKey(keyNames(i), False)
                regKey.Close()
                regKey = childKey
                If regKey Is Nothing Then
                    Return Nothing
                End If
            Next

            ' GetValue returns Nothing when the named value is absent from the final key.
            regKeyValue = regKey.GetValue(key)
        Catch e As Exception
            Trace.WriteLine("Error Reading Registry Information: " + e.Message)
        Finally
            If regKey IsNot Nothing Then
                regKey.Close()
            End If
        End Try

        Return regKeyValue
    End Function
End Module
