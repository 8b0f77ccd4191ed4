Namespace BRValidation
    ''' <summary>
    ''' The screen's business-rule validation; OM_Report creates it and calls no member yet.
    ''' </summary>
    Public Class ClsBRValidation
    End Class
End Namespace
