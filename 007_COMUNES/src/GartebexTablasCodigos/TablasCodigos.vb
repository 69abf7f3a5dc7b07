' Client proxy for a SOAP web service with two operations, TablasCodigos and ConsultarCodigos,
' each taking a connection key string and an XML data string and returning a DataSet. The
' constructor fixes the endpoint from application settings before any call is made. Each operation
' comes as a blocking call plus a Begin/End pair, and each End method must be given the
' IAsyncResult produced by its own Begin method on the same proxy instance.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GartebexTablasCodigos
    
    ''' <summary>
    ''' SoapHttpClientProtocol supplies the serialization, the HTTP transport and Invoke,
    ''' BeginInvoke and EndInvoke. DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="TablasCodigosSoap", [Namespace]:="http://tempuri.org/SBServiciosWeb/Gartebex_TablasCodigos")>  _
    Public Class TablasCodigos
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' A missing appSettings key yields Nothing and selects the built-in local endpoint.
            ' Any value that is present becomes the Url, even an empty one.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("COMUNES.GartebexTablasCodigos.TablasCodigos")
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = String.Concat(urlSetting, "")
            Else
                Me.Url = "http://localhost:8020/MileTraBP/ServiciosWeb/HBASE/Gartebex_TablasCodigos.asmx"
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SBServiciosWeb/Gartebex_TablasCodigos/TablasCodigos", RequestNamespace:="http://tempuri.org/SBServiciosWeb/Gartebex_TablasCodigos", ResponseNamespace:="http://tempuri.org/SBServiciosWeb/Gartebex_TablasCodigos", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TablasCodigos(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Invoke serializes the two arguments in this order inside one wrapper element named
            ' after the operation. It blocks until the reply is parsed and throws on a SOAP fault
            ' or transport error. Element 0 of the array is the return value.
            Dim results() As Object = Me.Invoke("TablasCodigos", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginTablasCodigos(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Returns at once. When the reply arrives the callback runs, and EndTablasCodigos then
            ' yields the DataSet or throws the failure.
            Return Me.BeginInvoke("TablasCodigos", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndTablasCodigos(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SBServiciosWeb/Gartebex_TablasCodigos/ConsultarCodigos", RequestNamespace:="http://tempuri.org/SBServiciosWeb/Gartebex_TablasCodigos", ResponseNamespace:="http://tempuri.org/SBServiciosWeb/Gartebex_TablasCodigos", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCodigos(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Same message shape as TablasCodigos; only the wrapper element name and the
            ' SOAPAction taken from the attribute differ. A reply with no result element casts to
            ' Nothing.
            Dim results() As Object = Me.Invoke("ConsultarCodigos", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginConsultarCodigos(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarCodigos", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndConsultarCodigos(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Blocks if the call has not yet completed, then casts element 0 exactly as the
            ' blocking form does.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
    
End Namespace
