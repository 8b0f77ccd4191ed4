Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RptWSExecCall

    ''' <summary>
    ''' Client of the report server's execution service. Url comes from the caller.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="ReportExecutionServiceSoap", [Namespace]:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices")>  _
    Public Class ReportExecutionService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Each of the four calls sends this header and replaces it with the one in the response
        ''' (InOut). After LoadReport it therefore names the new execution, and
        ''' SetExecutionParameters, Render and GetExecutionInfo act on that execution only when made
        ''' through this same instance.
        ''' </summary>
        Public ExecutionHeaderValue As ExecutionHeader

        ''' <summary>
        ''' LoadReport starts an execution for the report at path Report. The returned ExecutionInfo
        ''' describes it, while the execution ID arrives in ExecutionHeaderValue, so this call has
        ''' to come before the other three.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("ExecutionHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices/LoadReport", RequestNamespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LoadReport(ByVal Report As String, ByVal HistoryID As String) As <System.Xml.Serialization.XmlElementAttribute("executionInfo")> ExecutionInfo
            Dim results() As Object = Me.Invoke("LoadReport", New Object() {Report, HistoryID})
            Return CType(results(0), ExecutionInfo)
        End Function

        ''' <summary>
        ''' Applies Parameters to the execution named in ExecutionHeaderValue, so it belongs after
        ''' LoadReport and before Render. Names and values go as strings, with ParameterLanguage
        ''' passed through unchanged.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("ExecutionHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices/SetExecutionParameters", RequestNamespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetExecutionParameters(ByVal Parameters() As ParameterValue, ByVal ParameterLanguage As String) As <System.Xml.Serialization.XmlElementAttribute("executionInfo")> ExecutionInfo
            Dim results() As Object = Me.Invoke("SetExecutionParameters", New Object() {Parameters, ParameterLanguage})
            Return CType(results(0), ExecutionInfo)
        End Function

        ''' <summary>
        ''' Only Format and DeviceInfo go in the request; the report and its parameters come from
        ''' the execution in the header. IsNullable false on Warnings means a Nothing entry is left
        ''' out rather than sent as nil.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("ExecutionHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices/Render", RequestNamespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Render(ByVal Format As String, ByVal DeviceInfo As String, ByRef Extension As String, ByRef MimeType As String, ByRef Encoding As String, <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByRef Warnings() As Warning, ByRef StreamIds() As String) As <System.Xml.Serialization.XmlElementAttribute("Result", DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("Render", New Object() {Format, DeviceInfo})
            ' This response order is Result, Extension, MimeType, Encoding, Warnings, StreamIds.
            ' It differs from RptWSCall.ReportingService.Render, where Encoding comes before
            ' MimeType, so each ByRef here takes its own index.
            Extension = CType(results(1), String)
            MimeType = CType(results(2), String)
            Encoding = CType(results(3), String)
            Warnings = CType(results(4), Warning())
            StreamIds = CType(results(5), String())
            Return CType(results(0), Byte())
        End Function

        <System.Web.Services.Protocols.SoapHeaderAttribute("ExecutionHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices/GetExecutionInfo", RequestNamespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetExecutionInfo() As <System.Xml.Serialization.XmlElementAttribute("executionInfo")> ExecutionInfo
            ' New Object(-1) {} is an empty array: the call has no body arguments and identifies
            ' its execution only through the header.
            Dim results() As Object = Me.Invoke("GetExecutionInfo", New Object(-1) {})
            Return CType(results(0), ExecutionInfo)
        End Function
    End Class

    ''' <summary>
    ''' XmlRoot fixes the header element's name and namespace. IsNullable false keeps a Nothing
    ''' header from being written as an xsi:nil element.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices"),  _
     System.Xml.Serialization.XmlRootAttribute("ExecutionHeader", Namespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices", IsNullable:=false)>  _
    Public Class ExecutionHeader
        Inherits System.Web.Services.Protocols.SoapHeader

        ''' <summary>
        ''' Comes back in LoadReport's response header. Putting another execution's ID here makes
        ''' the later calls act on that execution instead.
        ''' </summary>
        Public ExecutionID As String
    End Class

    ''' <summary>
    ''' Only ExecutionDateTime is declared, so every other child of executionInfo in a response is
    ''' dropped when read.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices")>  _
    Public Class ExecutionInfo

        Public ExecutionDateTime As Date
    End Class

    ''' <summary>
    ''' Same shape as RptWSCall.ParameterValue but a separate type in the 2005 namespace. Values
    ''' built for one client cannot be passed to the other without copying Name and Value across.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices")>  _
    Public Class ParameterValue

        Public Name As String

        Public Value As String
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices")>  _
    Public Class DataSourceCredentials
    End Class

    ''' <summary>
    ''' With no members declared, anything a warning element carries is dropped when Render's
    ''' response is read.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices")>  _
    Public Class Warning
    End Class
End Namespace
