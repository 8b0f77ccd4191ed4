Imports System.Data.SqlClient
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.DAL_Reports
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONO.RptWSExecCall
Imports WELNONO.RptWSCall
Imports System.Configuration
Imports WELNONO.SAM

Namespace OM_Reports
Public Class Report
    ''' <summary>
    ''' Data-access helper whose FnGetRptFrmt, Fn_Rpt_sGetIsDSRequired, FnGetdataForRpt_Input and
    ''' FnGetdataForRptCode calls run on the connection opened under the caller's StrUnqId.
    ''' </summary>
    Dim objReports As New DAL_Report
    Dim objTheDll As New StrManip
    ''' <summary>
    ''' Connection owner: FuncCreateConnection and FuncCloseConnection are keyed by StrUnqId, so
    ''' each call must open before and close after its data-access calls.
    ''' </summary>
    Dim objTxn As New DAComCon
    Dim objBConfg As New CBS_Config
    Dim objCS As ConfigurationSettings
    Dim ObjIMP As New ClsSecurity
    Dim rsExec As RptWSExecCall.ReportExecutionService
    Dim objDecrypt As New DAComCon
    Dim strNCDomainName As String = ""
    Dim strNCUserName As String = ""
    Dim strNCPassword As String = ""
    Dim strCDBName As String = ""
    Dim strCUserName As String = ""
    Dim strCPassword As String = ""
    Dim strConn As String
    ''' <summary>
    ''' Set to "Y" only while a data-access call runs between opening and closing the connection;
    ''' FnCusEnqRpt's SOAP error handler checks it before closing again.
    ''' </summary>
    Dim StrTxnFlg As String = "N"
    Dim strcon As String
    ''' <summary>
    ''' These write-only setters store the value as a String; ViewReport reloads all six fields from
    ''' AppSettings on every call, so values set here beforehand are replaced.
    ''' </summary>
    Public WriteOnly Property NCDomain() As Object
        Set(ByVal Value As Object)
            strNCDomainName = CType(Value, String)
        End Set
    End Property

    Public WriteOnly Property NCUserName() As Object
        Set(ByVal Value As Object)
            strNCUserName = CType(Value, String)
        End Set
    End Property

    Public WriteOnly Property NCPassword() As Object
        Set(ByVal Value As Object)
            strNCPassword = CType(Value, String)
        End Set
    End Property

    Public WriteOnly Property CrDBName() As Object
        Set(ByVal Value As Object)
            strCDBName = CType(Value, String)
        End Set
    End Property
    Public WriteOnly Property CrUserName() As Object
        Set(ByVal Value As Object)
            strCUserName = CType(Value, String)
        End Set
    End Property
    Public WriteOnly Property CrPassword() As Object
        Set(ByVal Value As Object)
            strCPassword = CType(Value, String)
        End Set
    End Property
    ''' <summary>
    ''' Renders one report through the execution web service and writes the bytes to disk, returning
    ''' the output path rather than the file path; the strRptFormat argument is replaced by the
    ''' format looked up for the report code.
    ''' </summary>
    Public Function ViewReport(ByVal StrUnqId As String, ByVal strReportCode As String, ByVal UserID As String, Optional ByVal strParameters() As String = Nothing, Optional ByVal strOption As String = Nothing, Optional ByVal strRptFormat As String = Nothing) As String
        strCDBName = ConfigurationSettings.AppSettings.Get("CrDBName")
        strCUserName = ConfigurationSettings.AppSettings.Get("CrUserName")
        strCPassword = ConfigurationSettings.AppSettings.Get("CrPassword")
        strNCUserName = ConfigurationSettings.AppSettings.Get("NCUserName")
        strNCPassword = ConfigurationSettings.AppSettings.Get("NCPassword")
        strNCDomainName = ConfigurationSettings.AppSettings.Get("NCDomain")

        ' Fetched before the report connection opens; it is sent to the report as p_ConString only
        ' when the report is flagged as needing a data source.
        Dim strDBConnStr As String = objTxn.FuncGetConnString()

        Dim strAuthType As String = ConfigurationSettings.AppSettings.Get("AuthType")
        strNCPassword = objDecrypt.TripleDESDecode(strNCPassword, "DECRYPTION_KEY_PLACEHOLDER")
        Dim rsExec As New RptWSExecCall.ReportExecutionService

        ' "NC" sends user, password and domain, "LC" sends user and password without a domain, and
        ' any other value, including a missing setting, falls back to the process's default
        ' credentials.
        Select Case strAuthType
            Case "NC"
                rsExec.Credentials = New System.Net.NetworkCredential(strNCUserName, strNCPassword, strNCDomainName)
            Case "LC"
                rsExec.Credentials = New System.Net.NetworkCredential(strNCUserName, strNCPassword)
            Case Else
                rsExec.Credentials = System.Net.CredentialCache.DefaultCredentials
        End Select

        rsExec.Url = ConfigurationSettings.AppSettings.Get("OM_Reports.RptWSExecCall.ReportingService")

        Dim result() As Byte = Nothing

        ' The connection must be open under StrUnqId before FnGetRptFrmt and the later data-access
        ' calls, which use it.
        strConn = objBConfg.GetCnStr
        objTxn.FuncCreateConnection(StrUnqId, strConn)
        strRptFormat = objReports.FnGetRptFrmt(StrUnqId, strReportCode)

        Dim ReportFormat As String
        ' The mapped value is only the file extension: PDF stays "PDF", WORD becomes "doc", CSV
        ' becomes "csv", and anything else, including Nothing, becomes "xls". Render itself
        ' receives the unmapped strRptFormat.
        If strRptFormat = "PDF" Then
            ReportFormat = "PDF"
        ElseIf strRptFormat = "WORD" Then
            ReportFormat = "doc"
        ElseIf strRptFormat = "CSV" Then
            ReportFormat = "csv"
        Else
            ReportFormat = "xls"
        End If

        Dim format As String = strRptFormat
        Dim historyID As String = Nothing
        Dim deviceInfo As String = "<DeviceInfo><Toolbar>False</Toolbar></DeviceInfo>"
        Dim ReportOutputPath1, ReportFilePath1 As String
        ' ReportOutputPath1 is the path handed back to the caller; ReportFilePath1 is where the
        ' bytes are written.
        ReportOutputPath1 = ConfigurationSettings.AppSettings("ReportOutputPath1")

        ReportFilePath1 = ConfigurationSettings.AppSettings.Get("ReportFilePath1")

        ' p is the last parameter index, or -1 when no parameters are passed, so the loops below
        ' run zero times.
        Dim p As Integer
        If IsNothing(strParameters) Then
            p = -1
        Else
            p = strParameters.Length - 1
        End If
        Dim strValues(2) As String
        Dim dsOutput As New DataSet
        Dim strDSreqValues(), strDBName, strTableinfo As String
        Dim strxml1, strxml As String
        Dim i As Integer

        Dim strDSreq As String = "N"
        strDSreqValues = objReports.Fn_Rpt_sGetIsDSRequired(StrUnqId, strReportCode, strOption)
        ' The second element is parsed as XML only when the first is "-1"; otherwise strDSreq
        ' stays "N" and no connection-string parameter is added.
        If strDSreqValues(0) = "-1" Then
            dsOutput = objTheDll.FnXMLToDS(strDSreqValues(1), "")
            If Not IsDBNull(dsOutput.Tables(0).Rows(0).Item("isDSreq")) Then
                strDSreq = dsOutput.Tables(0).Rows(0).Item("isDSreq")
            End If
        End If

        ' With p = -1 this declares an empty array.
        Dim objParams(p) As RptWSExecCall.ParameterValue

        ' A data-source report needs one extra slot after the caller's parameters for p_ConString:
        ' three parameters give indexes 0 to 3, and no parameters give a single slot at index 0.
        If strDSreq = "Y" Then
            If IsNothing(strParameters) Then
                ReDim objParams(0)
            Else
                p = strParameters.Length - 1
                ReDim Preserve objParams(strParameters.Length)
            End If
        Else
            If IsNothing(strParameters) Then
                p = -1
            Else
                p = strParameters.Length - 1
                ReDim Preserve objParams(strParameters.Length - 1)
            End If
        End If

        ' Control XML sent to the data layer; each value is escaped, and each caller parameter
        ' becomes an element named by the text before "=".
        strxml = "<TBLCONTROL>" & "<StrUnqId>" & System.Security.SecurityElement.Escape(StrUnqId) & "</StrUnqId><strReportCode>" & System.Security.SecurityElement.Escape(strReportCode) & "</strReportCode><UserID>" & System.Security.SecurityElement.Escape(UserID) & "</UserID><strOption>" & System.Security.SecurityElement.Escape(strOption) & "</strOption><strRptFormat>" & System.Security.SecurityElement.Escape(strRptFormat) & "</strRptFormat><PRCTYPE>Generation</PRCTYPE>"
        For i = 0 To p
            ' Only the first two pieces of the split are used, so any text after a second "=" is
            ' dropped.
            strxml = strxml & "<" & strParameters(i).Split("=")(0) & ">" & System.Security.SecurityElement.Escape(strParameters(i).Split("=")(1)) & "</" & strParameters(i).Split("=")(0) & ">"
        Next
        strxml = strxml & "</TBLCONTROL>"
        'fill input parameters values, name

        StrTxnFlg = "Y"
        ' Returns an array whose second element is the report's XML row; the connection is closed
        ' straight after, and closed again in the final Finally.
        strValues = objReports.FnGetdataForRpt_Input(StrUnqId, strReportCode, strOption, strxml)
        objTxn.FuncCloseConnection(StrUnqId)
        StrTxnFlg = "N"
        dsOutput = objTheDll.FnXMLToDS(strValues(1), "")


        ' A missing dataset and an empty table raise the same error number with different
        ' messages.
        If IsNothing(dsOutput) Then
            Err.Raise(-2147220984, "ReportClass", "No records.")
        End If

        If dsOutput.Tables(0).Rows.Count < 1 Then
            Err.Raise(-2147220984, "ReportClass", "ReportCode is not valid.")
        End If

        Dim strReportTitle As String
        Dim strReportFolder1 As String = ReportFilePath1
        strReportTitle = dsOutput.Tables(0).Rows(0).Item("ReportTitle")
        ' Appending UserID gives each user a separate file: title "Sales" for user "u7" with PDF
        ' becomes "Salesu7.PDF".
        strReportTitle = strReportTitle & UserID
        If strReportTitle.Length > 0 Then
            ' No separator is inserted, so both configured folder settings must end with one.
            ReportFilePath1 = ReportFilePath1 & strReportTitle.Trim & "." & ReportFormat
            ReportOutputPath1 = ReportOutputPath1 & strReportTitle.Trim & "." & ReportFormat
        Else
            ReportFilePath1 = ReportFilePath1 & "\Report." & ReportFormat
            ReportOutputPath1 = ReportOutputPath1 & "\Report." & ReportFormat
        End If

        ' Rejects titles that resolve outside the configured folder, such as one containing "..\".
        If Not IsPathInFolder(strReportFolder1, ReportFilePath1) Then
            Err.Raise(-2147220984, "ReportClass", "Report file name is not valid.")
        End If

        Dim strparam As String
        ' If ReportFile is null, strparam stays Nothing and the path becomes just "/" plus the
        ' server path setting.
        If Not IsDBNull(dsOutput.Tables(0).Rows(0).Item("ReportFile")) Then
            strparam = dsOutput.Tables(0).Rows(0).Item("ReportFile")
        End If
        Dim strRptServerPath As String = ConfigurationSettings.AppSettings.Get("RptServerPath")
        strparam = "/" & strRptServerPath & strparam


        Dim Params As String
        Params = ""
        ' Unlike the XML above, the parameter name drops its first character: "xRegion=North" is
        ' sent as Region with value North.
        For i = 0 To p
            objParams(i) = New RptWSExecCall.ParameterValue
            objParams(i).Name = strParameters(i).Split("=")(0)
            objParams(i).Name = Right(objParams(i).Name, objParams(i).Name.Length - 1)
            objParams(i).Value = strParameters(i).Split("=")(1)
        Next
        ' After the loop, i equals p + 1, which is the extra slot reserved above; with no
        ' parameters the loop leaves i at 0, matching ReDim objParams(0).
        If strDSreq = "Y" Then
            objParams(i) = New RptWSExecCall.ParameterValue
            objParams(i).Name = "p_ConString"
            objParams(i).Value = strDBConnStr
        End If

        Dim Credentials() As RptWSExecCall.DataSourceCredentials = Nothing
        Dim ShowHideToggles As String = Nothing
        Dim EncodingType As String = ""
        Dim MimeType As String = ""
        Dim Warnings() As RptWSExecCall.Warning = Nothing
        Dim ReportHistoryParameters() As RptWSExecCall.ParameterValue = Nothing
        Dim StreamIDs() As String = Nothing

        Dim ei As RptWSExecCall.ExecutionInfo
        ei = New RptWSExecCall.ExecutionInfo()
        Dim execHeader As RptWSExecCall.ExecutionHeader
        execHeader = New RptWSExecCall.ExecutionHeader()
        Dim extension As String = ""

        ' LoadReport fills the header's ExecutionID, so it must come before SetExecutionParameters
        ' and Render, which act on that execution.
        rsExec.ExecutionHeaderValue = execHeader
        ei = rsExec.LoadReport(strparam, historyID)
        rsExec.SetExecutionParameters(objParams, "en-us")

        ' 300000 milliseconds is five minutes, applied to the Render call below.
        rsExec.Timeout = 300000

        Dim sessionId As String
        sessionId = rsExec.ExecutionHeaderValue.ExecutionID
        Console.WriteLine("SessionID: {0}", rsExec.ExecutionHeaderValue.ExecutionID)

        ' Render the report.
        Try
            ' Only the returned bytes are kept; the out arguments are filled by the service but
            ' not read afterwards.
            result = rsExec.Render(format, deviceInfo,
                                    extension, EncodingType, MimeType, Warnings, StreamIDs)
            ei = rsExec.GetExecutionInfo()
            Console.WriteLine("Execution date and time: {0}", ei.ExecutionDateTime)
        Catch ex As System.Web.Services.Protocols.SoapException
            ' The SOAP fault detail is written to the console before the exception is rethrown
            ' unchanged.
            Console.WriteLine(ex.Detail.OuterXml)
            Throw
        End Try

        Try
            Dim stream As System.IO.FileStream
            ' When the current identity needs impersonation, it logs on before the file is
            ' written; the matching logoff is in Finally so it runs even if writing fails.
            If ObjIMP.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent().Name) Then
                ObjIMP.Logon(Global_asax.MachineName)
            End If
            ' File.Create overwrites any existing file of the same name.
            stream = System.IO.File.Create(ReportFilePath1, result.Length)
            stream.Write(result, 0, result.Length)
            stream.Close()
            Return ReportOutputPath1
        Catch exp As Exception
            Throw
        Finally
            If ObjIMP.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent().Name) Then
                ObjIMP.Logoff()
            End If
            rsExec = Nothing
            result = Nothing
            ei = Nothing
            execHeader = Nothing
            ' Closes the StrUnqId connection again whether the write succeeded or not.
            objTxn.FuncCloseConnection(StrUnqId)
        End Try
    End Function

    ''' <summary>
    ''' Renders a report as HTML through the older ReportingService and saves it with a .PDF name in
    ''' the caller's folder, returning a fixed virtual path built from the title; it returns Nothing
    ''' when the report code lookup gives "0".
    ''' </summary>
    Public Function FnCusEnqRpt(ByVal RptCode As Integer, ByVal StrUnqId As String, ByVal RoutineRptCode As String, ByVal strReportCode As String, ByVal strOutputFilePath As String, ByVal RptTitle As String, Optional ByVal strParameters() As String = Nothing) As String

        ' These go through the property setters, which store into the same fields ViewReport uses.
        CrDBName = ConfigurationSettings.AppSettings.Get("CrDBName")
        CrUserName = ConfigurationSettings.AppSettings.Get("CrUserName")
        CrPassword = ConfigurationSettings.AppSettings.Get("CrPassword")
        strNCUserName = ConfigurationSettings.AppSettings.Get("NCUserName")
        strNCPassword = ConfigurationSettings.AppSettings.Get("NCPassword")
        strNCPassword = objDecrypt.TripleDESDecode(strNCPassword, "DECRYPTION_KEY_PLACEHOLDER")
        strNCDomainName = ConfigurationSettings.AppSettings.Get("NCDomain")
        Dim objJobStatusUpdation As New clsTaskStatusUpdation
        Dim result() As Byte = Nothing
        Dim ReportName As String
        Dim i As Integer

        Dim rs As New WELNONO.RptWSCall.ReportingService

        Dim reportFmt As String() = Nothing
        Dim reportOutputPath As String = Nothing


        Dim p As Integer
        If IsNothing(strParameters) Then
            p = -1
        Else
            p = strParameters.Length - 1
        End If

        ' Here names keep their first character, unlike ViewReport, and no connection-string
        ' parameter is added.
        Dim objParams(p) As RptWSCall.ParameterValue
        For i = 0 To p
            objParams(i) = New RptWSCall.ParameterValue
            objParams(i).Name = strParameters(i).Split("=")(0)
            objParams(i).Value = strParameters(i).Split("=")(1)
        Next

        Dim format As String = If(p >= 0, objParams(0).Value, Nothing)
        Dim renderFormat As String = "HTML"
        Dim historyID As String = Nothing
        Dim deviceinfo As String = "<DeviceInfo><Toolbar>False</Toolbar></DeviceInfo>"

        Dim showHideToggle As String = Nothing
        Dim encoding As String
        Dim mimeType As String
        Dim warnings As RptWSCall.Warning() = Nothing
        Dim reportHistoryParameters As RptWSCall.ParameterValue() = Nothing
        Dim streamIDs As String() = Nothing

        Dim execHeader As New RptWSCall.SessionHeader
        rs.SessionHeaderValue = execHeader
        ' Always uses domain credentials, regardless of the AuthType setting ViewReport honours.
        rs.Credentials = New System.Net.NetworkCredential(strNCUserName, strNCPassword, strNCDomainName)

        Dim Credentials() As RptWSCall.DataSourceCredentials = Nothing

        Dim Strvalues() As String
        ReDim Strvalues(2)
        Dim dsOutput As New DataSet

        ' Opened only for the report code lookup and closed immediately afterwards.
        strConn = objBConfg.GetCnStr
        objTxn.FuncCreateConnection(StrUnqId, strConn)
        StrTxnFlg = "Y"
        Strvalues = objReports.FnGetdataForRptCode(StrUnqId, strReportCode)
        objTxn.FuncCloseConnection(StrUnqId)
        StrTxnFlg = "N"
        ' A "0" result ends the function with no return value, so the caller gets Nothing.
        If Strvalues(0) = "0" Then
            Exit Function
        Else
            Try
                dsOutput = objTheDll.FnXMLToDS(Strvalues(1), "")
            Catch
                Throw
            End Try
        End If

        If IsNothing(dsOutput) Then
            Err.Raise(-2147220984, "ReportClass", "No records.")
        End If

        If dsOutput.Tables(0).Rows.Count < 1 Then
            Err.Raise(-2147220984, "ReportClass", "ReportCode is not valid.")
        End If

        ' Unlike ViewReport, UserID is not appended; reportOutputPath starts as Nothing, so it
        ' ends up as only the title and extension.
        Dim strOutputFolder As String = strOutputFilePath
        If RptTitle.Length > 0 Then
            strOutputFilePath = strOutputFilePath & RptTitle.Trim & ".PDF"
            reportOutputPath = reportOutputPath & RptTitle.Trim & ".PDF"
        Else
            strOutputFilePath = strOutputFilePath & "\Report.PDF"
            reportOutputPath = reportOutputPath & "\Report.PDF"
        End If

        ' Same containment check as ViewReport, against the caller's folder.
        If Not IsPathInFolder(strOutputFolder, strOutputFilePath) Then
            Err.Raise(-2147220984, "ReportClass", "Report file name is not valid.")
        End If

        If Not IsDBNull(dsOutput.Tables(0).Rows(0).Item("ReportFile")) Then
            ReportName = dsOutput.Tables(0).Rows(0).Item("ReportFile")
        End If

        Dim strRptServerPath As String = ConfigurationSettings.AppSettings.Get("RptServerPath")
        ' As in ViewReport, a null ReportFile leaves only "/" plus the server path setting.
        ReportName = "/" & strRptServerPath & ReportName

        Try
            ' Render takes the report path and parameters directly, with no separate load step.
            result = rs.Render(ReportName, renderFormat, historyID, _
                                deviceinfo, objParams, Credentials, showHideToggle, _
                                encoding, mimeType, reportHistoryParameters, warnings, streamIDs)

            ' Copies the session id the service returned back into the header object.
            execHeader.SessionId = rs.SessionHeaderValue.SessionId

        Catch ex As System.Web.Services.Protocols.SoapException
            If StrTxnFlg = "Y" Then
                objTxn.FuncCloseConnection(StrUnqId)
            End If
            Throw
        End Try

        Try
            Dim stream As System.IO.FileStream
            If ObjIMP.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent().Name) Then
                ObjIMP.Logon(Global_asax.MachineName)
            End If
            stream = System.IO.File.Create(strOutputFilePath, result.Length)
            stream.Write(result, 0, result.Length)
            stream.Close()
            ' The return value replaces the physical path with a fixed virtual folder plus the
            ' title and ".PDF".
            strOutputFilePath = "\welnono\RegularReports\" & RptTitle.Trim & ".PDF"
            Return strOutputFilePath
        Catch exp As Exception
            ' Write failures are logged to the "TTErrorLog" event source before being rethrown.
            EventLog.WriteEntry("TTErrorLog", exp.Message)
            Throw
        Finally
            If ObjIMP.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent().Name) Then
                ObjIMP.Logoff()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Resolves both paths to absolute form (an empty folder means the current directory) and
    ''' compares prefixes case-insensitively: folder "C:\Out\" with file "C:\Out\..\a.PDF" resolves
    ''' to "C:\a.PDF" and returns False.
    ''' </summary>
    Private Function IsPathInFolder(ByVal strFolder As String, ByVal strFilePath As String) As Boolean
        Dim strFullFolder As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(strFolder), ".", strFolder))
        Dim strFullFile As String = System.IO.Path.GetFullPath(strFilePath)
        Return strFullFile.StartsWith(strFullFolder, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
End Namespace
