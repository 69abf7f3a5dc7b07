' Wraps a remote SOAP service in a client class. The constructor picks the endpoint from
' application settings. Each operation forwards two strings to one named remote method and returns
' the DataSet from the reply. Every operation has a blocking form and a Begin/End pair: the Begin
' call starts the same request without waiting, and the matching End call on the same instance
' collects the DataSet or raises the failure. Between calls the class keeps no state of its own
' beyond the Url and other settings inherited from SoapHttpClientProtocol.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Gartebex_Navegador
    
    ''' <summary>
    ''' The binding name and namespace here, and each method's SOAP action and namespaces below, are
    ''' part of every message sent, so they must keep matching what the service publishes.
    ''' DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Gartebex_NavegadorSoap", [Namespace]:="http://tempuri.org/ServicioWebGeneral/Gartebex_Navegador")>  _
    Public Class Gartebex_Navegador
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Reads the endpoint once, at construction. A missing appSettings key gives Nothing and
        ''' selects the built-in local address. A key that is present but empty is not treated as
        ''' missing and becomes the Url as is.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("BRARETIX.Gartebex_Navegador.Gartebex_Navegador")
            If (Not (urlSetting) Is Nothing) Then
                ' Concatenating with an empty string leaves the configured text unchanged, so Url
                ' is exactly the setting's value.
                Me.Url = String.Concat(urlSetting, "")
            Else
                Me.Url = "http://localhost:8020/PSB/jalviZo/ServicioWebGeneral/Gartebex_Navegador.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' Wrapped, Literal style sends the arguments as child elements named after the parameters,
        ''' inside an element named after the operation. Renaming StrKeyConn or StrXMLDatos
        ''' therefore changes the XML on the wire. Because StrXMLDatos is a String, any XML it holds
        ''' travels as escaped text, not as markup.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Navegador/AgregarCheckpoint", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Navegador", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Navegador", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AgregarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The base class finds this method's SOAP metadata by the name passed to Invoke, so
            ' that name must stay equal to the method name. The array is matched to the parameters
            ' by position.
            Dim results() As Object = Me.Invoke("AgregarCheckpoint", New Object() {StrKeyConn, StrXMLDatos})
            ' results(0) holds the operation's return value. A SOAP fault or a transport error is
            ' thrown from Invoke before this line is reached.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Returns at once. The IAsyncResult must later be passed to EndAgregarCheckpoint on this
        ''' same instance. The callback, if given, runs when the reply arrives.
        ''' </summary>
        Public Function BeginAgregarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AgregarCheckpoint", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke blocks if the request is still running and rethrows any error it met. Failures
        ''' therefore surface here, not in BeginAgregarCheckpoint.
        ''' </summary>
        Public Function EndAgregarCheckpoint(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Sends the same two-string wrapped request as AgregarCheckpoint, differing only in
        ''' operation name and SOAP action.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Navegador/SacarCheckpoint", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Navegador", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Navegador", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SacarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("SacarCheckpoint", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginSacarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SacarCheckpoint", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndSacarCheckpoint(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Same call shape again. Its Begin/End pair below follows the same pairing rule: an
        ''' IAsyncResult from one operation must not be ended through another.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Navegador/LimpiarCheckpoint", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Navegador", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Navegador", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LimpiarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("LimpiarCheckpoint", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginLimpiarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LimpiarCheckpoint", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndLimpiarCheckpoint(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
    
End Namespace
