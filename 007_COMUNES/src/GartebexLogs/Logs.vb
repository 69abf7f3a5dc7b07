' Wraps a remote logging SOAP service so callers can use it like local methods, and offers each
' operation in two forms: a blocking call, and a Begin/End pair for asynchronous use. The base
' SoapHttpClientProtocol turns every call into a document/literal wrapped SOAP message and posts
' it to the Url chosen in the constructor. No state is shared between calls except that Url and
' the base class settings. After a Begin call, the caller must pass the returned IAsyncResult to
' the matching End call to get the result or the error. Most operations take a connection key
' string and an XML payload string and return a DataSet, while LogError returns a Boolean.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace GartebexLogs
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these methods instead of into them. The
    ''' binding namespace here, and the request and response namespaces on each method, set the XML
    ''' namespaces of the SOAP messages, so changing them alters what the service receives.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="LogsSoap", [Namespace]:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs")>  _
    Public Class Logs
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' The endpoint is looked up in appSettings under this key, so it can change between
            ' environments without rebuilding.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("COMUNES.GartebexLogs.Logs")
            ' A key that is present always wins, whatever its content; only a missing key, which
            ' gives Nothing, leads to the built-in default.
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = (urlSetting & "")
            Else
                ' This default is used only when the configuration key is absent.
                Me.Url = "http://localhost:8020/BizImagesBP/ServiciosWeb/HBASE/Gartebex_Logs.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' The SoapAction and namespaces here are read by Invoke when it builds the request.
        ''' Wrapped style sends both arguments as child elements of one element named after the
        ''' operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Logs/Login", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Login(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Invoke matches the argument array to the method's parameters by position, so this
            ' array must stay in the same order as the parameter list. The call blocks until the
            ' response arrives and raises any SOAP fault or transport error as an exception.
            Dim results() As Object = Me.Invoke("Login", New Object() {StrKeyConn, StrXMLDatos})
            ' The first element of the results array holds the operation's return value; if the
            ' response carries none, CType turns Nothing into a Nothing DataSet.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The call returns at once. The callback runs when the response is ready, and asyncState
        ''' comes back unchanged as the AsyncState of the returned IAsyncResult.
        ''' </summary>
        Public Function BeginLogin(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Login", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndLogin(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' EndInvoke blocks until the matching BeginInvoke has finished, then returns the
            ' results or rethrows the error it hit.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Logs/RecuperarXmlFilaTabla", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecuperarXmlFilaTabla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("RecuperarXmlFilaTabla", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginRecuperarXmlFilaTabla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RecuperarXmlFilaTabla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndRecuperarXmlFilaTabla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Logs/RecuperarXMLSesion", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecuperarXMLSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("RecuperarXMLSesion", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginRecuperarXMLSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RecuperarXMLSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndRecuperarXMLSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Logs/CrearLogAudit", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CrearLogAudit(ByVal StrKeyConn As String, ByVal SesionID As String, ByVal StrXMLSesion As String, ByVal Transaccion As String, ByVal Tabla As String, ByVal Valor As String, ByVal Status As String, ByVal StrXMLant As String, ByVal StrXMLpost As String) As System.Data.DataSet
            ' The nine values go in the same order as the parameters, and the response maps them
            ' by position. Swapping two strings, for example Tabla and Valor, gives no compile
            ' error but sends each value under the other's element.
            Dim results() As Object = Me.Invoke("CrearLogAudit", New Object() {StrKeyConn, SesionID, StrXMLSesion, Transaccion, Tabla, Valor, Status, StrXMLant, StrXMLpost})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginCrearLogAudit(ByVal StrKeyConn As String, ByVal SesionID As String, ByVal StrXMLSesion As String, ByVal Transaccion As String, ByVal Tabla As String, ByVal Valor As String, ByVal Status As String, ByVal StrXMLant As String, ByVal StrXMLpost As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This array must keep the same order as the blocking CrearLogAudit; callback and
            ' asyncState stay outside it.
            Return Me.BeginInvoke("CrearLogAudit", New Object() {StrKeyConn, SesionID, StrXMLSesion, Transaccion, Tabla, Valor, Status, StrXMLant, StrXMLpost}, callback, asyncState)
        End Function
        
        Public Function EndCrearLogAudit(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Logs/LogError", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Logs", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LogError(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As Boolean
            Dim results() As Object = Me.Invoke("LogError", New Object() {StrKeyConn, StrXMLDatos})
            ' Under VB conversion rules, a missing return value (Nothing) becomes False, so a call
            ' that returns nothing looks the same as an explicit False.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginLogError(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LogError", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndLogError(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The same Nothing-to-False rule applies to the asynchronous result.
            Return CType(results(0),Boolean)
        End Function
    End Class
    
End Namespace
