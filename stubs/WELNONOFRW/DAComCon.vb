' Stand-in for the outside framework's data access (TTDataAccess) on PostgreSQL through Npgsql.
' Connections are kept by key and shared by every instance; each one works in a transaction that
' FuncCloseConnection commits.
Imports System.Security.Cryptography
Imports System.Text
Imports Npgsql

Namespace TTDataAccess.FRW.TTDataAccess
    Public Class DAComCon
        Private Shared colTxn As New Dictionary(Of String, NpgsqlTransaction)

        ''' <summary>
        ''' Opens a connection under strKey (closing one already kept there) and begins its transaction.
        ''' </summary>
        Public Function FuncCreateConnection(ByVal strKey As String, ByVal strConnString As String) As Boolean
            Try
                FuncCloseConnection(strKey)
                Dim objCon As New NpgsqlConnection(strConnString)
                objCon.Open()
                SyncLock colTxn
                    colTxn(strKey) = objCon.BeginTransaction()
                End SyncLock
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Commits and closes the connection kept under strKey. A key never opened is no error.
        ''' </summary>
        Public Function FuncCloseConnection(ByVal strKey As String) As Boolean
            Dim objTxn As NpgsqlTransaction = Nothing
            SyncLock colTxn
                If strKey Is Nothing OrElse Not colTxn.TryGetValue(strKey, objTxn) Then Return False
                colTxn.Remove(strKey)
            End SyncLock
            Dim objCon As NpgsqlConnection = objTxn.Connection
            Try
                objTxn.Commit()
            Finally
                objCon.Close()
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Rolls back the work done under strKey; what follows runs in a new transaction.
        ''' </summary>
        Public Function FuncRollbackTransaction(ByVal strKey As String) As Boolean
            SyncLock colTxn
                Dim objCon As NpgsqlConnection = colTxn(strKey).Connection
                colTxn(strKey).Rollback()
                colTxn(strKey) = objCon.BeginTransaction()
            End SyncLock
            Return True
        End Function

        ''' <summary>
        ''' Runs the set-returning function strProcName with objValues as its parameters on the
        ''' connection kept under strKey; its rows come back as table "Table".
        ''' </summary>
        Public Function FuncSPRtnDS(ByVal strKey As String, ByVal strProcName As String, ByVal ParamArray objValues() As Object) As DataSet
            Try
                Dim objTxn As NpgsqlTransaction
                SyncLock colTxn
                    objTxn = colTxn(strKey)
                End SyncLock
                Dim strArgs As New List(Of String)
                Using objCmd As New NpgsqlCommand("", objTxn.Connection, objTxn)
                    For intCt As Integer = 0 To objValues.Length - 1
                        objCmd.Parameters.AddWithValue("p" & intCt, If(objValues(intCt), DBNull.Value))
                        strArgs.Add("@p" & intCt)
                    Next
                    objCmd.CommandText = "SELECT * FROM " & strProcName & "(" & String.Join(", ", strArgs) & ")"
                    Dim ds As New DataSet
                    Call New NpgsqlDataAdapter(objCmd).Fill(ds)
                    Return ds
                End Using
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' The database connection string from the settings.
        ''' </summary>
        Public Function FuncGetConnString() As String
            Return New WELNONOFRW.FRW.CBS_Config.CBS_Config().GetCnStr
        End Function

        ''' <summary>
        ''' Decodes base64 text enciphered with TripleDES (ECB, PKCS7) under the MD5 hash of strKey.
        ''' </summary>
        Public Function TripleDESDecode(ByVal strText As String, ByVal strKey As String) As String
            Try
                Using objMD5 As MD5 = MD5.Create(), objDES As TripleDES = TripleDES.Create()
                    objDES.Key = objMD5.ComputeHash(Encoding.UTF8.GetBytes(strKey))
                    objDES.Mode = CipherMode.ECB
                    Dim bytText() As Byte = Convert.FromBase64String(strText)
                    Return Encoding.UTF8.GetString(objDES.CreateDecryptor().TransformFinalBlock(bytText, 0, bytText.Length))
                End Using
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
