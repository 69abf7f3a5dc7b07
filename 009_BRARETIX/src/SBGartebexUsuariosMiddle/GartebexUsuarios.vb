' A SOAP client for one remote user and session service, with Option Strict Off so narrowing
' conversions need no explicit cast. The constructor picks the endpoint address, and every later
' call is sent to that Url. Each remote operation is reached in one of two ways: a blocking method
' that calls Invoke, or a Begin/End pair that wraps BeginInvoke and EndInvoke. The operation name
' and the argument array travel through the base class, and the first slot of the reply comes back
' cast to a DataSet. An asynchronous call is only complete once its End method is called with the
' IAsyncResult that its Begin method returned.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SBGartebexUsuariosMiddle
    
    ''' <summary>
    ''' Client proxy for the GartebexUsuariosSoap binding. Each web method has three members: a blocking
    ''' call, a Begin call and an End call. All of them send the same argument list and return the
    ''' first result slot as a DataSet.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="GartebexUsuariosSoap", [Namespace]:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios")>  _
    Public Class GartebexUsuarios
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Runs the base constructor, then sets Url once. Callers may still assign Url afterwards
        ''' to send this instance to another endpoint.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The address comes from the application's appSettings under this exact key. A missing
            ' key gives Nothing, which sends control to the fallback branch below.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("BRARETIX.SBGartebexUsuariosMiddle.GartebexUsuarios")
            ' Not applies to the whole Is test, so this branch runs whenever the setting exists at
            ' all. A present but blank value is still taken as is.
            If (Not (urlSetting) Is Nothing) Then
                ' Concatenating with an empty string yields a string with the same characters as
                ' the setting, so Url is exactly the configured value.
                Me.Url = String.Concat(urlSetting, "")
            Else
                ' When no setting is found, a fixed default address written into the code is used.
                Me.Url = "http://localhost:8020/PSB/TelbeRiaPagos/ServicioWebGeneral/Gartebex_Usuarios.asmx"
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/Ejecutar", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Ejecutar(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal sp As String) As System.Data.DataSet
            ' Invoke finds this class's method by the name given here and reads its
            ' SoapDocumentMethod attribute for the action, the namespaces and the Literal/Wrapped
            ' format. The name must therefore match the method name exactly. The array elements
            ' are serialized by position against the method's parameters, so the order StrKeyConn,
            ' StrXMLDatos, sp must stay as declared.
            Dim results() As Object = Me.Invoke("Ejecutar", New Object() {StrKeyConn, StrXMLDatos, sp})
            ' The reply holds the return value in slot 0. CType of a nil reply yields Nothing
            ' rather than throwing. A SOAP fault from the server surfaces earlier, as an exception
            ' thrown by Invoke.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginEjecutar(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal sp As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This method carries no SOAP attribute of its own. BeginInvoke uses the name
            ' "Ejecutar" to borrow the attribute from the blocking method, so renaming that method
            ' breaks both paths. The call returns at once, and callback runs when the reply
            ' arrives.
            Return Me.BeginInvoke("Ejecutar", New Object() {StrKeyConn, StrXMLDatos, sp}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndEjecutar(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' EndInvoke waits until the request started by BeginEjecutar completes. Any transport
            ' error or SOAP fault from that request is rethrown here, not in the Begin call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The reply is unpacked the same way as in the blocking call: slot 0 becomes the
            ' DataSet, or Nothing.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/Login", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Login(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Only two arguments are sent, in declared order. Adding or reordering parameters on
            ' this method would shift the positional mapping that Invoke uses to serialize them.
            Dim results() As Object = Me.Invoke("Login", New Object() {StrKeyConn, StrXMLDatos})
            ' Same unpacking rule as the other operations: the first result slot, cast to DataSet.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginLogin(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The operation name must equal "Login" so that BeginInvoke can reuse the blocking
            ' method's SOAP settings. asyncState is handed back unchanged through the returned
            ' IAsyncResult.
            Return Me.BeginInvoke("Login", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndLogin(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' This must receive the IAsyncResult from BeginLogin on this same instance. Calling it
            ' before completion blocks the caller.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Slot 0 of the asynchronous reply is cast exactly as in Login, so both paths give the
            ' same result type.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/LoginClienteEmpresa", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LoginClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Invoke serializes the two arguments inside a wrapper element named after the
            ' operation, as set by the Wrapped parameter style on this method's attribute.
            Dim results() As Object = Me.Invoke("LoginClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos})
            ' A reply without a value gives Nothing here, so callers should check for it before
            ' reading tables.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginLoginClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Pairs with EndLoginClienteEmpresa. The string must match the blocking method's name
            ' for the SOAP settings to be found.
            Return Me.BeginInvoke("LoginClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndLoginClienteEmpresa(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Any fault raised by the remote LoginClienteEmpresa operation is thrown from this
            ' line.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ValidarCredencialesBanco", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidarCredencialesBanco(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Same dispatch as the other two-argument operations. Only the operation name differs,
            ' and it selects both the method metadata and the remote action.
            Dim results() As Object = Me.Invoke("ValidarCredencialesBanco", New Object() {StrKeyConn, StrXMLDatos})
            ' The DataSet is whatever the server serialized as the return value. Its tables and
            ' columns are not checked here.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginValidarCredencialesBanco(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The argument array is built in the same order as in the blocking
            ' ValidarCredencialesBanco, which keeps the position mapping identical.
            Return Me.BeginInvoke("ValidarCredencialesBanco", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndValidarCredencialesBanco(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Completes the request begun by BeginValidarCredencialesBanco and blocks if it is
            ' still running.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ValidarSesion", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidarSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Invoke looks up the ValidarSesion method on this class by name. Its attribute
            ' supplies the SOAPAction header and the request and response namespaces.
            Dim results() As Object = Me.Invoke("ValidarSesion", New Object() {StrKeyConn, StrXMLDatos})
            ' Slot 0 is the only result slot, since the operation has no ByRef or out parameters.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginValidarSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This returns before the server answers, so the caller owns the IAsyncResult and must
            ' pass it to EndValidarSesion.
            Return Me.BeginInvoke("ValidarSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndValidarSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Passing an IAsyncResult from a different Begin method makes EndInvoke fail, so each
            ' End must pair with its own Begin.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ValidarSesionClienteEmpresa", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidarSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The positional argument array matches the two declared parameters. The response is
            ' read from the namespace given in this method's attribute.
            Dim results() As Object = Me.Invoke("ValidarSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginValidarSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Reuses the SOAP settings of ValidarSesionClienteEmpresa through the shared operation
            ' name.
            Return Me.BeginInvoke("ValidarSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndValidarSesionClienteEmpresa(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Completion point for the asynchronous ValidarSesionClienteEmpresa call. Errors
            ' appear here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ActualizarDatosSesion", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ActualizarDatosSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Sends the two arguments to ActualizarDatosSesion at the current Url, which is set in
            ' the constructor unless changed since.
            Dim results() As Object = Me.Invoke("ActualizarDatosSesion", New Object() {StrKeyConn, StrXMLDatos})
            ' The result is cast without inspection. A non-DataSet value in slot 0 would make
            ' CType throw InvalidCastException.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginActualizarDatosSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Asynchronous form of ActualizarDatosSesion, with the same argument order.
            Return Me.BeginInvoke("ActualizarDatosSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndActualizarDatosSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Blocks until BeginActualizarDatosSesion's request finishes, then returns its raw
            ' result array.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ActualizarDatosSesionClienteEmpres" & _ 
            "a", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ActualizarDatosSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The attribute's action string above is split across two literals that join into one
            ' name, and this Invoke name must match the method name below it.
            Dim results() As Object = Me.Invoke("ActualizarDatosSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos})
            ' Same single-slot unpacking as the other operations.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginActualizarDatosSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The name string must stay identical to the blocking method's name so BeginInvoke
            ' finds that method's attribute.
            Return Me.BeginInvoke("ActualizarDatosSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndActualizarDatosSesionClienteEmpresa(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Rethrows any failure of the asynchronous ActualizarDatosSesionClienteEmpresa
            ' request.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/LimpiarContextoSesion", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LimpiarContextoSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Invokes LimpiarContextoSesion with the key and XML arguments in declared order. A
            ' fault from the server becomes an exception here.
            Dim results() As Object = Me.Invoke("LimpiarContextoSesion", New Object() {StrKeyConn, StrXMLDatos})
            ' The server's reply is still read as a DataSet and may be Nothing.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginLimpiarContextoSesion(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Pairs with EndLimpiarContextoSesion. callback may be Nothing, in which case the
            ' caller must poll or wait on the IAsyncResult.
            Return Me.BeginInvoke("LimpiarContextoSesion", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndLimpiarContextoSesion(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Waits for the LimpiarContextoSesion request and collects its result array.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/LimpiarContextoSesionClienteEmpresa", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LimpiarContextoSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Same two-argument dispatch. The operation name picks both the local metadata and the
            ' remote action.
            Dim results() As Object = Me.Invoke("LimpiarContextoSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginLimpiarContextoSesionClienteEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Asynchronous start of LimpiarContextoSesionClienteEmpresa. The argument order
            ' matches the blocking method.
            Return Me.BeginInvoke("LimpiarContextoSesionClienteEmpresa", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndLimpiarContextoSesionClienteEmpresa(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Completes the matching Begin call. Errors from the remote operation surface here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ConsultarCliente", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCliente(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' ConsultarCliente is sent to the current Url and gets its namespaces from the
            ' attribute on this method.
            Dim results() As Object = Me.Invoke("ConsultarCliente", New Object() {StrKeyConn, StrXMLDatos})
            ' As elsewhere, a nil return value yields Nothing rather than an empty DataSet.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginConsultarCliente(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begins ConsultarCliente without blocking. The operation name must stay in step with
            ' the blocking method's name.
            Return Me.BeginInvoke("ConsultarCliente", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndConsultarCliente(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Blocks until the ConsultarCliente request completes.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios/ConsultarPerfilPagina", RequestNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", ResponseNamespace:="http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarPerfilPagina(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Last operation in the class. It follows the same rule: the name must match this
            ' method, and the arguments go in declared order.
            Dim results() As Object = Me.Invoke("ConsultarPerfilPagina", New Object() {StrKeyConn, StrXMLDatos})
            ' Slot 0 cast to DataSet, so the asynchronous path below returns the same shape.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginConsultarPerfilPagina(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts ConsultarPerfilPagina asynchronously, reusing the blocking method's SOAP
            ' metadata through the shared name.
            Return Me.BeginInvoke("ConsultarPerfilPagina", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndConsultarPerfilPagina(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Must receive the IAsyncResult from BeginConsultarPerfilPagina. Calling it early
            ' blocks until the reply arrives.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Unpacks the asynchronous reply exactly as the blocking ConsultarPerfilPagina does.
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
End Namespace
