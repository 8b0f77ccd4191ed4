' Stand-in for the outside web framework's settings reader.
Imports System.Configuration

Namespace WELNONOFRW.FRW.CBS_Config
    Public Class CBS_Config
        ''' <summary>
        ''' The database connection string, appSettings key "ConnectionString".
        ''' </summary>
        Public Function GetCnStr() As String
            Return ConfigurationManager.AppSettings("ConnectionString")
        End Function
    End Class
End Namespace
