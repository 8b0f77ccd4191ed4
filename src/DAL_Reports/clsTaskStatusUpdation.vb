Namespace DAL_Reports
    ''' <summary>
    ''' The routine report job's status update; Report.FnCusEnqRpt creates it and calls no member yet.
    ''' </summary>
    Public Class clsTaskStatusUpdation
    End Class
End Namespace
