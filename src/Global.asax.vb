''' <summary>
''' The web application's class.
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' The machine the report files are written on, for the impersonation logon.
    ''' </summary>
    Public Shared ReadOnly Property MachineName() As String
        Get
            Return Environment.MachineName
        End Get
    End Property
End Class
