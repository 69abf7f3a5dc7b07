' Exposes one remote SOAP operation through a client class. The class reads its endpoint from
' application settings, sends two strings and returns the service's DataSet. Callers can block, or
' use the Begin/End pair, which must be completed on the same instance.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SBGartebexReglas
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Gartebex_ReglasSoap", [Namespace]:="http://tempuri.org/ServiciosWebGeneral/Gartebex_Reglas")>  _
    Public Class Gartebex_Reglas
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' The settings key differs from the other client classes' keys, so this endpoint is
            ' configured separately. With no key, a built-in local address is used. An empty value
            ' is used as the Url unchanged.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("BRARETIX.SBGartebexReglas.Gartebex_Reglas")
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = String.Concat(urlSetting, "")
            Else
                Me.Url = "http://localhost:8020/PSB/SelbeNex/PortalRecaudaciones/Recaudador/ServiciosWebGeneral/Gartebex_reglas.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' The request and response elements use this class's own namespace. Wrapped style names
        ''' them after the method and its parameters, so those names are part of the message
        ''' contract.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebGeneral/Gartebex_Reglas/TiposReglasXConvenio", RequestNamespace:="http://tempuri.org/ServiciosWebGeneral/Gartebex_Reglas", ResponseNamespace:="http://tempuri.org/ServiciosWebGeneral/Gartebex_Reglas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TiposReglasXConvenio(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("TiposReglasXConvenio", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts the request without blocking. callback and asyncState go to the base class and
        ''' come back through the returned IAsyncResult.
        ''' </summary>
        Public Function BeginTiposReglasXConvenio(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TiposReglasXConvenio", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke waits for completion and rethrows any fault or transport error. The
        ''' IAsyncResult must come from BeginTiposReglasXConvenio on this same instance.
        ''' </summary>
        Public Function EndTiposReglasXConvenio(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
    
End Namespace
