Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RptWSCall

    ''' <summary>
    ''' Client of the report server's ReportingService. Its Url comes from the appSettings key
    ''' OM_Reports.RptWSCall.ReportingService.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="ReportingServiceSoap", [Namespace]:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ParameterValueOrFieldReference))>  _
    Public Class ReportingService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Render declares this field as an InOut SOAP header. Whatever the caller puts here is
        ''' sent with the request, and the SessionHeader the server returns is written back into it.
        ''' </summary>
        Public SessionHeaderValue As SessionHeader

        ''' <summary>
        ''' Url is read only here, at construction, so a change to the appSettings value reaches
        ''' only instances created after it. MyBase.New runs first so the protocol's own defaults
        ''' are in place before Url is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = System.Configuration.ConfigurationManager.AppSettings("OM_Reports.RptWSCall.ReportingService")
        End Sub

        ''' <summary>
        ''' Document/literal wrapped binding: the request body is a Render element in the 2003/12
        ''' namespace whose children are the arguments put in the Invoke array below, and the
        ''' SOAPAction is the Render URI shown. The SoapHeader attribute is what ties
        ''' SessionHeaderValue to this call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices/Render", RequestNamespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Render(ByVal Report As String, ByVal Format As String, ByVal HistoryID As String, ByVal DeviceInfo As String, ByVal Parameters() As ParameterValue, ByVal Credentials() As DataSourceCredentials, ByVal ShowHideToggle As String, ByRef Encoding As String, ByRef MimeType As String, ByRef ParametersUsed() As ParameterValue, ByRef Warnings() As Warning, ByRef StreamIds() As String) As <System.Xml.Serialization.XmlElementAttribute("Result", DataType:="base64Binary")> Byte()
            ' The request carries Report through ShowHideToggle, in declaration order. The ByRef
            ' arguments are not put in this array; they are only filled from the response below.
            Dim results() As Object = Me.Invoke("Render", New Object() {Report, Format, HistoryID, DeviceInfo, Parameters, Credentials, ShowHideToggle})
            ' results(0) is the Result element and indexes 1 to 5 follow the response elements in
            ' the order Encoding, MimeType, ParametersUsed, Warnings, StreamIds. Swapping an index
            ' here would hand one argument another's value; for example, results(1) is the
            ' encoding, not the MIME type.
            Encoding = CType(results(1), String)
            MimeType = CType(results(2), String)
            ParametersUsed = CType(results(3), ParameterValue())
            Warnings = CType(results(4), Warning())
            StreamIds = CType(results(5), String())
            ' Result travels as base64 text. The base64Binary data type on the return value makes
            ' the serializer decode it back into these bytes.
            Return CType(results(0), Byte())
        End Function
    End Class

    ''' <summary>
    ''' Its XmlInclude entries let the serializer accept a ParameterValue or ParameterFieldReference
    ''' wherever this base type is declared, marking the element with xsi:type. ReportingService
    ''' also registers the base so it is known when the client's serializers are built.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ParameterValue)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ParameterFieldReference))>  _
    Public Class ParameterValueOrFieldReference
    End Class

    ''' <summary>
    ''' One report parameter as a Name and Value pair, both strings, so a number or date must be
    ''' sent as its text. Render takes an array of these as input and returns the same type in
    ''' ParametersUsed.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class ParameterValue
        Inherits ParameterValueOrFieldReference

        Public Name As String

        Public Value As String
    End Class

    ''' <summary>
    ''' With no members, each entry in Render's Credentials array serializes as an empty element in
    ''' the 2003/12 namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class DataSourceCredentials
    End Class

    ''' <summary>
    ''' Render fills its Warnings argument with these. Because no members are declared, any child
    ''' content the server sends inside a warning is dropped when the response is read.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class Warning
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class ValidValue
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class DataSetDefinition
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class DataSourceReference
        Inherits DataSourceDefinitionOrReference
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class InvalidDataSourceReference
        Inherits DataSourceDefinitionOrReference
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class ScheduleReference
        Inherits ScheduleDefinitionOrReference
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class NoSchedule
        Inherits ScheduleDefinitionOrReference
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class MinuteRecurrence
        Inherits RecurrencePattern
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class WeeklyRecurrence
        Inherits RecurrencePattern
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class MonthlyDOWRecurrence
        Inherits RecurrencePattern
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class MonthlyRecurrence
        Inherits RecurrencePattern
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class TimeExpiration
        Inherits ExpirationDefinition
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class SearchCondition
        Inherits [Property]
    End Class

    ''' <summary>
    ''' XmlSerializer writes enum values by member name, so renaming a member changes the text sent
    ''' on the wire.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Enum CredentialRetrievalEnum
        Prompt
        Store
        Integrated
        None
    End Enum

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Enum JobActionEnum
        Render
    End Enum

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Enum JobTypeEnum
        User
    End Enum

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Enum JobStatusEnum
        ''' <summary>
        ''' The brackets let the VB keyword New serve as a member name; it is still serialized as
        ''' the text New.
        ''' </summary>
        [New]
    End Enum

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Enum ParameterTypeEnum
        ''' <summary>
        ''' Bracketed because String is a VB keyword; it serializes as the text String.
        ''' </summary>
        [String]
    End Enum

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Enum ParameterStateEnum
        HasValidValue
    End Enum

    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Enum ItemNamespaceEnum
        PathBased
    End Enum
End Namespace
