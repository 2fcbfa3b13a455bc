' Finds the highest .NET Framework version recorded under the local machine's NDP registry key and
' returns it as three single digits separated by dots. GetVersionFromRegistry looks at each subkey
' whose name starts with "v". When such a key has no Version value, it also looks at that key's
' child subkeys, and it turns each accepted version into an integer. getDotNetVersion wraps it so
' that any failure gives an empty string.
Imports Microsoft.Win32
Module VersionTest
    ''' <summary>
    ''' Any exception becomes String.Empty, such as an empty version list or a version too short to
    ''' cut.
    ''' </summary>
    Function getDotNetVersion()
        Try
            Return GetVersionFromRegistry()
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    Function GetVersionFromRegistry() As String
        ' Opens the registry key for the .NET Framework entry.
        Dim rawVersion As String
        Dim versionList As New List(Of Integer)
        ' An empty machine name makes OpenRemoteBaseKey open the local registry.
        Using baseKey As RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, ""), ndpkey As RegistryKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\")

            For Each versionKeyName As String In ndpkey.GetSubKeyNames()
                If versionKeyName.StartsWith("v") Then

                    Using versionKey As RegistryKey = ndpkey.OpenSubKey(versionKeyName)
                    rawVersion = CStr(versionKey.GetValue("Version", ""))
                    Dim spValue As String = versionKey.GetValue("SP", "").ToString()
                    Dim installValue As String = versionKey.GetValue("Install", "").ToString()
                    If installValue = "" Then
                        If rawVersion <> "" Then
                            ' Keeps the first five characters and drops the dots, so "4.8.04084"
                            ' becomes "4.8.0" and then 480.
                            versionList.Add(Integer.Parse(rawVersion.Substring(0, 5).Replace(".", "")))
                        End If

                    ElseIf Not (spValue = "") AndAlso installValue = "1" AndAlso rawVersion <> "" Then
                        ' Install = 1 means the component is installed.
                        versionList.Add(Integer.Parse(rawVersion.Substring(0, 5).Replace(".", "")))
                    End If
                    ' A key with its own Version is fully handled here; only keys without one are
                    ' searched below.
                    If rawVersion <> "" Then Continue For

                    ' No version info; it must be in a child subkey.
                    For Each subKeyName As String In versionKey.GetSubKeyNames()
                        Using subKey As RegistryKey = versionKey.OpenSubKey(subKeyName)
                        rawVersion = CStr(subKey.GetValue("Version", ""))
                        If rawVersion <> "" Then
                            spValue = subKey.GetValue("SP", "").ToString()
                        End If
                        installValue = subKey.GetValue("Install", "").ToString()
                        If installValue = "" Then
                            If rawVersion <> "" Then
                                versionList.Add(Integer.Parse(rawVersion.Substring(0, 5).Replace(".", "")))
                            End If
                        ElseIf Not (spValue = "") AndAlso installValue = "1" Then
                            If rawVersion <> "" Then versionList.Add(Integer.Parse(rawVersion.Substring(0, 5).Replace(".", "")))
                        ElseIf installValue = "1" AndAlso rawVersion <> "" Then
                            versionList.Add(Integer.Parse(rawVersion.Substring(0, 5).Replace(".", "")))

                        End If

                        End Using
                    Next

                    End Using
                End If

            Next

            ' Max picks the largest integer, for example 480 from 480 and 353.
            Dim releaseKey As String = versionList.Max().ToString()
            Dim strversion As String = ""
            ' Each digit gets a trailing dot, so "480" becomes "4.8.0." before the cut below.
            For Each c As Char In releaseKey
                strversion = strversion & c & "."
            Next

            ' Needs at least three digits; fewer throws, which getDotNetVersion turns into an
            ' empty string.
            Return strversion.Substring(0, 5)
        End Using
    End Function
End Module
