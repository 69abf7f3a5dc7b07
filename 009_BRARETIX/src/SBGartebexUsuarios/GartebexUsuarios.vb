' Gives a client class for one remote SOAP service with twelve operations, each returning the
' DataSet from the service's reply. Eleven operations take the same two strings, StrKeyConn and
' StrXMLDatos. Ejecutar adds a third string, sp. The constructor fixes the endpoint first; each
' call then builds an object array in parameter order, hands it to the inherited Invoke or
' BeginInvoke under the operation's name, and casts the first element of the reply. Option Strict
' Off permits late binding and implicit narrowing, but every result is still converted with an
' explicit CType.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SBGartebexUsuarios
    
    ''' <summary>
    ''' The binding name and namespace, plus each method's SOAP action, define the messages this
    ''' class sends. Editing any of these strings changes what the service receives.
    ''' DebuggerStepThrough keeps the debugger from stepping into these members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="GartebexUsuariosSoap", [Namespace]:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios")>  _
    Public Class GartebexUsuarios
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Runs before any call can be made, since Invoke posts to whatever Url holds at that
        ''' moment. Callers can still overwrite Url afterwards.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' A missing key yields Nothing, and the else branch supplies a built-in local address.
            ' A key set to an empty string is kept as the Url.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("BRARETIX.SBGartebexUsuarios.GartebexUsuarios")
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = String.Concat(urlSetting, "")
            Else
                Me.Url = "http://localhost:8020/PSB/jalviZo/ServicioWebGeneral/Gartebex_Usuarios.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' This is the one operation with a third argument. In Wrapped, Literal style, each
        ''' argument becomes a child element named after its parameter, so sp, StrKeyConn and
        ''' StrXMLDatos are wire names.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/Ejecutar", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Ejecutar(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal sp As String) As System.Data.DataSet
            ' The object array must list StrKeyConn, StrXMLDatos and sp in declaration order,
            ' because the base class pairs array items with parameters by position. The string
            ' "Ejecutar" must equal the method name, since metadata is looked up by it.
            Dim results() As Object = Me.Invoke("Ejecutar", New Object() {StrKeyConn, StrXMLDatos, sp})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Takes the same three arguments, followed by callback and asyncState. Its array must keep
        ''' the same order as in Ejecutar, or values land in the wrong elements.
        ''' </summary>
        Public Function BeginEjecutar(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal sp As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Ejecutar", New Object() {StrKeyConn, StrXMLDatos, sp}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Works only with an IAsyncResult returned by BeginEjecutar on this instance. EndInvoke
        ''' blocks until the reply arrives and rethrows any SOAP fault or transport error raised
        ''' during the request.
        ''' </summary>
        Public Function EndEjecutar(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Sends StrKeyConn and StrXMLDatos as a wrapped request. StrXMLDatos is serialized as
        ''' escaped text, so any XML inside it is not merged into the SOAP body.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/Login", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Login(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Invoke blocks until the reply arrives. It throws on a SOAP fault or an HTTP failure,
            ' so this method returns only with a successfully deserialized reply.
            Dim results() As Object = Me.Invoke("Login", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Returns immediately. The callback, if supplied, fires once the reply or an error is
        ''' available. Errors are not raised until EndLogin is called.
        ''' </summary>
        Public Function BeginLogin(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Login", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' results(0) is the operation's return value. If the reply carries none, CType yields
        ''' Nothing.
        ''' </summary>
        Public Function EndLogin(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Same wrapped two-string shape as Login, under its own SOAP action, so each operation can
        ''' change its server side without affecting the other.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/LoginClienteEmpresa", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LoginClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("LoginClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginLoginClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LoginClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndLoginClienteEmpresa(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The only difference from the neighbouring operations is the name used for the action and
        ''' the wrapper element. Both must stay in step with the method name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ValidarCredencialesBanco", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidarCredencialesBanco(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ValidarCredencialesBanco", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginValidarCredencialesBanco(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ValidarCredencialesBanco", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndValidarCredencialesBanco(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Shares the two-string signature with every other operation except Ejecutar. A change to
        ''' the arguments must be made in all three forms: blocking, Begin and End.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ValidarSesion", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidarSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ValidarSesion", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginValidarSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ValidarSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndValidarSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The Begin form below repeats the operation name as a literal, so a rename must be
        ''' applied to the attribute, the Invoke call and the BeginInvoke call alike.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ValidarSesionClienteEmpresa", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidarSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ValidarSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginValidarSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ValidarSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndValidarSesionClienteEmpresa(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The reply comes back as a DataSet rebuilt on the client from the serialized schema and
        ''' data the service sends.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ActualizarDatosSesion", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ActualizarDatosSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ActualizarDatosSesion", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginActualizarDatosSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ActualizarDatosSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndActualizarDatosSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The SOAP action is split across two lines with &amp; only for length. The joined
        ''' constant must still equal the full action string exactly.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ActualizarDatosSesionClienteEmpre" & _ 
            "sa", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ActualizarDatosSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Uses the unsplit operation name, which must match the method name even though the
            ' attribute's action string is built by concatenation.
            Dim results() As Object = Me.Invoke("ActualizarDatosSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginActualizarDatosSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ActualizarDatosSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndActualizarDatosSesionClienteEmpresa(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Sends the usual two-string wrapped request. Invoke throws rather than returning on a
        ''' fault, so callers see either a DataSet (possibly Nothing) or an exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/LimpiarContextoSesion", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LimpiarContextoSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("LimpiarContextoSesion", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginLimpiarContextoSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LimpiarContextoSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndLimpiarContextoSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Counterpart to LimpiarContextoSesion with its own action and wrapper element. The
        ''' argument list and return handling are identical.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/LimpiarContextoSesionClienteEmpresa", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LimpiarContextoSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("LimpiarContextoSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginLimpiarContextoSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LimpiarContextoSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndLimpiarContextoSesionClienteEmpresa(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Sends the two strings by position, the same way as the other operations. The DataSet is
        ''' the only value read from the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ConsultarCliente", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCliente(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ConsultarCliente", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginConsultarCliente(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarCliente", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        Public Function EndConsultarCliente(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The last operation of the class. Its blocking, Begin and End forms follow the same
        ''' pattern as all the others.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ConsultarPerfilPagina", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarPerfilPagina(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ConsultarPerfilPagina", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts the request asynchronously. The same instance must receive the matching
        ''' EndConsultarPerfilPagina call to collect the result.
        ''' </summary>
        Public Function BeginConsultarPerfilPagina(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarPerfilPagina", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke returns the reply's values once the request completes, and rethrows any error
        ''' from it. The first element is cast to DataSet as in the blocking form.
        ''' </summary>
        Public Function EndConsultarPerfilPagina(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
    
End Namespace
