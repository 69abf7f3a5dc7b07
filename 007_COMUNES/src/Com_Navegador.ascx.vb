' Keeps a per-session "back" navigation stack for web pages and builds the XML parameter documents
' passed to the data components. Com_Navegador holds the stack in lblStack as a string of
' two-character base-36 checkpoint IDs, reloaded from the "StackNav" session value by Inicializa.
' Redirige with a checkpoint records the current page on the server, pushes the returned ID and
' saves the string back; Volver pops one ID and redirects to the page stored for it. Limpiar
' empties both the server checkpoints and the saved string. Every server call takes a Parametros
' list rendered as XML, and the one shared instance is cleared and refilled before each call.
Imports System.Xml
Imports System.Web.UI.WebControls

Public Class Com_Navegador
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Connection key read from the "BD" application setting and passed to every navigator and
    ''' session call.
    ''' </summary>
    Private StrKeyConn As String = Configuration.ConfigurationSettings.AppSettings.Get("BD")
    Private dsResultado As DataSet
    Dim objNavegador As New GartebexNavegador.Gartebex_Navegador
    Private param As New Parametros
    Private objErrores As New Errores()
    Private _idMsgError As Com_MsgError
    Private _Aplicacion As String
    Private _Servicio As String
    ''' <summary>
    ''' Set only by RegistraPostBack; Redirige uses it to choose which PostBack flag is stored with
    ''' the checkpoint.
    ''' </summary>
    Private _PostBack As Boolean = False
    Private objLib As New Libreria
    Dim ObjSes As New Usuarios.Gartebex_Usuarios
    ''' <summary>
    ''' Holds the stack with two characters per checkpoint ID, newest last; for example "051Z" is
    ''' IDs 5 and 71.
    ''' </summary>
    Protected WithEvents lblStack As System.Web.UI.WebControls.Label
    Protected WithEvents lblPostBack As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Must run before Redirige or Volver in a request so that lblStack holds the saved stack;
    ''' otherwise the stack starts empty.
    ''' </summary>
    Public Sub Inicializa(ByVal sesID As String, ByVal DsUsuario As DataSet, ByVal idMsgError As Com_MsgError, ByVal Aplicacion As String, ByVal Servicio As String)

        _idMsgError = idMsgError
        _Aplicacion = Aplicacion
        _Servicio = Servicio

        ' Any exception, such as a missing label, is swallowed and leaves the current label text
        ' as it was.
        Try
            Dim lblPostBack As Label = CType(FindControl("lblPostBack"), Label)
            If objLib.VerificaContexto(DsUsuario) = True Then
                lblStack.Text = objLib.RecuperarVariableSesion(DsUsuario, "StackNav")
            Else
                lblStack.Text = ""
            End If

            ' detección de postback
            If Request("PostBack") = "si" Then
                ' The flag arrives when Volver returns to a checkpoint saved from a postback
                ' state; marking the label lets a later RegistraPostBack treat this request as a
                ' postback.
                lblPostBack.Text = "si"
            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Depends on the label text carrying over between requests: the first call only marks the
    ''' label, and a later call that finds "si" sets _PostBack; if the label is missing, the flag
    ''' stays False.
    ''' </summary>
    Public Sub RegistraPostBack(ByVal sesID As String, ByVal DsUsuario As DataSet, ByVal idMsgError As Com_MsgError, ByVal Aplicacion As String, ByVal Servicio As String)

        ' detección de postback
        Try
            Dim lblPostBack As Label = CType(FindControl("lblPostBack"), Label)

            If lblPostBack.Text = "si" Then
                _PostBack = True
            Else
                lblPostBack.Text = "si"
            End If
        Catch
            _PostBack = False
        End Try

        _idMsgError = idMsgError
        _Aplicacion = Aplicacion
        _Servicio = Servicio

    End Sub

    Public Sub Redirige(ByVal URL As String, ByVal Checkpoint As Boolean, ByVal Javascript As Boolean)
        Dim exito As Boolean
        Dim dsCP As DataSet
        ' Removes any flag added by an earlier checkpoint so that the prefix is not repeated; for
        ' example "PostBack=si&id=5" becomes "id=5".
        Dim strQueryString As String = Request.ServerVariables("QUERY_STRING").Replace("PostBack=si&", "").Replace("PostBack=no&", "")

        exito = True

        If Checkpoint = True Then

            ' Starts as failure so that no redirect happens when the checkpoint cannot be stored.
            exito = False

            param.Limpiar()
            param.Agregar("sesID", Session("sesID"))
            param.Agregar("url", Request.ServerVariables("URL"))

            If _PostBack = True Then
                param.Agregar("querystring", "PostBack=si&" & strQueryString)
            Else
                param.Agregar("querystring", "PostBack=no&" & strQueryString)
            End If

            dsCP = objNavegador.AgregarCheckpoint(StrKeyConn, param.GeneraDocXML("parametros"))

            ' A result of 0 is taken as success; any other result skips the push, the session
            ' update and the redirect.
            If objErrores.RevisarErrores(dsCP, _idMsgError, Response, _Aplicacion, _Servicio, False, False, Session("sesID")) = 0 Then

                exito = True
                ' Appends the new ID in base 36; a chkID of 71 adds "1Z".
                Put(lblStack, CInt(dsCP.Tables("checkpoint").Rows(0).Item("chkID")))

                param.Limpiar()
                param.Agregar("sesID", Session("sesID"))
                param.Agregar("ctxID", "StackNav")
                param.Agregar("ctx_valor", Me.lblStack.Text)
                ' Saves the stack string to the session so that the next request's Inicializa
                ' restores it.
                ObjSes.ActualizarDatosSesion(StrKeyConn, param.GeneraDocXML("parametros"))
            End If
        End If

        If exito = True Then
            Response.Clear()
            If Javascript = True Then
                ' The URL is escaped because it is placed inside a single-quoted script string.
                Response.Write("<script language=""javascript"">location.href='" & CodificaJS(URL) & "';</script>")
            Else
                Response.Redirect(URL)
            End If
            ' Ends the request so the rest of the page is not written after the redirect output.
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' The last ID is popped from lblStack before the server call, so the label loses it even when
    ''' the error check fails; the session value is updated only on success.
    ''' </summary>
    Public Sub Volver(ByVal Javascript As Boolean)
        Dim dsResultado As DataSet
        Dim strURL As String

        param.Limpiar()
        param.Agregar("sesID", Session("sesID"))
        param.Agregar("chkID", Pop(lblStack))
        param.Agregar("pop", "N")

        dsResultado = objNavegador.SacarCheckpoint(StrKeyConn, param.GeneraDocXML("parametros"))

        If objErrores.RevisarErrores(dsResultado, _idMsgError, Response, _Aplicacion, _Servicio, False, False, Session("sesID")) = 0 Then

            param.Limpiar()
            param.Agregar("sesID", Session("sesID"))
            param.Agregar("ctxID", "StackNav")
            param.Agregar("ctx_valor", Me.lblStack.Text)
            ObjSes.ActualizarDatosSesion(StrKeyConn, param.GeneraDocXML("parametros"))

            ' With no checkpoint row there is no redirect, and the request carries on with the
            ' current page.
            If dsResultado.Tables("checkpoint").Rows.Count > 0 Then
                ' The stored query string already begins with the PostBack flag written by
                ' Redirige, so the target page's Inicializa can detect it.
                strURL = CStr(dsResultado.Tables("checkpoint").Rows(0).Item("chk_url") & "?" & dsResultado.Tables("checkpoint").Rows(0).Item("chk_querystring"))

                Response.Clear()
                If Javascript = True Then
                    Response.Write("<script language=""javascript"">location.href='" & CodificaJS(strURL) & "';</script>")
                Else
                    Response.Redirect(strURL)
                End If
                Response.End()
            End If

        End If

    End Sub

    Public Sub Limpiar()
        Dim dsResultado As DataSet

        param.Limpiar()
        param.Agregar("sesID", Session("sesID"))

        dsResultado = objNavegador.LimpiarCheckpoint(StrKeyConn, param.GeneraDocXML("parametros"))

        If objErrores.RevisarErrores(dsResultado, _idMsgError, Response, _Aplicacion, _Servicio, False, False, Session("sesID")) = 0 Then
            param.Limpiar()
            param.Agregar("sesID", Session("sesID"))
            param.Agregar("ctxID", "StackNav")
            ' Saving an empty string leaves an empty stack for the next request.
            param.Agregar("ctx_valor", "")
            ObjSes.ActualizarDatosSesion(StrKeyConn, param.GeneraDocXML("parametros"))
        End If
    End Sub

    ''' <summary>
    ''' Clears everything, then redirects without recording a checkpoint, so Volver on the target
    ''' page has nothing to return to.
    ''' </summary>
    Public Sub RedirigeLimpiando(ByVal URL As String, ByVal Javascript As Boolean)
        Limpiar()
        Redirige(URL, False, Javascript)
    End Sub

    Private Function CodificaJS(ByVal Texto As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim c As Char

        If Texto Is Nothing Then Return ""
        For Each c In Texto
            If AscW(c) < 128 AndAlso Char.IsLetterOrDigit(c) Then
                sb.Append(c)
            Else
                sb.Append("\u" & AscW(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Removes the last two characters and decodes them as base 36 (high digit times 36 plus low
    ''' digit); "1Z" gives 1*36+35 = 71, and an empty stack gives 0.
    ''' </summary>
    Private Function Pop(ByRef Stack As Label) As Integer
        Dim strPop As String, intDigitoBajo As Integer, intDigitoAlto As Integer

        If Stack.Text.Length > 0 Then
            strPop = Right(Stack.Text, 2)
            Stack.Text = Left(Stack.Text, Stack.Text.Length - 2)
        Else
            strPop = "00"
        End If

        intDigitoBajo = Asc(strPop.Substring(1, 1))
        ' Character codes from 65 ("A") upward map to 10 through 35, and digits map to 0 through
        ' 9, so only uppercase letters decode as expected.
        If intDigitoBajo >= 65 Then
            intDigitoBajo -= 55
        Else
            intDigitoBajo -= 48
        End If

        intDigitoAlto = Asc(strPop.Substring(0, 1))
        If intDigitoAlto >= 65 Then
            intDigitoAlto -= 55
        Else
            intDigitoAlto -= 48
        End If

        Pop = (intDigitoAlto * 36) + intDigitoBajo
    End Function

    ''' <summary>
    ''' Inverse of Pop: writes Valor as two base-36 digits, so the round trip holds for 0 through
    ''' 1295.
    ''' </summary>
    Private Sub Put(ByRef Stack As Label, ByVal Valor As Integer)
        Dim strNuevoValor As String
        Dim intDigitoBajo As Integer

        intDigitoBajo = Valor Mod 36
        If intDigitoBajo >= 10 Then
            strNuevoValor = Chr(55 + intDigitoBajo)
        Else
            strNuevoValor = "" & intDigitoBajo
        End If

        Valor \= 36
        If Valor >= 10 Then
            strNuevoValor = Chr(55 + Valor) & strNuevoValor
        Else
            strNuevoValor = Valor & strNuevoValor
        End If

        Stack.Text = Stack.Text & strNuevoValor
    End Sub

End Class

Public Class Atributo
    Public Nombre As String
    Public Valor As String
    Public Sub New(ByVal Nombre As String, ByVal Valor As String)
        Me.Nombre = Nombre
        Me.Valor = Valor
    End Sub
End Class

Public Class Parametro
    Public Nombre As String
    Public Valor As String
    Public Sub New(ByVal Nombre As String, ByVal Valor As String)
        Me.Nombre = Nombre
        Me.Valor = Valor
    End Sub
End Class

Public Class Elemento
    Public Nombre As String
    Public Valor As String
    Public ArregloAtrib As New ArrayList
    Public Sub New(ByVal Nombre As String, ByVal Valor As String, ByVal ArregloAtrib As ArrayList)
        Me.Nombre = Nombre
        Me.Valor = Valor
        ' Shallow copy, so later changes to the caller's list do not change this element, but the
        ' Atributo objects themselves are shared.
        Me.ArregloAtrib = CType(ArregloAtrib.Clone(), ArrayList)
    End Sub
End Class

''' <summary>
''' An ordered list of name/value entries that the methods below render as child elements of an XML
''' tree, in the order they were added.
''' </summary>
Public Class Parametros

    Public Arreglo As New ArrayList
    ''' <summary>
    ''' Mirrors Arreglo.Count after each change.
    ''' </summary>
    Public NumElementos As Integer

    Public Sub New()
        NumElementos = Arreglo.Count
    End Sub

    Public Sub Agregar(ByVal Nombre As String, ByVal Valor As String)
        Arreglo.Add(New Parametro(Nombre, Valor))
        NumElementos = Arreglo.Count
    End Sub

    Public Sub AgregarConAtributos(ByVal Nombre As String, ByVal Valor As String, ByVal ArregloAtrib As ArrayList)
        Arreglo.Add(New Elemento(Nombre, Valor, ArregloAtrib))
        NumElementos = Arreglo.Count
    End Sub

    Public Function GeneraXML(ByVal root As String) As XmlDocument
        Dim objXML As New XmlDocument
        Dim objElem As XmlElement

        objXML.AppendChild(objXML.CreateElement(root))
        Dim objParam As Parametro
        ' Each entry is cast to Parametro, so a list holding Elemento entries from
        ' AgregarConAtributos fails here with an invalid cast.
        For Each objParam In Arreglo
            objElem = objXML.CreateElement(objParam.Nombre)
            objElem.InnerText = objParam.Valor
            objXML.DocumentElement.AppendChild(objElem)

        Next

        GeneraXML = objXML

        objXML = Nothing
        objElem = Nothing
    End Function

    Public Function GeneraDocXML(ByVal root As String) As String
        Dim objXML As New XmlDocument
        Dim objElem As XmlElement
        Dim Documento As String

        objXML.AppendChild(objXML.CreateElement(root))
        Dim objParam As Parametro
        For Each objParam In Arreglo
            objElem = objXML.CreateElement(objParam.Nombre)
            objElem.InnerText = objParam.Valor
            objXML.DocumentElement.AppendChild(objElem)
        Next

        ' The declaration is added as text only; the returned string itself is not re-encoded.
        Documento = "<?xml version='1.0' encoding='iso-8859-1'?>"
        Documento += objXML.InnerXml

        GeneraDocXML = Documento

        objXML = Nothing
        objElem = Nothing
    End Function

    ''' <summary>
    ''' Call this before GenerarNodoXML and the methods below, which all depend on DocumentElement
    ''' existing.
    ''' </summary>
    Public Sub InicializarXML(ByRef objXML As XmlDocument, ByVal NombreRaiz As String)
        objXML.AppendChild(objXML.CreateElement(NombreRaiz))
    End Sub

    Public Sub GenerarNodoXML(ByRef objXML As XmlDocument, ByVal NombreNodo As String)
        Dim objNode As XmlNode = objXML.CreateNode(XmlNodeType.Element, NombreNodo, "")
        Dim objElem As XmlElement

        objXML.DocumentElement.AppendChild(objNode)

        Dim objParam As Parametro
        For Each objParam In Arreglo
            objElem = objXML.CreateElement(objParam.Nombre)
            objElem.InnerText = objParam.Valor
            objNode.AppendChild(objElem)
        Next
        objElem = Nothing
    End Sub

    Public Sub GenerarElementoXML(ByRef objXML As XmlDocument, ByVal NombreNodo As String)
        ' Uses the first matching element anywhere in the tree; if none matches, objNode is
        ' Nothing and the first entry throws.
        Dim objNode As XmlNode = objXML.DocumentElement.SelectSingleNode("//" & NombreNodo)
        Dim objElem As XmlElement

        Dim objParam As Parametro
        For Each objParam In Arreglo
            objElem = objXML.CreateElement(objParam.Nombre)
            objElem.InnerText = objParam.Valor
            objNode.AppendChild(objElem)
        Next
        objElem = Nothing
    End Sub

    Public Sub GenerarElementoConAtributoXML(ByRef objXML As XmlDocument, ByVal NombreNodo As String)
        Dim objNode As XmlNode = objXML.DocumentElement.SelectSingleNode("//" & NombreNodo)
        Dim objElem As XmlElement
        Dim objAttr As XmlAttribute

        Dim elem As Elemento
        ' Expects only Elemento entries, so the list must be filled with AgregarConAtributos.
        For Each elem In Arreglo
            objElem = objXML.CreateElement(elem.Nombre)
            objElem.InnerText = elem.Valor

            Dim atr As Atributo
            For Each atr In elem.ArregloAtrib
                objAttr = objXML.CreateAttribute(atr.Nombre)
                objAttr.Value = atr.Valor
                objElem.SetAttributeNode(objAttr)
            Next

            objNode.AppendChild(objElem)
        Next
        objElem = Nothing
    End Sub

    Public Sub AgregaArbolXML(ByRef XmlDatos As XmlDocument, ByVal FiltroPadre As String, ByVal XMLHijo As XmlDocument, ByVal FiltroHijo As String)
        Dim objNodePadre As XmlNode = XmlDatos.DocumentElement.SelectSingleNode("//" & FiltroPadre)
        Dim objNodeHijo As XmlNode = XMLHijo.DocumentElement.SelectSingleNode("//" & FiltroHijo)
        Dim objElem As XmlElement

        objElem = XmlDatos.CreateElement(FiltroHijo)
        ' Copies the content through its XML string so that the new nodes belong to XmlDatos;
        ' attributes of the source node itself are not copied, and FiltroHijo must be a plain
        ' element name.
        objElem.InnerXml = objNodeHijo.InnerXml

        objNodePadre.AppendChild(objElem)
    End Sub

    Public Sub GeneraArbolXML(ByRef objXML As XmlDocument, ByVal strXml As String)
        objXML.LoadXml(strXml)
    End Sub

    Public Function ConstruirXML(ByVal objXML As XmlDocument, Optional ByVal conHeader As String = "") As String
        Dim XMLString As String

        ' Any non-empty conHeader leaves out the declaration; an empty one (the default) includes
        ' it.
        If conHeader = "" Then
            XMLString = "<?xml version=""1.0"" encoding=""iso-8859-1""?>"
        End If

        XMLString += objXML.InnerXml
        Return XMLString

    End Function

    ''' <summary>
    ''' Must be called before reusing the list, because Agregar only appends.
    ''' </summary>
    Public Sub Limpiar()
        Arreglo.Clear()
        NumElementos = Arreglo.Count
    End Sub

End Class
