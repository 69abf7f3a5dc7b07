' Wraps a remote SOAP service with three operations, AgregarCheckpoint, SacarCheckpoint and
' LimpiarCheckpoint. Each one takes a connection key string and an XML payload string and returns
' a DataSet. Each is offered as a blocking call, and as a Begin/End pair that the caller must
' finish by passing the returned IAsyncResult to the matching End method. The base
' SoapHttpClientProtocol does all message building and transport against the Url chosen in the
' constructor, and nothing else is shared between calls.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace GartebexNavegador
    
    ''' <summary>
    ''' The binding namespace set here also appears in each method's SoapAction and message
    ''' namespaces below, so these values must change together.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Gartebex_NavegadorSoap", [Namespace]:="http://tempuri.org/ServiciosWebBase/Gartebex_Navegador")>  _
    Public Class Gartebex_Navegador
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' If this appSettings key exists, its value becomes the endpoint; only a missing key
            ' falls through to the default below.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("COMUNES.GartebexNavegador.Gartebex_Navegador")
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = (urlSetting & "")
            Else
                ' This fixed endpoint is used only when no configuration entry is present.
                Me.Url = "http://localhost:8020/BizImagesBP/ServiciosWeb/HBASE/Gartebex_Navegador.asmx"
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Navegador/AgregarCheckpoint", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Navegador", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Navegador", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AgregarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Invoke finds this method's SOAP attribute metadata by the operation name and sends
            ' the two strings as child elements of one wrapper element, in this order.
            Dim results() As Object = Me.Invoke("AgregarCheckpoint", New Object() {StrKeyConn, StrXMLDatos})
            ' A response with no return value yields Nothing rather than an exception, so callers
            ' should check the DataSet before using it.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The call returns at once; asyncState comes back through the returned IAsyncResult for
        ''' the callback to use.
        ''' </summary>
        Public Function BeginAgregarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AgregarCheckpoint", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndAgregarCheckpoint(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' This call blocks until the response arrives and rethrows any fault from the
            ' asynchronous call, so the caller must still handle errors here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Navegador/SacarCheckpoint", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Navegador", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Navegador", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SacarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The blocking call waits for the service's response and raises a SOAP fault as an
            ' exception.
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
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Navegador/LimpiarCheckpoint", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Navegador", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Navegador", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LimpiarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Each of the three operations repeats the same two-string argument layout, so a
            ' change to the service contract must be copied into all nine methods.
            Dim results() As Object = Me.Invoke("LimpiarCheckpoint", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginLimpiarCheckpoint(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LimpiarCheckpoint", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The IAsyncResult passed here must be the one returned by BeginLimpiarCheckpoint on this
        ''' same instance.
        ''' </summary>
        Public Function EndLimpiarCheckpoint(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
    
End Namespace
