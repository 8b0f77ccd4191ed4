' Stand-in for the outside web framework's string and DataSet helpers.
Imports System.IO
Imports System.Xml

Namespace WELNONOFRW.FRW.TTDeveloper
    Public Class StrManip

        ''' <summary>
        ''' Reads XML into a new DataSet, against strSchema (XSD text) when it is not "".
        ''' </summary>
        Public Function FnXMLToDS(ByVal strXml As String, ByVal strSchema As String) As DataSet
            Try
                Dim ds As New DataSet
                If strSchema <> "" Then ds.ReadXmlSchema(New StringReader(strSchema))
                ds.ReadXml(New StringReader(strXml))
                Return ds
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' The DataSet as XML with its inline schema, so that FnXMLToDS gives back every table,
        ''' an empty one too.
        ''' </summary>
        Public Function FnDSToXML(ByVal ds As DataSet) As String
            Try
                Dim objOut As New StringWriter
                ds.WriteXml(objOut, XmlWriteMode.WriteSchema)
                Return objOut.ToString
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' The DataSet's rows as elements with their values as attributes.
        ''' </summary>
        Public Function FnXMLInAttrFrmt(ByVal ds As DataSet) As String
            Try
                Dim dsAttr As DataSet = ds.Copy
                For Each dtTable As DataTable In dsAttr.Tables
                    For Each dcColumn As DataColumn In dtTable.Columns
                        dcColumn.ColumnMapping = MappingType.Attribute
                    Next
                Next
                Return dsAttr.GetXml
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' The text of message strCode in language strLang (else its first text) from the message
        ''' file Resources\strResourceName.xml beside the program.
        ''' </summary>
        Public Function FNReadResource(ByVal strCode As String, ByVal strLang As String, ByVal strResourceName As String) As String
            Try
                Dim objDoc As New XmlDocument
                objDoc.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", strResourceName & ".xml"))
                Dim strText As String = Nothing
                For Each objNode As XmlElement In objDoc.DocumentElement.SelectNodes("data")
                    If objNode.GetAttribute("name") = strCode Then
                        If objNode.GetAttribute("lang") = strLang Then Return objNode.InnerText
                        If strText Is Nothing Then strText = objNode.InnerText
                    End If
                Next
                Return strText
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
