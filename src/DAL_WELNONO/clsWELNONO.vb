Imports TTDataAccess.FRW.TTDataAccess

Namespace DAL_WELNONO
    Public Class clsWELNONO
        Private strConnString As String
        Private objDB As New DAComCon

        ''' <summary>
        ''' Reads the connection string the list requests use.
        ''' </summary>
        Public Function FuncInitComp() As Boolean
            strConnString = objDB.FuncGetConnString
            Return True
        End Function

        ''' <summary>
        ''' A drop-down's items (ItemValue, ItemText) for strPurpose, read on a connection opened under
        ''' strUnqID. The two trailing arguments are not used.
        ''' </summary>
        Public Function FnRtnListItem(ByVal strUnqID As String, ByVal strPurpose As String, ByVal objParam1 As Object, ByVal objParam2 As Object) As DataSet
            Try
                objDB.FuncCreateConnection(strUnqID, strConnString)
                Return objDB.FuncSPRtnDS(strUnqID, "dbo.SAM_SRtnListItem", strPurpose)
            Catch ex As Exception
                Throw
            Finally
                objDB.FuncCloseConnection(strUnqID)
            End Try
        End Function
    End Class
End Namespace
