' Stand-in for the outside web framework's screen message reader/writer.
' A screen message has this form, and is written back in the same form:
'   <MESSAGE>
'     <EVENTVAR><evScrId>..</evScrId><evUsrId>..</evUsrId>..</EVENTVAR>
'     <DETAIL><TBLCONTROL>..</TBLCONTROL>..</DETAIL>   (the screen's tables, any root name)
'     <ERRMSG>..</ERRMSG>
'   </MESSAGE>
Imports System.IO
Imports System.Xml

Namespace WELNONOFRW.FRW.TTXMLMessage
    Public Class clsXMLMessage

        ''' <summary>
        ''' Event variables into colEntVar, one Collection ("Name", "Value") a variable; the screen's
        ''' tables into ds (made when Nothing, emptied otherwise); the message block into strErr.
        ''' strSchema is the screen's XSD text, "" for none.
        ''' </summary>
        Public Function FuncGetXMLString(ByVal strXml As String, ByRef colEntVar() As Collection, ByRef ds As DataSet, ByRef strErr As String, ByVal strSchema As String) As Boolean
            Try
                Dim objDoc As XmlDocument = FnLoad(strXml, ds, strErr, strSchema)
                Dim objVars As XmlNodeList = objDoc.SelectNodes("/*/EVENTVAR/*")
                ReDim colEntVar(objVars.Count - 1)
                For intCt As Integer = 0 To objVars.Count - 1
                    colEntVar(intCt) = New Collection
                    colEntVar(intCt).Add(objVars(intCt).Name, "Name")
                    colEntVar(intCt).Add(objVars(intCt).InnerText, "Value")
                Next
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' As above, with the event variables as row 0 of dsEntVar.Tables(0) ("EVENTVAR").
        ''' </summary>
        Public Function FuncGetXMLString(ByVal strXml As String, ByRef dsEntVar As DataSet, ByRef ds As DataSet, ByRef strErr As String) As Boolean
            Try
                Dim objDoc As XmlDocument = FnLoad(strXml, ds, strErr, "")
                If dsEntVar Is Nothing Then dsEntVar = New DataSet
                Dim dtVars As New DataTable("EVENTVAR")
                Dim drVars As DataRow = dtVars.NewRow
                dtVars.Rows.Add(drVars)
                For Each objVar As XmlNode In objDoc.SelectNodes("/*/EVENTVAR/*")
                    dtVars.Columns.Add(objVar.Name)
                    drVars(objVar.Name) = objVar.InnerText
                Next
                dsEntVar.Tables.Add(dtVars)
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        Private Function FnLoad(ByVal strXml As String, ByRef ds As DataSet, ByRef strErr As String, ByVal strSchema As String) As XmlDocument
            Dim objDoc As New XmlDocument
            objDoc.LoadXml(strXml)
            If ds Is Nothing Then ds = New DataSet
            ds.Clear()
            If strSchema <> "" AndAlso ds.Tables.Count = 0 Then ds.ReadXmlSchema(New StringReader(strSchema))
            Dim objErr As XmlNode = objDoc.SelectSingleNode("/*/ERRMSG")
            strErr = "<ERRMSG>" & If(objErr Is Nothing, "", objErr.InnerXml) & "</ERRMSG>"
            For Each objNode As XmlNode In objDoc.DocumentElement.ChildNodes
                If objNode.NodeType = XmlNodeType.Element AndAlso objNode.Name <> "EVENTVAR" AndAlso objNode.Name <> "ERRMSG" Then
                    ds.ReadXml(New StringReader(objNode.OuterXml))
                End If
            Next
            Return objDoc
        End Function

        ''' <summary>
        ''' The message written back in the form FuncGetXMLString reads.
        ''' </summary>
        Public Function FuncSetXMLString(ByVal colEntVar() As Collection, ByVal ds As DataSet, ByVal strErr As String) As String
            Try
                Dim objOut As New StringWriter
                Using objWriter As XmlWriter = XmlWriter.Create(objOut, New XmlWriterSettings With {.OmitXmlDeclaration = True})
                    objWriter.WriteStartElement("MESSAGE")
                    objWriter.WriteStartElement("EVENTVAR")
                    If colEntVar IsNot Nothing Then
                        For Each colVar As Collection In colEntVar
                            objWriter.WriteElementString(colVar("Name"), colVar("Value"))
                        Next
                    End If
                    objWriter.WriteEndElement()
                    If ds IsNot Nothing Then objWriter.WriteRaw(ds.GetXml())
                    objWriter.WriteRaw(If(strErr = "", "<ERRMSG></ERRMSG>", strErr))
                    objWriter.WriteEndElement()
                End Using
                Return objOut.ToString
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Adds one MSG (CODE, TYPE, TEXT, FIELD) to the ERRMSG block and returns the block.
        ''' </summary>
        Public Function FuncAppendMessage(ByVal strErr As String, ByVal strCode As String, ByVal strType As String, ByVal strText As String, ByVal strField As String) As String
            Try
                Dim objDoc As New XmlDocument
                objDoc.LoadXml(If(strErr = "", "<ERRMSG></ERRMSG>", strErr))
                Dim objMsg As XmlElement = objDoc.CreateElement("MSG")
                objMsg.AppendChild(objDoc.CreateElement("CODE")).InnerText = strCode
                objMsg.AppendChild(objDoc.CreateElement("TYPE")).InnerText = strType
                objMsg.AppendChild(objDoc.CreateElement("TEXT")).InnerText = strText
                objMsg.AppendChild(objDoc.CreateElement("FIELD")).InnerText = strField
                objDoc.DocumentElement.AppendChild(objMsg)
                Return objDoc.DocumentElement.OuterXml
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
