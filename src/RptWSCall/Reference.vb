' Declares the data classes and SOAP header types that XmlSerializer converts to and from the
' report server's SOAP messages; they hold only public fields and no logic. Abstract-looking base
' classes stand for a choice in the schema: each lists its derived types with XmlInclude, and
' fields typed as the base list, with XmlElement, which element name each derived type uses.
' Value-type fields with a Boolean companion ending in Specified are optional: the serializer
' writes them only when that companion is True. Header classes inherit SoapHeader so a proxy can
' attach them to calls by their XmlRoot element name.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RptWSCall
    
    ''' <summary>
    ''' IsNullable False on the root means a Nothing header produces no element at all, rather than
    ''' an element marked as nil.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices"),  _
     System.Xml.Serialization.XmlRootAttribute("ServerInfoHeader", Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices", IsNullable:=false)>  _
    Public Class ServerInfoHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        Public ReportServerVersionNumber As String
        
        Public ReportServerEdition As String
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class ParameterFieldReference
        Inherits ParameterValueOrFieldReference
        
        Public ParameterName As String
        
        Public FieldAlias As String
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class ExtensionParameter
        
        Public Name As String
        
        Public DisplayName As String
        
        ''' <summary>
        ''' XmlSerializer pairs this field with RequiredSpecified by name, so setting Required to
        ''' True alone sends nothing; RequiredSpecified must also be True, and after a read it tells
        ''' whether the element was present.
        ''' </summary>
        Public Required As Boolean
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public RequiredSpecified As Boolean
        
        ''' <summary>
        ''' Brackets escape the VB keyword; the XML element is still named ReadOnly, and the same
        ''' applies to [Error] below and the [Property] class.
        ''' </summary>
        Public [ReadOnly] As Boolean
        
        Public Value As String
        
        Public [Error] As String
        
        Public Encrypted As Boolean
        
        Public IsPassword As Boolean
        
        ''' <summary>
        ''' Serialized as a ValidValues wrapper element holding one Value element per array entry.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Value")>  _
        Public ValidValues() As ValidValue
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class DataRetrievalPlan
        
        ''' <summary>
        ''' The element name on the wire follows the runtime type, so a DataSourceReference instance
        ''' is written as a DataSourceReference element; on read the element name decides which
        ''' class is created.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("DataSourceDefinition", GetType(DataSourceDefinition)),  _
         System.Xml.Serialization.XmlElementAttribute("InvalidDataSourceReference", GetType(InvalidDataSourceReference)),  _
         System.Xml.Serialization.XmlElementAttribute("DataSourceReference", GetType(DataSourceReference))>  _
        Public Item As DataSourceDefinitionOrReference
        
        Public DataSet As DataSetDefinition
    End Class
    
    ''' <summary>
    ''' An empty base that only carries XmlInclude, so fields typed as it can hold any of the three
    ''' derived types and the serializer knows their mappings.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DataSourceDefinition)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DataSourceReference)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(InvalidDataSourceReference))>  _
    Public Class DataSourceDefinitionOrReference
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class DataSourceDefinition
        Inherits DataSourceDefinitionOrReference
        
        Public Extension As String
        
        Public ConnectString As String
        
        ''' <summary>
        ''' Has no Specified companion, so it is always written, with the enum's default member when
        ''' left unset.
        ''' </summary>
        Public CredentialRetrieval As CredentialRetrievalEnum
        
        Public WindowsCredentials As Boolean
        
        Public ImpersonateUser As Boolean
        
        ''' <summary>
        ''' Leave False to omit ImpersonateUser entirely instead of sending False.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ImpersonateUserSpecified As Boolean
        
        Public Prompt As String
        
        Public UserName As String
        
        ''' <summary>
        ''' Written as plain element text like the other string fields; a Nothing string omits the
        ''' element.
        ''' </summary>
        Public Password As String
        
        Public Enabled As Boolean
        
        ''' <summary>
        ''' Controls whether Enabled is emitted, as with the other Specified flags.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public EnabledSpecified As Boolean
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class ScheduleDefinition
        Inherits ScheduleDefinitionOrReference
        
        ''' <summary>
        ''' Always written; an unset Date is the type's default of the first day of year 1.
        ''' </summary>
        Public StartDateTime As Date
        
        Public EndDate As Date
        
        ''' <summary>
        ''' With this False, EndDate is omitted, so an unset EndDate is not sent as the year-1
        ''' default.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public EndDateSpecified As Boolean
        
        ''' <summary>
        ''' Five recurrence classes map to five element names; for example a WeeklyRecurrence
        ''' instance is written as a WeeklyRecurrence element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("MinuteRecurrence", GetType(MinuteRecurrence)),  _
         System.Xml.Serialization.XmlElementAttribute("WeeklyRecurrence", GetType(WeeklyRecurrence)),  _
         System.Xml.Serialization.XmlElementAttribute("MonthlyDOWRecurrence", GetType(MonthlyDOWRecurrence)),  _
         System.Xml.Serialization.XmlElementAttribute("MonthlyRecurrence", GetType(MonthlyRecurrence)),  _
         System.Xml.Serialization.XmlElementAttribute("DailyRecurrence", GetType(DailyRecurrence))>  _
        Public Item As RecurrencePattern
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(MinuteRecurrence)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WeeklyRecurrence)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(MonthlyDOWRecurrence)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(MonthlyRecurrence)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DailyRecurrence))>  _
    Public Class RecurrencePattern
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class DailyRecurrence
        Inherits RecurrencePattern
        
        ''' <summary>
        ''' No Specified companion, so it is always sent; 0 is sent when left unset.
        ''' </summary>
        Public DaysInterval As Integer
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class MonthsOfYearSelector
        
        ''' <summary>
        ''' All twelve month flags lack Specified companions, so every month is written, and months
        ''' not set go out as False.
        ''' </summary>
        Public January As Boolean
        
        Public February As Boolean
        
        Public March As Boolean
        
        Public April As Boolean
        
        Public May As Boolean
        
        Public June As Boolean
        
        Public July As Boolean
        
        Public August As Boolean
        
        Public September As Boolean
        
        Public October As Boolean
        
        Public November As Boolean
        
        Public December As Boolean
    End Class
    
    ''' <summary>
    ''' NoSchedule is included here, yet ScheduleExpiration.Item below names only ScheduleDefinition
    ''' and ScheduleReference, so a NoSchedule has no element name in that field.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ScheduleDefinition)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ScheduleReference)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(NoSchedule))>  _
    Public Class ScheduleDefinitionOrReference
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class DataSource
        
        Public Name As String
        
        ''' <summary>
        ''' Same three-way choice as DataRetrievalPlan.Item, listed in a different order; the order
        ''' does not change the name each type gets.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("DataSourceDefinition", GetType(DataSourceDefinition)),  _
         System.Xml.Serialization.XmlElementAttribute("DataSourceReference", GetType(DataSourceReference)),  _
         System.Xml.Serialization.XmlElementAttribute("InvalidDataSourceReference", GetType(InvalidDataSourceReference))>  _
        Public Item As DataSourceDefinitionOrReference
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class Job
        
        Public JobID As String
        
        Public Name As String
        
        Public Path As String
        
        Public Description As String
        
        Public Machine As String
        
        Public User As String
        
        Public StartDateTime As Date
        
        ''' <summary>
        ''' Action, Type and Status are enums without Specified flags, so all three are always
        ''' serialized.
        ''' </summary>
        Public Action As JobActionEnum
        
        Public Type As JobTypeEnum
        
        Public Status As JobStatusEnum
    End Class
    
    ''' <summary>
    ''' Base for the two expiration kinds; a field typed as this can hold either.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ScheduleExpiration)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(TimeExpiration))>  _
    Public Class ExpirationDefinition
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class ScheduleExpiration
        Inherits ExpirationDefinition
        
        ''' <summary>
        ''' Nests a schedule choice inside an expiration choice, so a full schedule or a reference
        ''' to a shared one can be given.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("ScheduleDefinition", GetType(ScheduleDefinition)),  _
         System.Xml.Serialization.XmlElementAttribute("ScheduleReference", GetType(ScheduleReference))>  _
        Public Item As ScheduleDefinitionOrReference
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class ReportParameter
        
        Public Name As String
        
        Public Type As ParameterTypeEnum
        
        ''' <summary>
        ''' Each XxxSpecified flag in this class gates the field declared just before it; with a
        ''' flag False the server receives no value for that setting.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public TypeSpecified As Boolean
        
        Public Nullable As Boolean
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public NullableSpecified As Boolean
        
        Public AllowBlank As Boolean
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public AllowBlankSpecified As Boolean
        
        Public MultiValue As Boolean
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public MultiValueSpecified As Boolean
        
        Public QueryParameter As Boolean
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public QueryParameterSpecified As Boolean
        
        Public Prompt As String
        
        Public PromptUser As Boolean
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public PromptUserSpecified As Boolean
        
        ''' <summary>
        ''' Each entry is written as a Dependency element inside a Dependencies wrapper.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Dependency")>  _
        Public Dependencies() As String
        
        Public ValidValuesQueryBased As Boolean
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ValidValuesQueryBasedSpecified As Boolean
        
        ''' <summary>
        ''' No XmlArrayItem here, so items take the default element name derived from ValidValue,
        ''' unlike ExtensionParameter.ValidValues, which uses Value.
        ''' </summary>
        Public ValidValues() As ValidValue
        
        Public DefaultValuesQueryBased As Boolean
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public DefaultValuesQueryBasedSpecified As Boolean
        
        ''' <summary>
        ''' Each default value is a string inside its own Value element.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Value")>  _
        Public DefaultValues() As String
        
        Public State As ParameterStateEnum
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public StateSpecified As Boolean
        
        Public ErrorMessage As String
        ''' <summary>
        ''' Private fields are not serialized by XmlSerializer, so _p1 and _loanamt never appear in
        ''' the SOAP message.
        ''' </summary>
        Private _p1 As String
        Private _loanamt As String
        
        ''' <summary>
        ''' Stores both arguments in the private fields; the public schema fields are left at their
        ''' defaults and must be set separately.
        ''' </summary>
        Public Sub New(ByVal p1 As String, ByVal Loanamt As String)
            MyBase.New()
            Me._p1 = p1
            Me._loanamt = Loanamt
        End Sub
    End Class
    
    ''' <summary>
    ''' SearchCondition is included as a derived type, so a field typed as [Property] may also carry
    ''' one.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(SearchCondition))>  _
    Public Class [Property]
        
        Public Name As String
        
        Public Value As String
    End Class
    
    ''' <summary>
    ''' Carries one batch identifier as a SOAP header; a proxy attaches it under the BatchHeader
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlRootAttribute("BatchHeader", Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices", IsNullable:=false),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class BatchHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        Public BatchID As String
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices"),  _
     System.Xml.Serialization.XmlRootAttribute("SessionHeader", Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices", IsNullable:=false)>  _
    Public Class SessionHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        Public SessionId As String
        
        Public IsNewExecution As Boolean
        
        ''' <summary>
        ''' Both times are kept as strings, so they pass through as whatever text appears in the
        ''' header with no date parsing.
        ''' </summary>
        Public ExecutionDateTime As String
        
        Public ExpirationDateTime As String
    End Class
    
    <System.Xml.Serialization.XmlRootAttribute("ItemNamespaceHeader", Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices", IsNullable:=false),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")>  _
    Public Class ItemNamespaceHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' An enum without a Specified flag, so the header always states a namespace, using the
        ''' default member when unset.
        ''' </summary>
        Public ItemNamespace As ItemNamespaceEnum
    End Class
End Namespace
