' Builds the WebProxy for the web service clients from the current user's registry values,
' returning Nothing when useProxy is absent or false. Any exception while reading the values or
' decrypting the password is swallowed, so the caller gets whatever proxy existed at that point.
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

Public Class DAProxy

    Public Function Proxy() As WebProxy

        ' Convert.ToBoolean turns a missing value (Nothing) into False, so by default no proxy is
        ' built.
        Dim useProxy As Boolean = Convert.ToBoolean(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\CALRELIO-Solutions\America's Army Utility Package\Network", "useProxy", Nothing))

        Dim ToReturn As WebProxy = Nothing

        If useProxy Then
            Dim proxyHost As String = ""
            Dim proxyPassword() As Byte
            Dim proxyPort As Integer
            Dim proxyUsername As String = ""

            Try

                proxyHost = Convert.ToString(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\CALRELIO-Solutions\America's Army Utility Package\Network", "proxyHost", Nothing))
                ' A missing port value becomes 0 through Convert.ToInt32.
                proxyPort = Convert.ToInt32(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\CALRELIO-Solutions\America's Army Utility Package\Network", "proxyPort", Nothing))
                proxyUsername = Convert.ToString(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\CALRELIO-Solutions\America's Army Utility Package\Network", "proxyUsername", Nothing))
                proxyPassword = CType(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\CALRELIO-Solutions\America's Army Utility Package\Network", "proxyPassword", Nothing), Byte())

                ToReturn = New WebProxy(proxyHost, proxyPort)
                ' Set first: this setter replaces Credentials with the default ones.
                ToReturn.UseDefaultCredentials = True

                ' With no proxyPassword value the array is Nothing and this check throws; the
                ' catch then returns the proxy with default credentials only.
                If (proxyPassword.Length <> 0) Then
                    ' The password was encrypted with DPAPI for the current user using this
                    ' entropy, and the decrypted bytes are read as ASCII.
                    Dim proxyKeyEntropy() As Byte = CType(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\CALRELIO-Solutions\America's Army Utility Package", "entropy", Nothing), Byte())
                    ToReturn.Credentials = New NetworkCredential( _
                        proxyUsername, _
                        Encoding.ASCII.GetString(ProtectedData.Unprotect( _
                            proxyPassword, _
                            proxyKeyEntropy, _
                            DataProtectionScope.CurrentUser _
                        )) _
                    )
                End If

            Catch ex As Exception

            End Try
        End If

        Return ToReturn

    End Function


End Class
