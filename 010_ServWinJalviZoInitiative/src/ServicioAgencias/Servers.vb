' Calls two remote SOAP web services over HTTP: Servicios exposes two operations that take and
' return XML text, and SWInitiative exposes eleven operations that return either a string or a
' DataSet. Each class picks its endpoint once, in its constructor, and stores it in the inherited
' Url property that every later call on that instance uses. Every operation comes in three forms:
' a blocking method, and a Begin/End pair that runs the same request asynchronously. Input is
' passed as XML text in StrXMLDatos, plus a StrKeyConn string on the SWInitiative operations that
' return a DataSet. Nothing is shared between the two classes or between calls beyond each
' instance's inherited protocol settings.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ServicioAgencias

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members, and DesignerCategory("code")
    ''' opens the class in code view rather than a designer. The binding name and namespace must
    ''' match the service description, because the SOAP actions and element namespaces below are
    ''' written against the same namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code"), System.Web.Services.WebServiceBindingAttribute(Name:="ServiciosSoap", [Namespace]:="http://tempuri.org/ServicioAgencias/Servicios")> _
    Public Class Servicios
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint is resolved only here, so a change to the setting takes effect only for
        ''' instances created after it; callers may still set Url afterwards to override it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' The key is read from the appSettings section of the application configuration file,
            ' and its value must be a full service address.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("ServWinJalviZoInitiative.ServicioAgencias.Servicios")
            ' Not applies to the whole Is test, so this branch runs whenever the key exists. Only
            ' a missing key, which returns Nothing, falls through to the default address.
            If (Not (urlSetting) Is Nothing) Then
                ' Concatenating with an empty string gives text equal to the configured value, so
                ' Url receives the setting unchanged.
                Me.Url = String.Concat(urlSetting, "")
            Else
                ' Fallback used when the configuration has no entry, which points every call at a
                ' service on the local machine.
                Me.Url = "http://localhost:8020/psb/JalviZo/ServicioAgencias/Servicios.asmx"
            End If
        End Sub

        ''' <summary>
        ''' The first argument is the SOAPAction header sent with the request. Wrapped style puts
        ''' the parameters inside an element named after the operation, with child elements named
        ''' after the VB parameter names. Renaming StrXMLDatos would therefore change the message
        ''' the server receives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioAgencias/Servicios/EXTRAE_ORDEN", RequestNamespace:="http://tempuri.org/ServicioAgencias/Servicios", ResponseNamespace:="http://tempuri.org/ServicioAgencias/Servicios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function EXTRAE_ORDEN(ByVal StrXMLDatos As String) As String
            ' Invoke finds this method by the name passed in, reads its SOAP attribute, and sends
            ' the arguments in the order given in the array. It blocks until the response arrives.
            ' A SOAP fault from the server is raised here as a SoapException rather than returned.
            Dim results() As Object = Me.Invoke("EXTRAE_ORDEN", New Object() {StrXMLDatos})
            ' Element 0 of the result array holds the operation's return value. If the server
            ' sends no value, the cast yields Nothing instead of failing.
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Returns at once; the request completes on another thread, and the callback, if one is
        ''' given, runs when the response is ready. asyncState is handed back unchanged through the
        ''' IAsyncResult.
        ''' </summary>
        Public Function BeginEXTRAE_ORDEN(ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("EXTRAE_ORDEN", New Object() {StrXMLDatos}, callback, asyncState)
        End Function

        ''' <summary>
        ''' The IAsyncResult must be the one returned by BeginEXTRAE_ORDEN on this instance. The
        ''' call waits if the response has not yet arrived. Any transport error or SOAP fault from
        ''' the request is raised here, not in the Begin call.
        ''' </summary>
        Public Function EndEXTRAE_ORDEN(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Uses the same namespace and wrapped layout as EXTRAE_ORDEN; only the action and the
        ''' operation element name differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServicioAgencias/Servicios/EXTRAE_CODIFICAR_AVISO", RequestNamespace:="http://tempuri.org/ServicioAgencias/Servicios", ResponseNamespace:="http://tempuri.org/ServicioAgencias/Servicios", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function EXTRAE_CODIFICAR_AVISO(ByVal StrXMLDatos As String) As String
            ' The operation name string must match both the method name and the attribute's action
            ' suffix, or the proxy will not find the SOAP metadata for the call.
            Dim results() As Object = Me.Invoke("EXTRAE_CODIFICAR_AVISO", New Object() {StrXMLDatos})
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Packs the single XML argument just as the blocking version does, so the request sent is
        ''' identical.
        ''' </summary>
        Public Function BeginEXTRAE_CODIFICAR_AVISO(ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("EXTRAE_CODIFICAR_AVISO", New Object() {StrXMLDatos}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Must be paired with BeginEXTRAE_CODIFICAR_AVISO; passing a result from another
        ''' operation's Begin call would read the wrong response layout.
        ''' </summary>
        Public Function EndEXTRAE_CODIFICAR_AVISO(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function
    End Class

End Namespace

Namespace SWInitiative

    ''' <summary>
    ''' The second proxy uses its own binding name and namespace, so its actions and message
    ''' elements are independent of Servicios even where parameter names are shared.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code"), System.Web.Services.WebServiceBindingAttribute(Name:="SWInitiativeSoap", [Namespace]:="http://tempuri.org/SymeLio/Service1")> _
    Public Class SWInitiative
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Follows the same lookup-then-default rule as the Servicios constructor, but reads its
        ''' own configuration key, so the two endpoints can be set separately.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' A missing key here does not affect Servicios, and a missing Servicios key does not
            ' affect this class.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("ServWinJalviZoInitiative.SWInitiative.SWInitiative")
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = String.Concat(urlSetting, "")
            Else
                ' Default address used only when the key above is absent from configuration.
                Me.Url = "http://localhost:8020/PSB/jalviZo/SymeLio/SWInitiative.asmx"
            End If
        End Sub

        ''' <summary>
        ''' Sends one XML string and returns the server's reply as text; the layout of both strings
        ''' is set by the remote service and is not checked here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/DESPACHAR_PARRILLA", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function DESPACHAR_PARRILLA(ByVal StrXMLDatos As String) As String
            ' Like every operation in this class, this is a single HTTP round trip. Retries or
            ' timeouts depend only on the inherited protocol settings.
            Dim results() As Object = Me.Invoke("DESPACHAR_PARRILLA", New Object() {StrXMLDatos})
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' The argument array must match the parameter order of DESPACHAR_PARRILLA, because the
        ''' request is built from that method's metadata.
        ''' </summary>
        Public Function BeginDESPACHAR_PARRILLA(ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DESPACHAR_PARRILLA", New Object() {StrXMLDatos}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Call exactly once per Begin call, with the IAsyncResult it returned, to get the reply
        ''' text or the error.
        ''' </summary>
        Public Function EndDESPACHAR_PARRILLA(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Has the same shape as DESPACHAR_PARRILLA, taking XML text and returning text, but uses a
        ''' separate action, so the server routes it to a different operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/DESPACHAR_CODIGO_AVISO", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function DESPACHAR_CODIGO_AVISO(ByVal StrXMLDatos As String) As String
            Dim results() As Object = Me.Invoke("DESPACHAR_CODIGO_AVISO", New Object() {StrXMLDatos})
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Runs DESPACHAR_CODIGO_AVISO without blocking; the result is read through
        ''' EndDESPACHAR_CODIGO_AVISO.
        ''' </summary>
        Public Function BeginDESPACHAR_CODIGO_AVISO(ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DESPACHAR_CODIGO_AVISO", New Object() {StrXMLDatos}, callback, asyncState)
        End Function

        ''' <summary>
        ''' A SOAP fault raised by the server surfaces here as an exception.
        ''' </summary>
        Public Function EndDESPACHAR_CODIGO_AVISO(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Another text-in, text-out operation; the reply string is returned as it was
        ''' deserialized, with no parsing.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/DESPACHAR_PROGRAMA", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function DESPACHAR_PROGRAMA(ByVal StrXMLDatos As String) As String
            Dim results() As Object = Me.Invoke("DESPACHAR_PROGRAMA", New Object() {StrXMLDatos})
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' The Begin form takes the same single argument as the blocking DESPACHAR_PROGRAMA.
        ''' </summary>
        Public Function BeginDESPACHAR_PROGRAMA(ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DESPACHAR_PROGRAMA", New Object() {StrXMLDatos}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Returns element 0 of the response, the operation's string result.
        ''' </summary>
        Public Function EndDESPACHAR_PROGRAMA(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' The first of the DataSet operations. The connection key is sent before the XML data, and
        ''' that order is fixed by the method signature Invoke reads.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/ACTUALIZA_AVISOS", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ACTUALIZA_AVISOS(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The array order must match the parameter order of the method, key first and data
            ' second. Swapping them would send each value under the other's element name.
            Dim results() As Object = Me.Invoke("ACTUALIZA_AVISOS", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0), System.Data.DataSet)
        End Function

        ''' <summary>
        ''' Both strings are passed in the same order as in the blocking call, followed by the
        ''' callback and the state object.
        ''' </summary>
        Public Function BeginACTUALIZA_AVISOS(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ACTUALIZA_AVISOS", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function

        ''' <summary>
        ''' The DataSet is rebuilt from the XML response, including any schema the server sends with
        ''' it. An empty response gives Nothing.
        ''' </summary>
        Public Function EndACTUALIZA_AVISOS(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function

        ''' <summary>
        ''' Same request layout as ACTUALIZA_AVISOS; only the action and the operation element
        ''' differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/LISTAR_AVISOS", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function LISTAR_AVISOS(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("LISTAR_AVISOS", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0), System.Data.DataSet)
        End Function

        Public Function BeginLISTAR_AVISOS(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LISTAR_AVISOS", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Pairs with BeginLISTAR_AVISOS, and returns the DataSet or raises the server's fault.
        ''' </summary>
        Public Function EndLISTAR_AVISOS(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function

        ''' <summary>
        ''' Takes a connection key and XML data and returns a DataSet; the tables and columns in the
        ''' result are set by the server.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/LISTAR_ORDENES", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function LISTAR_ORDENES(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("LISTAR_ORDENES", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0), System.Data.DataSet)
        End Function

        Public Function BeginLISTAR_ORDENES(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LISTAR_ORDENES", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Returns Nothing if the response carried no DataSet value.
        ''' </summary>
        Public Function EndLISTAR_ORDENES(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function

        ''' <summary>
        ''' Follows the same two-string, DataSet-returning pattern as LISTAR_ORDENES.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/LISTAR_DETALLEORDENES", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function LISTAR_DETALLEORDENES(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("LISTAR_DETALLEORDENES", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0), System.Data.DataSet)
        End Function

        Public Function BeginLISTAR_DETALLEORDENES(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LISTAR_DETALLEORDENES", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function

        Public Function EndLISTAR_DETALLEORDENES(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function

        ''' <summary>
        ''' Sends the key and data in the same order as the other DataSet operations that take a
        ''' connection key.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/ACTUALIZA_ORDENES", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ACTUALIZA_ORDENES(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ACTUALIZA_ORDENES", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0), System.Data.DataSet)
        End Function

        Public Function BeginACTUALIZA_ORDENES(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ACTUALIZA_ORDENES", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function

        Public Function EndACTUALIZA_ORDENES(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function

        ''' <summary>
        ''' ACTUALIZA_RECHAZO and ACTUALIZA_RECHAZO_TEMA have identical signatures, so only the
        ''' operation name chooses which server operation runs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/ACTUALIZA_RECHAZO", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ACTUALIZA_RECHAZO(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ACTUALIZA_RECHAZO", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0), System.Data.DataSet)
        End Function

        Public Function BeginACTUALIZA_RECHAZO(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ACTUALIZA_RECHAZO", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function

        Public Function EndACTUALIZA_RECHAZO(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function

        ''' <summary>
        ''' A mix-up between this name and ACTUALIZA_RECHAZO in any of the three strings below would
        ''' silently call the other operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/ACTUALIZA_RECHAZO_TEMA", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ACTUALIZA_RECHAZO_TEMA(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ACTUALIZA_RECHAZO_TEMA", New Object() {StrKeyConn, StrXMLDatos})
            Return CType(results(0), System.Data.DataSet)
        End Function

        Public Function BeginACTUALIZA_RECHAZO_TEMA(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ACTUALIZA_RECHAZO_TEMA", New Object() {StrKeyConn, StrXMLDatos}, callback, asyncState)
        End Function

        Public Function EndACTUALIZA_RECHAZO_TEMA(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function

        ''' <summary>
        ''' Unlike the other DataSet operations, this one sends no connection key, only the XML
        ''' data.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SymeLio/Service1/ACTUALIZAR_ORDENES_PUBLICIDAD", RequestNamespace:="http://tempuri.org/SymeLio/Service1", ResponseNamespace:="http://tempuri.org/SymeLio/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ACTUALIZAR_ORDENES_PUBLICIDAD(ByVal StrXMLDatos As String) As System.Data.DataSet
            ' The argument array has one element, to match the single parameter in this method's
            ' signature.
            Dim results() As Object = Me.Invoke("ACTUALIZAR_ORDENES_PUBLICIDAD", New Object() {StrXMLDatos})
            Return CType(results(0), System.Data.DataSet)
        End Function

        Public Function BeginACTUALIZAR_ORDENES_PUBLICIDAD(ByVal StrXMLDatos As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ACTUALIZAR_ORDENES_PUBLICIDAD", New Object() {StrXMLDatos}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Pairs with BeginACTUALIZAR_ORDENES_PUBLICIDAD. As with the other End methods, it waits
        ''' if the response has not yet arrived.
        ''' </summary>
        Public Function EndACTUALIZAR_ORDENES_PUBLICIDAD(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function
    End Class

End Namespace
