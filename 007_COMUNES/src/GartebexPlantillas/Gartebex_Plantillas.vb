Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GartebexPlantillas
    
    ''' <summary>
    ''' Client for the Gartebex_PlantillasSoap binding. Every operation takes the same two strings, a
    ''' connection key and an XML payload, and returns the DataSet from the reply. The XML travels
    ''' as an escaped string element and is not checked here, so its shape is agreed with the
    ''' service alone. DebuggerStepThrough makes the debugger step over these members, so set
    ''' breakpoints inside them if you need to stop here.
    ''' </summary>
    <System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Gartebex_PlantillasSoap", [Namespace]:="http://tempuri.org/ServiciosWebAdministracion/Plantillas")>  _
    Public Class Gartebex_Plantillas
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The endpoint is fixed when the instance is built. Setting Url afterwards redirects only
        ''' that instance.
        ''' </summary>
        Public Sub New()
            ' The base constructor must run before Url is assigned, because it sets up the
            ' protocol defaults that every call from this instance inherits, such as a request
            ' timeout of 100000 milliseconds. Those defaults can be changed on the instance
            ' afterwards, just like Url.
            MyBase.New
            ' The appSettings key is the full name of this class. If the namespace or class is
            ' renamed and the key is not, every instance silently falls back to the local address
            ' below.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("COMUNES.GartebexPlantillas.Gartebex_Plantillas")
            ' Only a missing key triggers the fallback. A value that is present is used as it
            ' stands, with no check that it is a usable URL.
            If (Not (urlSetting) Is Nothing) Then
                ' Concatenating with an empty literal leaves the configured value as read.
                Me.Url = String.Concat(urlSetting, "")
            Else
                ' Used only when the key is absent. A deployment without the setting therefore
                ' calls the local machine instead of failing at construction.
                Me.Url = "http://localhost:8020/BizImagesBP/ServiciosWeb/HBASE/Gartebex_Plantillas.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' The SOAPAction URI and both namespaces must match what the service declares, or the
        ''' server cannot dispatch the request. Literal use with wrapped parameters sends each
        ''' argument as a child element named after its parameter. Renaming StrKeyConn or
        ''' StrXMLDatos therefore changes the request on the wire. This holds for every operation in
        ''' this class.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/CrearPlantilla", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CrearPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Invoke looks up the operation by this string among this class's methods that carry
            ' the attribute, so the string must stay equal to the method name. The array is
            ' matched to the parameters by position, so its order must follow the signature. A
            ' SOAP fault surfaces here as a SoapException and a transport failure as a
            ' WebException.
            Dim results() As Object = Me.Invoke("CrearPlantilla", New Object() {StrKeyConn, StrXMLDatos})
            ' The reply carries a single return value at index 0. CType throws
            ' InvalidCastException if that value is not a DataSet, and passes Nothing through as
            ' Nothing.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Sends the same request without blocking. BeginInvoke takes the operation's attributes
        ''' from the synchronous method of the same name. That method must therefore stay, even if
        ''' callers only use the Begin/End pair. The callback fires when the call completes, and
        ''' asyncState comes back as IAsyncResult.AsyncState.
        ''' </summary>
        Public Function BeginCrearPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This returns as soon as the request has been started, with a handle that holds no
            ' result yet. Both strings are captured into the array at this moment. Every handle
            ' from here needs a matching EndCrearPlantilla, because the DataSet and any failure
            ' are delivered only through that call. If End is never called, the outcome is never
            ' observed.
            Return Me.BeginInvoke("CrearPlantilla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pass the IAsyncResult returned by BeginCrearPlantilla on this same instance. If the
        ''' reply has not arrived yet, this call blocks until it does. Faults and transport errors
        ''' from the call are raised here, not from Begin.
        ''' </summary>
        Public Function EndCrearPlantilla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' EndInvoke yields the same object array that Invoke returns in the synchronous call,
            ' so the result is read the same way in both styles. Called from inside the callback
            ' it returns without waiting, because the callback runs only once the reply is in.
            ' That callback can run on a thread other than the one that called Begin.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Follows the same index-0 rule and cast as the synchronous call.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Every operation below repeats this pattern. The action URI, the Invoke string and the
        ''' Begin/End strings all name one operation and must change together.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/CargarPlantilla", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CargarPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Posts both strings to the CargarPlantilla operation at this instance's Url and holds
            ' the calling thread until the reply arrives. If the instance timeout expires first, a
            ' WebException is raised instead of a result.
            Dim results() As Object = Me.Invoke("CargarPlantilla", New Object() {StrKeyConn, StrXMLDatos})
            ' The DataSet is rebuilt on this side from the schema and rows carried in the reply,
            ' so its tables and columns are whatever the service chose to send. Code that reads
            ' columns by name depends on the service output, not on anything declared in this
            ' class.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of CargarPlantilla. It shares that method's SOAPAction and namespaces,
        ''' so editing the attribute on the synchronous method changes what this call sends as well.
        ''' </summary>
        Public Function BeginCargarPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The operation string is matched as a whole name against the synchronous methods. It
            ' must read CargarPlantilla exactly, not the Begin name or a shortened form.
            Return Me.BeginInvoke("CargarPlantilla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a call started by BeginCargarPlantilla and returns the DataSet from its reply,
        ''' with the same cast rule as the synchronous form.
        ''' </summary>
        Public Function EndCargarPlantilla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' If the pending request was cancelled with Abort on this instance, the resulting
            ' WebException surfaces here rather than from Begin.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Callers should test for Nothing before reading Tables, since a reply without a
            ' DataSet yields Nothing here rather than an empty DataSet.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares the CargarErroresPlantilla operation. Only the last segment of the SOAPAction
        ''' differs from the neighbouring operations. The request and response namespaces are the
        ''' same for all of them, so the elements of every operation share one XML namespace on the
        ''' wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/CargarErroresPlantilla", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CargarErroresPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' A rejection that the service returns as a SOAP fault is raised from this line as a
            ' SoapException, and its message carries the fault text sent by the server.
            Dim results() As Object = Me.Invoke("CargarErroresPlantilla", New Object() {StrKeyConn, StrXMLDatos})
            ' Nothing beyond the return value comes back, because the operation has no ByRef
            ' parameters. The cast is the only conversion applied to the reply.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts CargarErroresPlantilla without waiting. asyncState may be Nothing when the
        ''' callback needs no context, and callback may be Nothing when the caller will wait on the
        ''' returned handle instead.
        ''' </summary>
        Public Function BeginCargarErroresPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The returned IAsyncResult exposes IsCompleted and AsyncWaitHandle, so a caller
            ' without a callback can poll or wait on it before calling EndCargarErroresPlantilla.
            Return Me.BeginInvoke("CargarErroresPlantilla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Finishes a CargarErroresPlantilla call and rethrows here any failure that happened while
        ''' the request was in flight.
        ''' </summary>
        Public Function EndCargarErroresPlantilla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Uses the same conversion as the synchronous method, so the two forms differ only in
            ' when the caller waits, not in what they return.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' ObtPlantillasSegunTipoNomina and ObtPlantillas, declared next, are separate operations
        ''' with separate SOAPActions. The lookup compares whole names, so neither can reach the
        ''' other through their shared prefix.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ObtPlantillasSegunTipoNomina", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtPlantillasSegunTipoNomina(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Both strings are placed in the request under their parameter names. Swapping the
            ' arguments at a call site still compiles, since both are String, but the service
            ' would then receive each value in the other's element.
            Dim results() As Object = Me.Invoke("ObtPlantillasSegunTipoNomina", New Object() {StrKeyConn, StrXMLDatos})
            ' Every operation here returns the same type, so the compiler cannot tell one
            ' operation's result from another's. A caller that calls the wrong method still
            ' compiles and fails only when it reads tables the reply does not have.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Asynchronous start of ObtPlantillasSegunTipoNomina. The request is created from the
        ''' instance's Url when Begin runs, so changing Url afterwards does not redirect a call that
        ''' is already in flight.
        ''' </summary>
        Public Function BeginObtPlantillasSegunTipoNomina(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ObtPlantillasSegunTipoNomina", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ObtPlantillasSegunTipoNomina. An exception thrown here inside a callback is
        ''' seen by nothing else, so the callback itself has to catch and report it.
        ''' </summary>
        Public Function EndObtPlantillasSegunTipoNomina(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares ObtPlantillas. The attribute is read at run time, so a typo in the action URI
        ''' or namespaces is not caught by the compiler and shows up only as a fault or a failed
        ''' dispatch when the call is made.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ObtPlantillas", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtPlantillas(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Like every call in this class, this is an HTTP POST to Url. A configured Url that
            ' points at the wrong service constructs without error and fails only at this line.
            Dim results() As Object = Me.Invoke("ObtPlantillas", New Object() {StrKeyConn, StrXMLDatos})
            ' The reply is deserialized inside Invoke, so a response that cannot be parsed fails
            ' on the line above, before this cast is reached.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Begins ObtPlantillas and returns the handle that EndObtPlantillas needs to collect the
        ''' result.
        ''' </summary>
        Public Function BeginObtPlantillas(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ObtPlantillas", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ObtPlantillas. The DataSet is fully built in memory before this returns, so a
        ''' large reply costs memory in proportion to its rows.
        ''' </summary>
        Public Function EndObtPlantillas(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares RecuperarCampos. The client imposes no order between operations: each call is
        ''' independent and carries all its context in its two strings, so any required sequence is
        ''' a rule of the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/RecuperarCampos", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecuperarCampos(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' No session is kept between calls: the instance has no fields of its own and no
            ' cookie container unless one is assigned. That is why StrKeyConn has to be sent again
            ' on every call.
            Dim results() As Object = Me.Invoke("RecuperarCampos", New Object() {StrKeyConn, StrXMLDatos})
            ' The same cast as every other operation, so a change in the reply type on the service
            ' side appears here as an InvalidCastException.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts RecuperarCampos. Several Begin calls may be outstanding on one instance, and each
        ''' is finished through its own handle.
        ''' </summary>
        Public Function BeginRecuperarCampos(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RecuperarCampos", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes RecuperarCampos with the DataSet from the reply matched to the given handle.
        ''' </summary>
        Public Function EndRecuperarCampos(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares CrearRegPlantilla. The instance sends no credentials unless Credentials is set,
        ''' so any authentication the service needs must be configured on the instance before this
        ''' call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/CrearRegPlantilla", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CrearRegPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' This client does not retry. A timeout after the request was sent leaves it unknown
            ' whether the service completed the operation, so the caller has to decide whether
            ' repeating it is harmless.
            Dim results() As Object = Me.Invoke("CrearRegPlantilla", New Object() {StrKeyConn, StrXMLDatos})
            ' The returned DataSet is a fresh object built from this reply, and nothing in the
            ' instance keeps a reference to it.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts CrearRegPlantilla. Settings such as Timeout and Credentials are taken from the
        ''' instance when the request is created here.
        ''' </summary>
        Public Function BeginCrearRegPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CrearRegPlantilla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes CrearRegPlantilla. A fault raised by the service for this request appears here
        ''' as a SoapException.
        ''' </summary>
        Public Function EndCrearRegPlantilla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares CrearCamPlantilla. The attribute values are copied for every operation, so a
        ''' change of service namespace means editing each attribute in this class, not just one.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/CrearCamPlantilla", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CrearCamPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' An empty StrXMLDatos is still sent as an empty element rather than being left out.
            ' How the service treats an empty payload is decided on its side.
            Dim results() As Object = Me.Invoke("CrearCamPlantilla", New Object() {StrKeyConn, StrXMLDatos})
            ' Returns whatever DataSet the service sends for this operation, and its table layout
            ' is not checked here.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts CrearCamPlantilla. The callback is invoked once, when the request completes or
        ''' fails.
        ''' </summary>
        Public Function BeginCrearCamPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CrearCamPlantilla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes CrearCamPlantilla. A failure is reported by the exception thrown here, not
        ''' inside the returned DataSet.
        ''' </summary>
        Public Function EndCrearCamPlantilla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares ModificarCamPlantilla with the same binding settings as the rest of the class.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ModificarCamPlantilla", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ModificarCamPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Blocks until the service answers. On a user interface thread the screen stops
            ' responding for the whole round trip, and the Begin form avoids that.
            Dim results() As Object = Me.Invoke("ModificarCamPlantilla", New Object() {StrKeyConn, StrXMLDatos})
            ' The cast leaves the reply object unchanged, so the caller works directly on the
            ' deserialized DataSet.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts ModificarCamPlantilla. The returned handle also carries asyncState for the
        ''' callback to read back.
        ''' </summary>
        Public Function BeginModificarCamPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ModificarCamPlantilla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ModificarCamPlantilla and returns its DataSet.
        ''' </summary>
        Public Function EndModificarCamPlantilla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares EliminarCamPlantilla. Its request element is named after the method, so
        ''' renaming the method in this class changes the wire message as well as the Invoke lookup.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/EliminarCamPlantilla", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EliminarCamPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Sends the two strings and waits. A transport failure such as a refused connection
            ' arrives as a WebException rather than a SOAP fault.
            Dim results() As Object = Me.Invoke("EliminarCamPlantilla", New Object() {StrKeyConn, StrXMLDatos})
            ' Callers that only need to know the call succeeded can ignore the DataSet, because
            ' the absence of an exception already shows the service replied without a fault.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts EliminarCamPlantilla without blocking the caller.
        ''' </summary>
        Public Function BeginEliminarCamPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("EliminarCamPlantilla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes EliminarCamPlantilla and raises any fault from the service.
        ''' </summary>
        Public Function EndEliminarCamPlantilla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares EliminarPlantilla. It shares the parameter names StrKeyConn and StrXMLDatos
        ''' with every other operation, and the service matches them by name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/EliminarPlantilla", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EliminarPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' As with every operation here, the outcome on the service side is known only from the
            ' reply. An exception thrown after the request was sent does not prove the service did
            ' nothing.
            Dim results() As Object = Me.Invoke("EliminarPlantilla", New Object() {StrKeyConn, StrXMLDatos})
            ' Returns the reply's DataSet, or Nothing when the reply carried none.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts EliminarPlantilla. Calling Abort on the instance cancels every request still
        ''' pending on it, not only this one.
        ''' </summary>
        Public Function BeginEliminarPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("EliminarPlantilla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes EliminarPlantilla and returns its DataSet.
        ''' </summary>
        Public Function EndEliminarPlantilla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares ObtenerTablasPlantilla. Its action URI ends with the operation name, which
        ''' keeps it distinct from the others that share the same base URI.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ObtenerTablasPlantilla", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtenerTablasPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' One instance can serve this and every other operation. Its Url, timeout and
            ' credentials apply to all of them alike.
            Dim results() As Object = Me.Invoke("ObtenerTablasPlantilla", New Object() {StrKeyConn, StrXMLDatos})
            ' Table names and row order in the DataSet are those sent by the service. Nothing here
            ' sorts or renames them.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts ObtenerTablasPlantilla and returns its handle.
        ''' </summary>
        Public Function BeginObtenerTablasPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ObtenerTablasPlantilla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ObtenerTablasPlantilla. Called before completion, it waits for the reply.
        ''' </summary>
        Public Function EndObtenerTablasPlantilla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares ObtenerMatrizPlantillas with the shared namespaces and literal, wrapped
        ''' encoding.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ObtenerMatrizPlantillas", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtenerMatrizPlantillas(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The payload is sent as text, so characters that are special in XML arrive at the
            ' service as the same characters in the element content.
            Dim results() As Object = Me.Invoke("ObtenerMatrizPlantillas", New Object() {StrKeyConn, StrXMLDatos})
            ' The schema comes with the data, so the DataSet's column types are those the service
            ' declared, not types inferred on this side.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts ObtenerMatrizPlantillas.
        ''' </summary>
        Public Function BeginObtenerMatrizPlantillas(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ObtenerMatrizPlantillas", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ObtenerMatrizPlantillas and returns its DataSet.
        ''' </summary>
        Public Function EndObtenerMatrizPlantillas(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares ObtenerPrimaryKeys. Adding a parameter would change the request element and
        ''' must match the service signature, or the service will not read the new value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ObtenerPrimaryKeys", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtenerPrimaryKeys(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The argument array must grow in step with any added parameter, in signature order. A
            ' shorter array does not match the declared parameters and the call fails before it is
            ' sent.
            Dim results() As Object = Me.Invoke("ObtenerPrimaryKeys", New Object() {StrKeyConn, StrXMLDatos})
            ' Returns the DataSet built from the reply.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts ObtenerPrimaryKeys. Its argument array follows the same order as the synchronous
        ''' call.
        ''' </summary>
        Public Function BeginObtenerPrimaryKeys(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ObtenerPrimaryKeys", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ObtenerPrimaryKeys.
        ''' </summary>
        Public Function EndObtenerPrimaryKeys(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The operation is spelled ListarTiposNomimas in the method, the Invoke string and the
        ''' SOAPAction. All three must keep the service's spelling, or the call no longer reaches
        ''' that operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ListarTiposNomimas", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListarTiposNomimas(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Sends both strings to ListarTiposNomimas. Callers use this exact name, so correcting
            ' the spelling would break both the service lookup and every call site.
            Dim results() As Object = Me.Invoke("ListarTiposNomimas", New Object() {StrKeyConn, StrXMLDatos})
            ' Returns the DataSet from the reply, with the usual Nothing case.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The name here follows the same spelling, because BeginInvoke resolves the operation
        ''' through the synchronous method above.
        ''' </summary>
        Public Function BeginListarTiposNomimas(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ListarTiposNomimas", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ListarTiposNomimas. The End name follows the same spelling for symmetry with
        ''' Begin.
        ''' </summary>
        Public Function EndListarTiposNomimas(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares ConsultarPlantilla with the shared binding settings.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ConsultarPlantilla", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Waits for ConsultarPlantilla's reply. The wait is bounded only by the instance
            ' timeout.
            Dim results() As Object = Me.Invoke("ConsultarPlantilla", New Object() {StrKeyConn, StrXMLDatos})
            ' A DataSet with no tables or no rows is a valid result here and is returned as is.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts ConsultarPlantilla.
        ''' </summary>
        Public Function BeginConsultarPlantilla(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarPlantilla", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ConsultarPlantilla and returns its DataSet.
        ''' </summary>
        Public Function EndConsultarPlantilla(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares ConsultarRegistros.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ConsultarRegistros", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarRegistros(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The whole reply is received and deserialized before this line returns, so the number
            ' of rows requested through StrXMLDatos directly affects wait time and memory.
            Dim results() As Object = Me.Invoke("ConsultarRegistros", New Object() {StrKeyConn, StrXMLDatos})
            ' Returns the deserialized DataSet.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts ConsultarRegistros. For large replies this keeps the caller responsive while the
        ''' data arrives.
        ''' </summary>
        Public Function BeginConsultarRegistros(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarRegistros", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ConsultarRegistros.
        ''' </summary>
        Public Function EndConsultarRegistros(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares ConsultarCampos.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ConsultarCampos", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCampos(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Sends both strings to ConsultarCampos and waits for the reply.
            Dim results() As Object = Me.Invoke("ConsultarCampos", New Object() {StrKeyConn, StrXMLDatos})
            ' Returns the DataSet, and its structure is taken from the reply's schema.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts ConsultarCampos without waiting.
        ''' </summary>
        Public Function BeginConsultarCampos(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarCampos", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ConsultarCampos and raises any failure from the call.
        ''' </summary>
        Public Function EndConsultarCampos(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Declares ConsultarDatosEmpresa, the last operation. Any new operation added below needs
        ''' the same three pieces: an attributed synchronous method plus a Begin and End pair using
        ''' the same name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiciosWebAdministracion/Plantillas/ConsultarDatosEmpresa", RequestNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", ResponseNamespace:="http://tempuri.org/ServiciosWebAdministracion/Plantillas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarDatosEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' Sends both strings to ConsultarDatosEmpresa and blocks until it replies or times
            ' out.
            Dim results() As Object = Me.Invoke("ConsultarDatosEmpresa", New Object() {StrKeyConn, StrXMLDatos})
            ' Returns the reply's DataSet after the same cast used throughout the class.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts ConsultarDatosEmpresa. Its name string must match the synchronous method above.
        ''' </summary>
        Public Function BeginConsultarDatosEmpresa(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarDatosEmpresa", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes ConsultarDatosEmpresa and returns its DataSet, or raises the call's failure.
        ''' </summary>
        Public Function EndConsultarDatosEmpresa(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
    End Class
    
End Namespace
