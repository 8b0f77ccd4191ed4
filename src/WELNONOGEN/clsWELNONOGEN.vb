Namespace WELNONOGEN
    Public Class clsWELNONOGEN

        ''' <summary>
        ''' The value of event variable strName (a Collection with "Name" and "Value"), "" when the
        ''' message does not carry it.
        ''' </summary>
        Public Function FnRtnEntColValue(ByVal colEntVar() As Collection, ByVal strName As String) As String
            Try
                If Not colEntVar Is Nothing Then
                    For Each colVar As Collection In colEntVar
                        If colVar("Name") = strName Then Return colVar("Value")
                    Next
                End If
                Return ""
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Sets event variable strName to strValue, adding it when the message does not carry it.
        ''' </summary>
        Public Function FnChngEntColValues(ByRef colEntVar() As Collection, ByVal strName As String, ByVal strValue As String) As Boolean
            Try
                If Not colEntVar Is Nothing Then
                    For Each colVar As Collection In colEntVar
                        If colVar("Name") = strName Then
                            colVar.Remove("Value")
                            colVar.Add(strValue, "Value")
                            Return True
                        End If
                    Next
                End If
                Dim colNew As New Collection
                colNew.Add(strName, "Name")
                colNew.Add(strValue, "Value")
                If colEntVar Is Nothing Then ReDim colEntVar(0) Else ReDim Preserve colEntVar(colEntVar.Length)
                colEntVar(colEntVar.Length - 1) = colNew
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
