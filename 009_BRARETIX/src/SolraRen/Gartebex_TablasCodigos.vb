' Calls seven operations of a remote SOAP web service, each taking a connection key string and an
' XML data string and returning a System.Data.DataSet. The constructor sets the endpoint address,
' either from an application setting or from a built-in default, and every later call goes to
' whatever Url holds at that time. Each operation has three forms that share the same wire
' contract. The synchronous form blocks. The Begin form starts the request and returns an
' IAsyncResult, which the caller must pass to the matching End form to get the DataSet or the
' error.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SolraRen
    
    ''' <summary>
    ''' Client for the Gartebex_TablasCodigos service. The binding namespace and each SOAP action below
    ''' must match the service description exactly, because the server dispatches on them. Editing
    ''' these strings breaks calls rather than renaming anything.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="Gartebex_TablasCodigosSoap", [Namespace]:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class Gartebex_TablasCodigos
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Sets Url before any call can be made, so an instance can be used as soon as it is built;
        ''' callers can still set Url themselves afterwards.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' AppSettings returns Nothing when the key is absent from the configuration file, and
            ' that Nothing is what selects the default address below.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("BRARETIX.SolraRen.Gartebex_TablasCodigos")
            ' Any value that is present, including one that is not a usable address, is taken as
            ' it stands; it only fails when a call is attempted.
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = String.Concat(urlSetting, "")
            Else
                ' Used only when the setting is missing, so a deployment that leaves out the key
                ' will send every request to this fixed address.
                Me.Url = "http://localhost:8020/PSB/jalviZo/ServicioWebGeneral/Gartebex_TablasCodigos.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' With Wrapped and Literal, the request element is named after the operation and each
        ''' parameter name becomes a child element name. Renaming StrKeyConn or StrXMLDatos
        ''' therefore changes the XML that is sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos/ListarComunas", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListarComunas(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The string passed to Invoke must equal this method's own name, because the base
            ' class looks up that method to read its SOAP attribute. The array order must follow
            ' the parameter order.
            Dim results() As Object = Me.Invoke("ListarComunas", New Object() {StrKeyConn, StrXMLDatos})
            ' Element 0 holds the return value. A value that is not a DataSet raises
            ' InvalidCastException, and a Nothing result is returned as Nothing. Server faults
            ' surface from Invoke as exceptions before this line.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Passes the synchronous method's name so the request is built from that method's
        ''' attribute; the synchronous method must remain even if only the asynchronous pair is
        ''' used. The callback runs when the response arrives, and asyncState is handed back through
        ''' the IAsyncResult.
        ''' </summary>
        Public Function BeginListarComunas(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ListarComunas", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must receive the IAsyncResult returned by BeginListarComunas. It blocks if the call has
        ''' not finished yet.
        ''' </summary>
        Public Function EndListarComunas(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Any SOAP fault or transport error from the asynchronous request is thrown here
            ' rather than in the Begin call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Follows the same pattern as ListarComunas. The operation name, spelling included, must
        ''' match the name the service exposes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos/ListarCuidad", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListarCuidad(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The name string and the method name must stay identical, since Invoke resolves
            ' metadata by this name.
            Dim results() As Object = Me.Invoke("ListarCuidad", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts ListarCuidad without blocking; the result must be collected with EndListarCuidad.
        ''' </summary>
        Public Function BeginListarCuidad(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ListarCuidad", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the DataSet of a call started by BeginListarCuidad and rethrows any error from
        ''' it.
        ''' </summary>
        Public Function EndListarCuidad(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Same request shape as the other operations. Only the action and the operation element
        ''' name distinguish it on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos/ServiciosXConvenio", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiciosXConvenio(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ServiciosXConvenio", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Reuses ServiciosXConvenio's attribute for the request, so that method's SOAP settings
        ''' govern this call too.
        ''' </summary>
        Public Function BeginServiciosXConvenio(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ServiciosXConvenio", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pairs only with an IAsyncResult from BeginServiciosXConvenio. One from another Begin
        ''' method would come back with a result of that other operation.
        ''' </summary>
        Public Function EndServiciosXConvenio(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The returned DataSet is whatever the service serialises, and this client does not check
        ''' its tables.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos/TiposDocumentosXConvenio", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TiposDocumentosXConvenio(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("TiposDocumentosXConvenio", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts TiposDocumentosXConvenio asynchronously; the same two strings are sent as in the
        ''' blocking form.
        ''' </summary>
        Public Function BeginTiposDocumentosXConvenio(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TiposDocumentosXConvenio", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call started by BeginTiposDocumentosXConvenio, blocking until the response
        ''' is in.
        ''' </summary>
        Public Function EndTiposDocumentosXConvenio(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Like the others, any change to this attribute's action or namespaces must also be made
        ''' on the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos/PlantillaCapXConvenio", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PlantillaCapXConvenio(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("PlantillaCapXConvenio", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The callback may run on a different thread from the caller.
        ''' </summary>
        Public Function BeginPlantillaCapXConvenio(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PlantillaCapXConvenio", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Ends a PlantillaCapXConvenio call; errors from the request are raised here.
        ''' </summary>
        Public Function EndPlantillaCapXConvenio(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Operation name repeats the class's subject but is a separate service operation with its
        ''' own action.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos/TablasCodigos", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TablasCodigos(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("TablasCodigos", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts TablasCodigos without blocking; EndTablasCodigos must be called to obtain the
        ''' result.
        ''' </summary>
        Public Function BeginTablasCodigos(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TablasCodigos", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Casts the first result to DataSet, the same as the synchronous TablasCodigos.
        ''' </summary>
        Public Function EndTablasCodigos(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Last operation of the contract; new operations need an attributed method plus Begin and
        ''' End counterparts in this same form.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos/TablaEquivalencia", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TablaEquivalencia(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("TablaEquivalencia", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts TablaEquivalencia asynchronously using that method's SOAP metadata.
        ''' </summary>
        Public Function BeginTablaEquivalencia(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TablaEquivalencia", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a TablaEquivalencia call and returns its DataSet, or Nothing if the service
        ''' returned none.
        ''' </summary>
        Public Function EndTablaEquivalencia(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
    End Class
    
End Namespace
