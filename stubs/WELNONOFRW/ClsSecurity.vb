' Stand-in for the Windows logon impersonation DLL (a sign-in service; no Windows logon here).
' It keeps who is logged on as whom, and changes no identity.
Imports System.Configuration

Namespace WELNONO.SAM
    Public Class ClsSecurity
        Private strLogonMachine As String

        ''' <summary>
        ''' True when strUserName is not the settings' NCUserName, the account reports are written as.
        ''' </summary>
        Public Function IsImpersonation(ByVal strUserName As String) As Boolean
            Return Not String.Equals(strUserName, ConfigurationManager.AppSettings("NCUserName"), StringComparison.OrdinalIgnoreCase)
        End Function

        Public Sub Logon(ByVal strMachineName As String)
            strLogonMachine = strMachineName
        End Sub

        Public Sub Logoff()
            strLogonMachine = Nothing
        End Sub
    End Class
End Namespace
