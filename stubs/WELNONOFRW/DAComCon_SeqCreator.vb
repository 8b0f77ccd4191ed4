' Stand-in for the outside web framework's sequence creator.
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONOFRW.FRW.TTSeqCreator
    Public Class DAComCon_SeqCreator
        ''' <summary>
        ''' The next number of strPurpose's sequence, read on the connection opened under strKey, as
        ''' DataSet XML whose first table's first row has column Value.
        ''' </summary>
        Public Function GetNextValue(ByVal strKey As String, ByVal strPurpose As String, ByVal strOption As String) As String
            Try
                Dim objDB As New DAComCon
                Return New StrManip().FnDSToXML(objDB.FuncSPRtnDS(strKey, "dbo.SAM_SGetNextValue", strPurpose))
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
