''' <summary>
''' Reads, writes and deletes entries under one fixed HKEY_LOCAL_MACHINE subtree, joining
''' CARegistryPath with the caller's key on every call and keeping no state between calls. Only
''' CaRegGetValue creates missing keys; CaRegSetValue and CaRegDeleteKey open without creating and
''' return False when the key is absent, so a read can let a later write succeed.
''' </summary>
Public Module cav6_registry_sdk

#Region "Standard Registry Functions"

    Private Const CARegistryPath As String = "SOFTWARE\ElvaNix Software"

    Function CaRegGetValue(ByVal strKey As String, ByVal strValueName As String, Optional ByVal strDefault As Object = "") As String

        'declare return variable as the default value
        CaRegGetValue = strDefault.ToString

        Try

            Dim objReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CARegistryPath & "\" & strKey, True)

            'see if OpenSubKey succeeded; if not then create the key
            If objReg Is Nothing Then
                objReg = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(CARegistryPath & "\" & strKey)

                'if the key creation was not successful, then just create the parent and try again
                If objReg Is Nothing Then
                    objReg = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(CARegistryPath)
                    objReg = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(CARegistryPath & "\" & strKey)
                End If

            End If

            ' A missing value yields the default, e.g. default "0" returns "0"; if the key still
            ' could not be opened or created, the Catch swallows the error and the default set
            ' earlier is returned.
            CaRegGetValue = CStr(objReg.GetValue(strValueName, strDefault))

            objReg.Close()


        Catch ex As Exception

        End Try


    End Function


    Function CaRegSetValue(ByVal strKey As String, ByVal strValueName As String, ByVal strValue As String) As Boolean
        Try
            Dim objReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CARegistryPath & "\" & strKey, True)
            objReg.SetValue(strValueName, strValue)
            objReg.Close()
            CaRegSetValue = True
        Catch ex As Exception
            CaRegSetValue = False
        End Try
    End Function


    Function CaRegDeleteKey(ByVal strKey As String, ByVal strValueName As String) As Boolean

        Try
            Dim objReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CARegistryPath & "\" & strKey, True)
            ' The True flag makes a missing subkey throw, which the Catch turns into False; a
            ' subkey that has subkeys of its own also throws.
            objReg.DeleteSubKey(strValueName, True)
            objReg.Close()
            CaRegDeleteKey = True
        Catch ex As Exception
            CaRegDeleteKey = False
        End Try
    End Function


#End Region

End Module
