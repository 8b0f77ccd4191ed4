' Stand-in for the report server (a renderer, not rebuilt): a small SOAP listener on this machine that
' answers the calls of the two proxies in src/ (RptWSExecCall: LoadReport, SetExecutionParameters,
' Render, GetExecutionInfo; RptWSCall: Render), keeps an execution's report path and parameters
' between calls, and renders a plain text document from the report path, format and parameter values.
'   mono ReportServer.exe http://127.0.0.1:8089/
Imports System.Net
Imports System.Text
Imports System.Xml

Module ReportServer
    Private Const NsSoap As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const NsExec As String = "http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices"
    Private Const NsRs As String = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices"

    Private Class Execution
        Public ReportPath As String
        Public LoadTime As Date
        Public Parameters As New List(Of String)
    End Class

    Private colExec As New Dictionary(Of String, Execution)

    Sub Main(ByVal args() As String)
        Dim objListener As New HttpListener
        objListener.Prefixes.Add(If(args.Length > 0, args(0), "http://127.0.0.1:8089/"))
        objListener.Start()
        Console.WriteLine("Report server stand-in listening on " & String.Join(" ", objListener.Prefixes))
        Do
            Dim objCtx As HttpListenerContext = objListener.GetContext()
            Dim strResponse As String
            Try
                Dim objDoc As New XmlDocument
                objDoc.Load(objCtx.Request.InputStream)
                strResponse = FnAnswer(objDoc)
                objCtx.Response.StatusCode = 200
            Catch ex As Exception
                strResponse = FnEnvelope("", "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" & SecurityElementEscape(ex.Message) & "</faultstring></soap:Fault>")
                objCtx.Response.StatusCode = 500
            End Try
            Dim bytOut() As Byte = Encoding.UTF8.GetBytes(strResponse)
            objCtx.Response.ContentType = "text/xml; charset=utf-8"
            objCtx.Response.OutputStream.Write(bytOut, 0, bytOut.Length)
            objCtx.Response.Close()
        Loop
    End Sub

    Private Function FnAnswer(ByVal objDoc As XmlDocument) As String
        Dim objNs As New XmlNamespaceManager(objDoc.NameTable)
        objNs.AddNamespace("soap", NsSoap)
        objNs.AddNamespace("e", NsExec)
        objNs.AddNamespace("r", NsRs)
        Dim objCall As XmlElement = objDoc.SelectSingleNode("/soap:Envelope/soap:Body/*", objNs)
        Dim strId As String = FnText(objDoc, "/soap:Envelope/soap:Header/e:ExecutionHeader/e:ExecutionID", objNs)
        Dim objExec As Execution = Nothing
        If objCall.NamespaceURI = NsExec AndAlso objCall.LocalName <> "LoadReport" AndAlso Not colExec.TryGetValue(If(strId, ""), objExec) Then
            Throw New Exception("Execution '" & strId & "' not found.")
        End If
        Select Case objCall.NamespaceURI & " " & objCall.LocalName
            Case NsExec & " LoadReport"
                strId = Guid.NewGuid.ToString("N")
                ' Any report path is accepted and a new execution is made for it. The report
                ' server instead fails LoadReport when no report exists at that path.
                objExec = New Execution With {.ReportPath = FnText(objCall, "e:Report", objNs), .LoadTime = Date.Now}
                colExec(strId) = objExec
                Return FnExecEnvelope(strId, "LoadReportResponse", FnExecInfo(strId, objExec))
            Case NsExec & " SetExecutionParameters"
                ' Parameter names are stored as sent, without checking them against the report.
                ' The report server rejects a parameter that the report does not define.
                objExec.Parameters = FnParams(objCall, "e", objNs)
                Return FnExecEnvelope(strId, "SetExecutionParametersResponse", FnExecInfo(strId, objExec))
            Case NsExec & " Render"
                Dim strFormat As String = FnText(objCall, "e:Format", objNs)
                ' Whatever Format names, the result here is plain text with MimeType text/plain.
                ' The report server returns output in the requested format with that format's MIME
                ' type.
                Return FnExecEnvelope(strId, "RenderResponse", "<Result>" & FnRender(objExec.ReportPath, strFormat, objExec.Parameters) & "</Result><Extension>" & SecurityElementEscape(strFormat.ToLower) & "</Extension><MimeType>text/plain</MimeType><Encoding>utf-8</Encoding><Warnings /><StreamIds />")
            Case NsExec & " GetExecutionInfo"
                Return FnExecEnvelope(strId, "GetExecutionInfoResponse", FnExecInfo(strId, objExec))
            Case NsRs & " Render"
                Dim strBody As String = "<RenderResponse xmlns=""" & NsRs & """><Result>" & FnRender(FnText(objCall, "r:Report", objNs), FnText(objCall, "r:Format", objNs), FnParams(objCall, "r", objNs)) & "</Result><Encoding>utf-8</Encoding><MimeType>text/plain</MimeType></RenderResponse>"
                Return FnEnvelope("<SessionHeader xmlns=""" & NsRs & """><SessionId>" & Guid.NewGuid.ToString("N") & "</SessionId></SessionHeader>", strBody)
        End Select
        Throw New Exception("Operation " & objCall.LocalName & " is not served here.")
    End Function

    ''' <summary>
    ''' The call's Parameters/ParameterValue entries as "Name = Value", in the order sent.
    ''' </summary>
    Private Function FnParams(ByVal objCall As XmlNode, ByVal strPrefix As String, ByVal objNs As XmlNamespaceManager) As List(Of String)
        Dim colParams As New List(Of String)
        For Each objParam As XmlNode In objCall.SelectNodes(strPrefix & ":Parameters/" & strPrefix & ":ParameterValue", objNs)
            colParams.Add(FnText(objParam, strPrefix & ":Name", objNs) & " = " & FnText(objParam, strPrefix & ":Value", objNs))
        Next
        Return colParams
    End Function

    ''' <summary>
    ''' The plain document, base64: report path, format, time and each parameter value.
    ''' </summary>
    Private Function FnRender(ByVal strReportPath As String, ByVal strFormat As String, ByVal colParams As List(Of String)) As String
        Dim objText As New StringBuilder
        objText.AppendLine("Report: " & strReportPath)
        objText.AppendLine("Format: " & strFormat)
        objText.AppendLine("Rendered: " & Date.Now.ToString("yyyy-MM-dd HH:mm:ss"))
        For Each strParam As String In colParams
            objText.AppendLine(strParam)
        Next
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(objText.ToString))
    End Function

    Private Function FnExecInfo(ByVal strId As String, ByVal objExec As Execution) As String
        Return "<executionInfo><ExecutionID>" & strId & "</ExecutionID><ReportPath>" & SecurityElementEscape(objExec.ReportPath) & "</ReportPath><ExecutionDateTime>" & XmlConvert.ToString(objExec.LoadTime, XmlDateTimeSerializationMode.Local) & "</ExecutionDateTime></executionInfo>"
    End Function

    Private Function FnExecEnvelope(ByVal strId As String, ByVal strResponse As String, ByVal strContent As String) As String
        Return FnEnvelope("<ExecutionHeader xmlns=""" & NsExec & """><ExecutionID>" & strId & "</ExecutionID></ExecutionHeader>", "<" & strResponse & " xmlns=""" & NsExec & """>" & strContent & "</" & strResponse & ">")
    End Function

    Private Function FnEnvelope(ByVal strHeader As String, ByVal strBody As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & NsSoap & """><soap:Header>" & strHeader & "</soap:Header><soap:Body>" & strBody & "</soap:Body></soap:Envelope>"
    End Function

    Private Function FnText(ByVal objNode As XmlNode, ByVal strPath As String, ByVal objNs As XmlNamespaceManager) As String
        Dim objFound As XmlNode = objNode.SelectSingleNode(strPath, objNs)
        Return If(objFound Is Nothing, Nothing, objFound.InnerText)
    End Function

    Private Function SecurityElementEscape(ByVal strText As String) As String
        Return System.Security.SecurityElement.Escape(If(strText, ""))
    End Function
End Module
