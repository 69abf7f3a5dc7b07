' Client proxy for a SOAP web service with twelve operations, from LoginUsuarioConvenio through
' CambiarClave, which all share one message shape: a connection key string and an XML data string
' go in, and a DataSet comes back. The constructor resolves the endpoint once from application
' settings, and every later call uses Me.Url, which callers may reassign between calls. Each
' operation has a blocking form plus a Begin/End pair, and the End method must be given the
' IAsyncResult returned by its own Begin method on this instance.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Usuarios
    
    ''' <summary>
    ''' SoapHttpClientProtocol supplies the serialization, the HTTP transport and Invoke,
    ''' BeginInvoke and EndInvoke. The binding namespace, together with each method's request and
    ''' response namespace, qualifies the XML elements that are sent and read. DebuggerStepThrough
    ''' makes the debugger step over these members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Gartebex_UsuariosSoap", [Namespace]:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios")>  _
    Public Class Gartebex_Usuarios
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Reads the address from the appSettings key COMUNES.Usuarios.Gartebex_Usuarios. A present but
        ''' empty value is kept as the address. Only a missing key selects the local default.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("COMUNES.Usuarios.Gartebex_Usuarios")
            If (Not (urlSetting) Is Nothing) Then
                ' Concatenating with an empty string leaves the configured text as it is.
                Me.Url = String.Concat(urlSetting, "")
            Else
                Me.Url = "http://localhost:8020/MileTraBP/ServiciosWeb/HBASE/Gartebex_Usuarios.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' Document/literal wrapped style means the request body is one element named
        ''' LoginUsuarioConvenio holding StrKeyConn and then StrXMLDatos. The first attribute
        ''' argument is sent as the SOAPAction header.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/LoginUsuarioConvenio", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LoginUsuarioConvenio(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Invoke blocks the calling thread until the reply is parsed. A SOAP fault surfaces as
            ' a SoapException and a network failure as a WebException, so in those cases no
            ' DataSet is returned.
            Dim results() As Object = Me.Invoke("LoginUsuarioConvenio", New Object() {StrKeyConn, StrXMLDatos})
            ' Element 0 holds the deserialized return value. If the reply carries no result
            ' element, it is Nothing, and so is the DataSet returned.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginLoginUsuarioConvenio(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the same request without waiting. The callback, if given, runs when the
            ' request completes, and asyncState is only handed back through the IAsyncResult; it
            ' is never sent to the server.
            Return Me.BeginInvoke("LoginUsuarioConvenio", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndLoginUsuarioConvenio(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Blocks until the asynchronous call completes if it has not already. A fault raised
            ' by the server is thrown here rather than from the Begin call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Same argument order and namespaces as LoginUsuarioConvenio; only the wrapper element
        ''' name and the SOAPAction differ. Calling one of these methods in place of the other
        ''' therefore sends the same XML to a different server operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/LoginUsuario", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LoginUsuario(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("LoginUsuario", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Pairs with EndLoginUsuario, which must be called with the IAsyncResult returned here to
        ''' obtain the DataSet.
        ''' </summary>
        Public Function BeginLoginUsuario(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LoginUsuario", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndLoginUsuario(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Returns the operation's results array, whose element 0 is cast just as in the
            ' blocking LoginUsuario.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Both arguments are plain strings, so StrXMLDatos travels as escaped text inside its
        ''' element rather than as nested XML. For example, &lt;a&gt;1&lt;/a&gt; is sent as
        ''' &amp;lt;a&amp;gt;1&amp;lt;/a&amp;gt;.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/CrearSesion", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CrearSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' A Nothing argument is left out of the wrapper element rather than sent as an empty
            ' string.
            Dim results() As Object = Me.Invoke("CrearSesion", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Returns an IAsyncResult at once. The caller must later pass it to EndCrearSesion to get
        ''' the DataSet and to see any error.
        ''' </summary>
        Public Function BeginCrearSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CrearSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndCrearSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Uses the Url, Timeout and Credentials inherited from the base class as they stand when
        ''' the call starts. Changing them affects this call and every later one on the instance.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/ValidarSesion", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidarSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ValidarSesion", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Any change to Url made after this returns does not redirect the request already started.
        ''' </summary>
        Public Function BeginValidarSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ValidarSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndValidarSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The DataSet in the reply carries its own schema, so its tables and columns reach the
        ''' caller as the server built them, including an empty DataSet with no tables.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/ConsultarSesionMenu", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarSesionMenu(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ConsultarSesionMenu", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of ConsultarSesionMenu; the message sent is the same as in the
        ''' blocking call.
        ''' </summary>
        Public Function BeginConsultarSesionMenu(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarSesionMenu", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndConsultarSesionMenu(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The class holds no fields of its own, so nothing links one call to an earlier one on the
        ''' client side. Whatever ties this call to a previous one must travel inside StrKeyConn or
        ''' StrXMLDatos.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/ModificarSesion", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ModificarSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ModificarSesion", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Several Begin calls may be outstanding at once on the instance. Each call's IAsyncResult
        ''' identifies its own reply.
        ''' </summary>
        Public Function BeginModificarSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ModificarSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndModificarSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The action URI in the attribute ends in the operation name and is sent unchanged as
        ''' SOAPAction, while the name passed to Invoke selects this method's serialization mapping.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/ActualizarDatosSesion", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ActualizarDatosSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ActualizarDatosSesion", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Returns immediately. EndActualizarDatosSesion then delivers the DataSet or throws.
        ''' </summary>
        Public Function BeginActualizarDatosSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ActualizarDatosSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndActualizarDatosSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Same wrapped request shape as the others: element LimpiarContextoSesion containing
        ''' StrKeyConn and StrXMLDatos, both qualified with the service namespace.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/LimpiarContextoSesion", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LimpiarContextoSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("LimpiarContextoSesion", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Pairs with EndLimpiarContextoSesion. If End is never called, any server error from this
        ''' request is never raised to the caller.
        ''' </summary>
        Public Function BeginLimpiarContextoSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LimpiarContextoSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndLimpiarContextoSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Sends the two strings unchanged. Whatever validation the server applies to StrXMLDatos
        ''' shows up only in the returned DataSet or as a thrown SoapException.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/ConsultarDatosUsuario", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarDatosUsuario(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ConsultarDatosUsuario", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of ConsultarDatosUsuario, with the same two arguments in the same
        ''' order.
        ''' </summary>
        Public Function BeginConsultarDatosUsuario(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarDatosUsuario", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndConsultarDatosUsuario(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Follows the same argument order and namespaces as every other operation in this class;
        ''' only the operation name and action differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/ConsultarDatosClienteEmp", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarDatosClienteEmp(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ConsultarDatosClienteEmp", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Pass the returned IAsyncResult to EndConsultarDatosClienteEmp to obtain the DataSet.
        ''' </summary>
        Public Function BeginConsultarDatosClienteEmp(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarDatosClienteEmp", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndConsultarDatosClienteEmp(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Blocking form. Like every operation here, it waits for the server reply on the calling
        ''' thread until the inherited Timeout expires.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/CerrarSesion", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CerrarSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("CerrarSesion", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts CerrarSesion without blocking. The result and any error come from
        ''' EndCerrarSesion.
        ''' </summary>
        Public Function BeginCerrarSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CerrarSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndCerrarSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' StrXMLDatos is sent as text inside its element, as in the other operations. The DataSet
        ''' returned is whatever the server serialized for CambiarClave.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios/CambiarClave", RequestNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CambiarClave(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("CambiarClave", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Pairs with EndCambiarClave. asyncState is kept only on the client.
        ''' </summary>
        Public Function BeginCambiarClave(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CambiarClave", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndCambiarClave(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Waits for completion if needed, throws any failure and casts element 0 to DataSet,
            ' just as the blocking CambiarClave does.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
    
End Namespace
