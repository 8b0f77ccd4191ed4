Imports System.Configuration
Imports System.IO
Imports System.Xml
Imports Npgsql

' Mono reads the settings file lazily and not safely from several threads at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test set-up: rows in the scratch database, screen messages, and reading results.
''' </summary>
Friend Module Helpers
    Friend Function NewId() As String
        Return Guid.NewGuid.ToString("N").Substring(0, 12)
    End Function

    Friend Function Exec(ByVal strSql As String, ByVal ParamArray objValues() As Object) As Object
        Using objCon As New NpgsqlConnection(ConfigurationManager.AppSettings("ConnectionString"))
            objCon.Open()
            Using objCmd As New NpgsqlCommand(strSql, objCon)
                For intCt As Integer = 0 To objValues.Length - 1
                    objCmd.Parameters.AddWithValue("p" & intCt, objValues(intCt))
                Next
                Return objCmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Friend Function Schema(ByVal strName As String) As String
        Return File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", strName))
    End Function

    Friend Function Message(ByVal strEventVars As String, ByVal strDetail As String) As String
        Return "<MESSAGE><EVENTVAR>" & strEventVars & "</EVENTVAR><DETAIL>" & strDetail & "</DETAIL><ERRMSG></ERRMSG></MESSAGE>"
    End Function

    ''' <summary>
    ''' Runs the example (the web framework's part) with strArgs; gives its exit code, output and
    ''' error output. Report runs there: under Mono, the report server proxies switch a test
    ''' domain's settings to the web ones, which it does not have.
    ''' </summary>
    Friend Function RunExample(ByVal ParamArray strArgs() As String) As String()
        Dim strExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "example", "bin", "Debug", "net48", "Example.exe")
        Dim objInfo As New ProcessStartInfo("mono", """" & strExe & """ " & String.Join(" ", strArgs.Select(Function(s) """" & s & """")))
        objInfo.UseShellExecute = False
        objInfo.RedirectStandardOutput = True
        objInfo.RedirectStandardError = True
        Using objProcess As Process = Process.Start(objInfo)
            Dim strOut As String = objProcess.StandardOutput.ReadToEnd()
            Dim strErr As String = objProcess.StandardError.ReadToEnd()
            objProcess.WaitForExit()
            Return {objProcess.ExitCode.ToString, strOut, strErr}
        End Using
    End Function

    ''' <summary>
    ''' The text at strXPath in strXml, Nothing when there is none.
    ''' </summary>
    Friend Function Field(ByVal strXml As String, ByVal strXPath As String) As String
        Dim objDoc As New XmlDocument
        objDoc.LoadXml(strXml)
        Dim objNode As XmlNode = objDoc.SelectSingleNode(strXPath)
        Return If(objNode Is Nothing, Nothing, objNode.InnerText)
    End Function
End Module
