' The web framework's part and no more: creates the class named on the command line, sets
' ScrXmlSchema and ScrXmlCaption where given, calls the named public function with the arguments
' given, and prints each element of what comes back.
'   Example CLASS FUNCTION [--schema FILE] [--caption TEXT] [ARG ...]
' An ARG that names a file passes the file's text. A String() parameter (Report's parameters) takes
' the name=value arguments at its place; optional parameters left out keep their defaults.
Imports System.IO
Imports System.Reflection

Module Example
    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: Example OM_ReportMenu|OM_Report|Report FUNCTION [--schema FILE] [--caption TEXT] [ARG ...]")
            Return 2
        End If
        Dim objScreen As Object = Activator.CreateInstance(GetType(WELNONO.OM_Reports.Report).Assembly.GetType("WELNONO.OM_Reports." & args(0), True))
        Dim colArgs As New List(Of String)
        Dim intCt As Integer = 2
        While intCt < args.Length
            Select Case args(intCt)
                Case "--schema" : intCt += 1 : objScreen.ScrXmlSchema = FnText(args(intCt))
                Case "--caption" : intCt += 1 : objScreen.ScrXmlCaption = args(intCt)
                Case Else : colArgs.Add(args(intCt))
            End Select
            intCt += 1
        End While
        Dim objMethod As MethodInfo = objScreen.GetType().GetMethod(args(1))
        Dim objParams() As ParameterInfo = objMethod.GetParameters
        Dim objValues(objParams.Length - 1) As Object
        Dim intArg As Integer = 0
        For intParam As Integer = 0 To objParams.Length - 1
            If objParams(intParam).ParameterType Is GetType(String()) Then
                Dim colValues As New List(Of String)
                While intArg < colArgs.Count AndAlso colArgs(intArg).Contains("=")
                    colValues.Add(colArgs(intArg))
                    intArg += 1
                End While
                If colValues.Count > 0 Then objValues(intParam) = colValues.ToArray
            ElseIf intArg < colArgs.Count Then
                objValues(intParam) = Convert.ChangeType(FnText(colArgs(intArg)), objParams(intParam).ParameterType)
                intArg += 1
            Else
                objValues(intParam) = objParams(intParam).DefaultValue
            End If
        Next
        Try
            Dim objResult As Object = objMethod.Invoke(objScreen, objValues)
            If TypeOf objResult Is String() Then
                Dim strResult() As String = objResult
                For intCt = 0 To strResult.Length - 1
                    Console.WriteLine("[" & intCt & "] " & strResult(intCt))
                Next
            Else
                Console.WriteLine(If(objResult, "(Nothing)"))
            End If
            Return 0
        Catch ex As TargetInvocationException
            Console.Error.WriteLine("error: " & ex.InnerException.Message)
            Return 1
        End Try
    End Function

    Private Function FnText(ByVal strArg As String) As String
        Return If(File.Exists(strArg), File.ReadAllText(strArg), strArg)
    End Function
End Module
