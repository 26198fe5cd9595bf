Namespace WebbrowserCheck
    ''' <summary>
    ''' Makes the WPF WebBrowser of this program render with the current Internet Explorer engine
    ''' instead of the old compatibility mode.
    ''' </summary>
    Public Class WebbrowserChecker
        Private Const FEATURE_BROWSER_EMULATION As String = "Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION"
        Private Const IE11_EMULATION As Integer = 11001

        ''' <summary>
        ''' Registers strTitle & ".exe" for browser emulation under the current user, writing the
        ''' value only when it is missing or different. Test and production builds get the same
        ''' value. A registry error is swallowed.
        ''' </summary>
        Public Shared Sub DoWebbrowserCheck(ByVal strTitle As String, ByVal bIsProduction As Boolean)
            Try
                Using keyEmulation = My.Computer.Registry.CurrentUser.CreateSubKey(FEATURE_BROWSER_EMULATION)
                    Dim strExeName As String = strTitle & ".exe"
                    If Not IE11_EMULATION.Equals(keyEmulation.GetValue(strExeName)) Then
                        keyEmulation.SetValue(strExeName, IE11_EMULATION, Microsoft.Win32.RegistryValueKind.DWord)
                    End If
                End Using
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Namespace
