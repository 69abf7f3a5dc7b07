' Shared helper class for web pages and the service layer. It calculates and formats RUT check
' digits, and formats amounts, dates and times as text. It rewrites values inside XML documents in
' place, reads single values out of DataSets by serializing them to XML, and generates client
' script for alerts, focus and single-submit buttons. Calls to the code-table and session
' components go through the shared Param builder, which each method clears before adding its own
' fields. Error results use the cod_error, gls_error, src_error, ws_error and met_error fields
' that ComponeMensajeError builds and RevisaErrores reads. Text placed in generated JavaScript is
' first passed through CodificarTextoScript.
Imports System.Text
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Data
Imports System.Xml
Imports System.Xml.XPath
Imports COMUNES.TBIL
Imports System.Configuration
Imports System.Web.UI.WebControls
Imports System.Globalization


''' <summary>
''' Every instance owns its own Param builder and component proxies, so the Param-based methods
''' share state between calls on the same instance.
''' </summary>
Public Class Libreria
    'Se agregó en 03.02.2006
    Protected idMsgError As TBIL.Com_MsgError
    '*******************************
    Enum EventType
        ''' <summary>
        ''' GetEvent maps each member to the lowercase HTML event attribute name that
        ''' AttachDisableSubmit writes on the button.
        ''' </summary>
        OnAbort
        OnBlur
        OnChange
        OnClick
        OnError
        OnFocus
        OnLoad
        OnMouseOut
        OnMouseOver
        OnReset
        OnSelect
        OnSubmit
        OnUnload
    End Enum

    ''' <summary>
    ''' Parameter builder shared by ListarCodigos, LimpiarContextoSesion, AgregaDatosSession and
    ''' both ComponeMensajeError overloads; each clears it with Limpiar before adding fields,
    ''' because values from an earlier call would otherwise remain.
    ''' </summary>
    Private Param As New Parametros
    ''' <summary>
    ''' Used only by ListarCodigos to check the code-table result; a return of 0 means the result
    ''' carries no error.
    ''' </summary>
    Private objErrores As New Errores
    Private DsData As New DataSet
    Private ObjTablasCodigos As New COMUNES.GartebexTablasCodigos.TablasCodigos
    Private ObjSesion As New Usuarios.Gartebex_Usuarios
    ''' <summary>
    ''' Read from the BD application setting once, when the instance is created, and passed as the
    ''' first argument to every component call.
    ''' </summary>
    Private StrKeyConn As String = ConfigurationSettings.AppSettings.Get("BD")

    ''' <summary>
    ''' Treats the last character as the check digit and recomputes it from the rest with the modulo
    ''' 11 weighting below. Example: "12.345.678-5" is reduced to "123456785", the body 12345678
    ''' yields "5", and the result is True.
    ''' </summary>
    Public Function ValidarRut(ByVal Rut As String) As Boolean
        Dim xnum As String
        Dim x As Integer
        Dim xn As String
        Dim lnLargo, lnLargoPesos As String
        Dim lnacum As Integer
        Dim xRes As String
        Dim lnFactor As Integer
        Dim lcDV As String
        Dim lc_Rut_Num As String
        ' Removing dots and dashes lets formatted and unformatted input follow the same path.
        Rut = Rut.Trim    'quita espacios
        Rut = Rut.Replace("-", "")    'elimina -
        Rut = Rut.Replace(".", "")   'elimina 

        Dim Pesos As String
        If Rut = "0" Or Rut = "" Then : Return (False) : End If

        ' A one-character input leaves an empty body, which IsNumeric rejects at the next step, so
        ' the result is False.
        lc_Rut_Num = Rut.Substring(0, Rut.Length - 1)
        lcDV = Rut.Substring(Rut.Length - 1, 1)

        ' A non-numeric body, or one that is all zeros such as "0001", cannot carry a valid check
        ' digit.
        If IsNumeric(lc_Rut_Num) Then
            If CDbl(lc_Rut_Num) = 0 Then : Return (False) : End If
        Else
            Return (False)
        End If
        ' The weights are consumed from the right, so the body's last digit gets 2, the next 3,
        ' and so on up to 7, then back to 2. A body longer than the 12 weights would index before
        ' the start of Pesos and throw.
        Pesos = "765432765432"
        lnLargo = CStr(lc_Rut_Num.Length)
        lnLargoPesos = CStr(Pesos.Length)
        lnacum = 0
        ' Walks the body from its last digit to its first, pairing each digit with the weight at
        ' the same distance from the end. For 12345678 the products are 16, 21, 24, 25, 24, 21, 4
        ' and 3, giving 138.
        For x = 1 To CInt(lnLargo)
            xnum = lc_Rut_Num.Substring(CDbl(lnLargo) - x, 1)
            xn = Pesos.Substring(CDbl(lnLargoPesos) - x, 1)
            lnacum = lnacum + (CInt(xnum) * CInt(xn))
        Next

        ' 138 Mod 11 = 6, so the factor is 5. A remainder of 0 gives 11, which is written as "0";
        ' a remainder of 1 gives 10, which is written as "K".
        lnFactor = 11 - (lnacum Mod 11)
        Select Case lnFactor
            Case 11
                xRes = "0"
            Case 10
                xRes = "K"
            Case Else
                xRes = CStr(lnFactor)
        End Select

        ' Upper-casing lets a lowercase "k" match the computed "K".
        If lcDV.ToUpper = xRes Then
            Return (True)
        Else
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' Same weighting as ValidarRut, but the whole cleaned input is the body, and the check digit
    ''' is returned rather than compared. Example: "12.345.678" returns "5". Empty, zero or
    ''' non-numeric input returns "".
    ''' </summary>
    Public Function CalculaDVRUT(ByVal Rut As String) As String
        Dim xnum As String
        Dim x As Integer
        Dim xn As String
        Dim lnLargo, lnLargoPesos As String
        Dim lnacum As Integer
        Dim xRes As String
        Dim lnFactor As Integer

        Dim lc_Rut_Num As String
        Rut = Rut.Trim    'quita espacios
        Rut = Rut.Replace("-", "")    'elimina -
        Rut = Rut.Replace(".", "")   'elimina 

        lc_Rut_Num = Rut

        Dim Pesos As String
        If Rut = "0" Or Rut = "" Then : Return ("") : End If

        If IsNumeric(lc_Rut_Num) Then
            If CDbl(lc_Rut_Num) = 0 Then : Return ("") : End If
        Else
            Return ("")
        End If
        Pesos = "765432765432"
        lnLargo = CStr(lc_Rut_Num.Length)
        lnLargoPesos = CStr(Pesos.Length)
        lnacum = 0
        For x = 1 To CInt(lnLargo)
            xnum = lc_Rut_Num.Substring(CDbl(lnLargo) - x, 1)
            xn = Pesos.Substring(CDbl(lnLargoPesos) - x, 1)
            lnacum = lnacum + (CInt(xnum) * CInt(xn))
        Next

        lnFactor = 11 - (lnacum Mod 11)
        Select Case lnFactor
            Case 11
                xRes = "0"
            Case 10
                xRes = "K"
            Case Else
                xRes = CStr(lnFactor)
        End Select
        Return (xRes)
    End Function

    ''' <summary>
    ''' Accepts only ten-character text with two digits at positions 0–1, two at 3–4 and four at
    ''' 6–9, which CDate must also parse. Because CDate follows the current culture, whether
    ''' "31/12/2020" or "12/31/2020" passes depends on that culture's day and month order.
    ''' </summary>
    Public Function ValidarFecha(ByVal Fecha As String) As Boolean
        If Fecha.Length <> 10 Then
            Return (False)
        Else
            ' Each variable exists only inside its Try and is discarded; the blocks exist only to
            ' reject non-numeric day, month and year parts.
            Try : Dim dia As Integer = CInt(Fecha.Substring(0, 2)) : Catch : Return (False) : End Try
            Try : Dim mes As Integer = CInt(Fecha.Substring(3, 2)) : Catch : Return (False) : End Try
            Try : Dim anho As Integer = CInt(Fecha.Substring(6, 4)) : Catch : Return (False) : End Try
            Try : Dim vFecha As Date = CDate(Fecha) : Catch : Return (False) : End Try
            Return (True)
        End If
    End Function

    ''' <summary>
    ''' Looks for a cod_error element anywhere in the DataSet's XML. If it is found, it returns that
    ''' text and fills the ByRef fields from the matching elements. If it is not found, it returns
    ''' "0".
    ''' </summary>
    Public Function RevisaErrores(ByVal DsError As DataSet, ByRef GlsError As String, ByRef SrcError As String, ByRef WsError As String, ByRef MetError As String, ByRef NumError As String) As String
        Dim ele As XmlNode
        Dim XmlError As New XmlDocument
        ' Clearing the outputs first means that, on the "0" path, callers see empty strings rather
        ' than values from an earlier call.
        GlsError = ""
        SrcError = ""
        WsError = ""
        MetError = ""
        NumError = ""
        Try
            XmlError.LoadXml(DsError.GetXml)
            ele = XmlError.SelectSingleNode("//cod_error")
            ' Only the presence of cod_error decides the outcome; each of the other fields is
            ' optional and stays empty when it is absent.
            If Not ele Is Nothing Then
                If Not XmlError.SelectSingleNode("//gls_error") Is Nothing Then
                    GlsError = XmlError.SelectSingleNode("//gls_error").InnerText
                End If

                If Not XmlError.SelectSingleNode("//src_error") Is Nothing Then
                    SrcError = XmlError.SelectSingleNode("//src_error").InnerText
                End If

                If Not XmlError.SelectSingleNode("//ws_error") Is Nothing Then
                    WsError = XmlError.SelectSingleNode("//ws_error").InnerText
                End If

                If Not XmlError.SelectSingleNode("//met_error") Is Nothing Then
                    MetError = XmlError.SelectSingleNode("//met_error").InnerText
                End If

                If Not XmlError.SelectSingleNode("//num_error") Is Nothing Then
                    NumError = XmlError.SelectSingleNode("//num_error").InnerText
                End If

                Return (ele.InnerText)
            Else
                Return ("0")
            End If
        Catch e As Exception
            ' Any failure, including a Nothing DataSet, is turned into a "-2" result that
            ' describes the exception in the same fields.
            GlsError = e.Message
            SrcError = e.Source
            WsError = "Pre_Gartebex_Libreria.dll"
            MetError = "RevisaErrores"
            Return ("-2")
        End Try
    End Function

    ''' <summary>
    ''' Adds a dash before the check digit and a dot every three digits by working on the reversed
    ''' string. Example: "123456785" becomes "12.345.678-5". The last character is always taken as
    ''' the check digit; it is not validated.
    ''' </summary>
    Public Function FormatearRut(ByVal sRut As String)
        Dim sRutCad As String
        Dim sRutAux As String
        Dim iNumSeparador As Integer
        Dim iLargo As Integer
        sRut = sRut.Replace(" ", "")
        sRutAux = ""

        ' Stripping any existing dots and dashes makes the method idempotent: formatting
        ' "12.345.678-5" again yields the same text.
        sRut = DesFormatearRut(sRut)

        iLargo = sRut.Length
        ' Reverses the digits so that grouping can start from the units side.
        While iLargo >= 1
            sRutAux = sRutAux & sRut.Substring(iLargo - 1, 1)
            iLargo = iLargo - 1
        End While

        ' The first reversed character is the check digit. An empty input throws here, because
        ' Substring(0, 1) has nothing to read.
        sRutCad = (sRutAux.Substring(0, 1)) & "-"
        iNumSeparador = 0

        ' The counter inserts a dot before the fourth, seventh, tenth and later digits counted
        ' from the body's right end. For 12345678 the reversed body "87654321" becomes
        ' "876.543.21".
        For iLargo = 2 To sRut.Length
            If iNumSeparador = 3 Then
                sRutCad = sRutCad & "."
                iNumSeparador = 1
            Else
                iNumSeparador = iNumSeparador + 1
            End If
            sRutCad = sRutCad & (sRutAux.Substring(iLargo - 1, 1))
        Next

        ' Reversing back gives the final text. The function's implicit return value starts as
        ' Nothing, which concatenates as an empty string.
        iLargo = sRutCad.Length
        While iLargo >= 1
            FormatearRut = FormatearRut & sRutCad.Substring(iLargo - 1, 1)
            iLargo = iLargo - 1
        End While
    End Function

    ''' <summary>
    ''' Removes spaces, dots and dashes, keeping the check digit attached to the end of the number.
    ''' </summary>
    Public Function DesFormatearRut(ByVal sRut As String) As String
        sRut = sRut.Replace(" ", "")
        sRut = sRut.Replace(".", "")
        sRut = sRut.Replace("-", "")
        DesFormatearRut = sRut
    End Function

    ''' <summary>
    ''' Expects unformatted input such as "123456785" and drops the final check digit; an empty
    ''' string throws.
    ''' </summary>
    Public Function ObtRutParteNum(ByVal rut As String) As String
        Return rut.Substring(0, rut.Length - 1)
    End Function
    '--------------------------------------------------------------
    Public Function ObtRutParteDV(ByVal rut As String) As String
        ' Returns the final character of unformatted input; an empty string throws.
        Return rut.Substring(rut.Length - 1, 1)
    End Function
    '--------------------------------------------------------------
    Public Function FormatearItem(ByVal Valor As String, ByVal TipoFormato As String)
        ' Dispatches to the matching formatter by a case-sensitive TipoFormato. Each formatter
        ' except FormatearRut and FormatearMontoFecha returns the input unchanged when it cannot
        ' parse it.
        Dim MontoDel As String
        MontoDel = Valor.ToString

        '"MONTO","RUT","NUMERO","MONEDA","FECHA"
        Select Case TipoFormato
            Case "MONTO"
                Return FormatearMonto(MontoDel)
            Case "RUT"
                Return FormatearRut(MontoDel)
            Case "NUMERO"
                Return FormatearMontoNumero(MontoDel)
            Case "MONEDA"
                Return FormatearMontoMoneda(MontoDel)
            Case "FECHA"
                Return FormatearMontoFecha(MontoDel)
            Case "HORA"
                Return FormatearMontoHora(MontoDel)
            ' Unknown format names, including differently cased ones such as "monto", leave the
            ' value unformatted.
            Case Else
                Return Valor
        End Select
    End Function

    ''' <summary>
    ''' Late-bound: btnConfigurar must expose an Attributes collection with Add, such as any
    ''' WebControl. Evento is the attribute name, for example "onclick".
    ''' </summary>
    Public Function ConfigurarBoton( _
                ByVal btnConfigurar As Object, _
                ByVal Evento As String, _
                ByVal Atributo As String)

        btnConfigurar.Attributes.Add(Evento, Atributo)

    End Function

    ''' <summary>
    ''' Registers a startup script that focuses the element named Campo in the page's first form.
    ''' NombreCodigo is the registration key, so a repeated key does not add a second script.
    ''' </summary>
    Public Function SetearFoco( _
                ByVal pagina As System.Web.UI.Page, _
                ByVal NombreCodigo As String, _
                ByVal Campo As String)

        pagina.RegisterStartupScript(NombreCodigo, "<script language=javascript> document.forms[0]['" & CodificarTextoScript(Campo) & "'].focus(); </script>")
    End Function

    Private Function CodificarTextoScript(ByVal Texto As String) As String
        If Texto Is Nothing Then Return ""
        Dim sb As New StringBuilder(Texto.Length)
        For Each c As Char In Texto
            If Char.IsLetterOrDigit(c) OrElse c = " "c Then
                sb.Append(c)
            Else
                sb.Append("\u").Append(Convert.ToInt32(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Shows Mensaje in a browser alert once the page loads. Like SetearFoco, it uses NombreCodigo
    ''' as the startup-script key.
    ''' </summary>
    Public Function DespliegaAlert( _
                ByVal pagina As System.Web.UI.Page, _
                ByVal NombreCodigo As String, _
                ByVal Mensaje As String, _
                Optional ByVal ConTimeout As Boolean = True)
        ' Wrapping the alert in setTimeout with a 1 ms delay runs it after the current script
        ' finishes, instead of blocking during page startup.
        If ConTimeout Then
            pagina.RegisterStartupScript(NombreCodigo, "<script language=javascript> setTimeout(function(){alert('" & CodificarTextoScript(Mensaje) & "')},1); </script>")
        Else
            pagina.RegisterStartupScript(NombreCodigo, "<script language=javascript>alert('" & CodificarTextoScript(Mensaje) & "'); </script>")
        End If
    End Function

    ''' <summary>
    ''' Fetches a code table from the TablasCodigos component and binds it to dropLista. The list
    ''' uses cod_glosa for text and cod_codigo for values unless CampoTexto or CampoValor override
    ''' them. Errors are reported through idMsgError and Response by Errores.RevisarErrores. This
    ''' ByRef idMsgError parameter hides the class field of the same name.
    ''' </summary>
    Public Sub ListarCodigos( _
                ByVal Aplicacion As String, _
                ByVal Servicio As String, _
                ByVal Sesion As String, _
                ByVal Response As HttpResponse, _
                ByRef idMsgError As Com_MsgError, _
                ByVal TipoCodigo As String, _
                ByVal dropLista As DropDownList, _
                Optional ByVal Orden As String = "", _
                Optional ByVal Inicio As String = "", _
                Optional ByVal NoVan As String = "", _
                Optional ByVal SoloVan As String = "", _
                Optional ByVal CampoValor As String = "", _
                Optional ByVal CampoTexto As String = "", _
                Optional ByVal lblLista As Label = Nothing)

        Dim DSListarCodigos As New DataSet

        Param.Limpiar()
        Param.Agregar("TipoCodigo", TipoCodigo)
        Param.Agregar("Orden", Orden)
        Param.Agregar("Inicio", Inicio)
        Param.Agregar("NoVan", NoVan)
        Param.Agregar("SoloVan", SoloVan)
        Param.Agregar("SesID", Sesion)

        DSListarCodigos.Clear()

        ' The connection key and the parameters, serialized as a "parametros" XML document, are
        ' everything the component receives.
        DSListarCodigos = ObjTablasCodigos.TablasCodigos(StrKeyConn, Param.GeneraDocXML("parametros"))

        ' The list is bound only when the error check returns 0; otherwise dropLista keeps
        ' whatever items it already had.
        If objErrores.RevisarErrores(DSListarCodigos, idMsgError, Response, Aplicacion, Servicio, True, False, Sesion) = 0 Then

            dropLista.DataSource = DSListarCodigos
            If CampoTexto = "" Then
                dropLista.DataTextField = "cod_glosa"
            Else
                dropLista.DataTextField = CampoTexto
            End If

            If CampoValor = "" Then
                dropLista.DataValueField = "cod_codigo"
            Else
                dropLista.DataValueField = CampoValor
            End If

            dropLista.DataBind()

        End If

        'Control de aparicion de la etiqueta
        If Not lblLista Is Nothing Then
            ' This check runs whether or not the binding happened. A list with exactly one entry
            ' is replaced by the label showing that entry's text.
            If dropLista.Items.Count = 1 Then
                lblLista.Visible = True
                lblLista.Text = dropLista.SelectedItem.Text
                dropLista.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns whole-number text with dots as thousand separators. Example: "1234567" becomes
    ''' "1.234.567" under a culture that groups with commas. The format has no decimal places, so
    ''' "1234.56" becomes "1.235".
    ''' </summary>
    Public Function FormatearMonto(ByVal Monto As String) As String
        Dim MontoConPuntos As String
        Dim numero As Long
        Dim Dif As Decimal
        Try
            ' The literal "0" is returned as it is. Other zero forms, such as "0.00", go through
            ' the format, whose # placeholders print nothing for zero.
            If Monto <> "0" Then
                numero = System.Convert.ToInt64(Math.Round(CDec(Monto), 2))
                Dif = numero - CDec(Monto)
                If Dif = 0 Then : Monto = CStr(Math.Round(CDec(Monto), 0)) : End If
                ' String.Format uses the current culture's group separator. Only commas are turned
                ' into dots, so a culture that already groups with dots yields dots directly.
                MontoConPuntos = String.Format("{0:#,###}", CDec(Monto))
                MontoConPuntos = MontoConPuntos.Replace(",", ".")
                Return (MontoConPuntos)
            Else
                Return (Monto)
            End If
        Catch
            ' Non-numeric text makes CDec throw, and the original text is returned.
            Return (Monto)        'no da error y retorna lo mismo
        End Try

    End Function

    ''' <summary>
    ''' Reformats, in place with FormatearRut, the text of every element named NomParametro anywhere
    ''' in the document. Returns "0", or "-1" on the first failure; elements already rewritten stay
    ''' changed.
    ''' </summary>
    Public Function FormatearRUTXML(ByRef objXML As System.Xml.XmlDataDocument, ByVal NomParametro As String) As String
        Dim xNode As XmlNode
        Try
            ' An XmlDataDocument refuses direct node edits while its DataSet enforces constraints,
            ' so this must come before the loop.
            objXML.DataSet.EnforceConstraints = False
            For Each xNode In objXML.SelectNodes("//" & NomParametro)
                xNode.InnerText = FormatearRut(xNode.InnerText)
            Next
            Return ("0")
        Catch ex As Exception
            Return ("-1")
        End Try

    End Function

    ''' <summary>
    ''' Pads the text of every NomParametro element to Largo characters with the first character of
    ''' Caracter. Text already at or beyond Largo is left as it is, because padding never truncates.
    ''' </summary>
    Public Function FormatoCampoXML(ByRef objXML As System.Xml.XmlDataDocument, ByVal NomParametro As String, ByVal Largo As Integer, ByVal Caracter As String, ByVal Alineado As String) As String
        Dim xNode As XmlNode
        Dim strIn As String
        Try
            objXML.DataSet.EnforceConstraints = False
            For Each xNode In objXML.SelectNodes("//" & NomParametro)
                strIn = xNode.InnerText
                ' "D" right-aligns by padding on the left and "I" left-aligns by padding on the
                ' right. Example: "42" with Largo 5, "0" and "D" becomes "00042". Any other code
                ' leaves the text unchanged.
                Select Case Alineado
                    Case "D"
                        xNode.InnerText = strIn.PadLeft(Largo, CChar(Caracter))
                    Case "I"
                        xNode.InnerText = strIn.PadRight(Largo, CChar(Caracter))
                    Case Else
                        xNode.InnerText = strIn
                End Select
            Next
            Return ("0")
        Catch ex As Exception
            Return ("-1")
        End Try

    End Function

    ''' <summary>
    ''' Returns the text of the first NomParametro element found at any depth in the DataSet's XML:
    ''' "" when there is none, and "-1" when loading or the XPath fails. A stored value of "-1"
    ''' looks the same as a failure.
    ''' </summary>
    Public Function GetParametroXMLDs(ByVal MyDataSet As DataSet, ByVal NomParametro As String) As String
        Dim xNode As XmlNode
        Dim XmlDoc As New XmlDocument
        Try
            XmlDoc.LoadXml(MyDataSet.GetXml)
            xNode = XmlDoc.SelectSingleNode("//" & NomParametro)
            If Not xNode Is Nothing Then
                Return (xNode.InnerText)
            Else
                Return ("")
            End If
        Catch e As Exception
            Return ("-1")
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as GetParametroXMLDs, but on an XML string; malformed XML returns "-1".
    ''' </summary>
    Public Function GetParametroXMLString(ByVal MyString As String, ByVal NomParametro As String) As String
        Dim xNode As XmlNode
        Dim XmlDoc As New XmlDocument
        Try
            XmlDoc.LoadXml(MyString)
            xNode = XmlDoc.SelectSingleNode("//" & NomParametro)
            If Not xNode Is Nothing Then
                Return (xNode.InnerText)
            Else
                Return ("")
            End If
        Catch e As Exception
            Return ("-1")
        End Try
    End Function
    ''' <summary>
    ''' Finds the usuario1 row whose ctxID equals NomVariable and returns its ctx_valor. Missing
    ''' rows, a missing ctx_valor and any failure all return "".
    ''' </summary>
    Public Function RecuperarVariableSesion(ByVal MyDataSet As DataSet, ByVal NomVariable As String) As String
        Dim xNode As XmlNode
        Dim XmlDoc As New XmlDocument
        Try
            XmlDoc.LoadXml(MyDataSet.GetXml)
            ' NomVariable is placed inside a single-quoted XPath literal. A name containing an
            ' apostrophe makes the expression invalid, and the catch then returns "".
            xNode = XmlDoc.SelectSingleNode("//usuario1[ctxID = '" & NomVariable & "']")
            If Not xNode Is Nothing Then
                Return (xNode.SelectSingleNode("ctx_valor").InnerText)
            Else
                Return ("")
            End If
        Catch e As Exception
            Return ("")
        End Try
    End Function
    ''' <summary>
    ''' Asks the session component to clear the context entry Nombre for session sesID and returns
    ''' its DataSet. On failure it returns a locally built error DataSet.
    ''' </summary>
    Public Function LimpiarContextoSesion(ByVal sesID As String, ByVal Nombre As String) As DataSet
        Try
            Param.Limpiar()
            Param.Agregar("sesID", sesID)
            Param.Agregar("param", Nombre)

            Return ObjSesion.LimpiarContextoSesion(StrKeyConn, Param.GeneraDocXML("parametros"))
        Catch ex As Exception
            ' Builds the same "-2" error DataSet as ComponeMensajeError(ex, ...), with this
            ' method's name as met_error.
            Param.Limpiar()
            Param.Agregar("cod_error", "-2")
            Param.Agregar("gls_error", ex.Message)
            Param.Agregar("src_error", ex.Source)
            Param.Agregar("tgt_error", ex.TargetSite.Name)
            Param.Agregar("ws_error", "Com_Libreria")
            Param.Agregar("met_error", "LimpiarContextoSesion")
            Dim XmlStr As String = Param.GeneraXML("error").InnerXml
            Dim SReader As New System.IO.StringReader(XmlStr)
            Dim MyDs As New DataSet
            MyDs.ReadXml(SReader)
            Return (MyDs)
        End Try
    End Function
    ''' <summary>
    ''' Like RecuperarVariableSesion, but it reads usuario2 rows keyed by parID and returns
    ''' par_valor.
    ''' </summary>
    Public Function RecuperarParametro(ByVal MyDataSet As DataSet, ByVal NomParametro As String) As String
        Dim xNode As XmlNode
        Dim XmlDoc As New XmlDocument
        Try
            XmlDoc.LoadXml(MyDataSet.GetXml)
            xNode = XmlDoc.SelectSingleNode("//usuario2[parID = '" & NomParametro & "']")
            If Not xNode Is Nothing Then
                Return (xNode.SelectSingleNode("par_valor").InnerText)
            Else
                Return ("")
            End If
        Catch e As Exception
            Return ("")
        End Try
    End Function

    ''' <summary>
    ''' True when the DataSet's XML contains at least one usuario1 element, which
    ''' RecuperarVariableSesion needs in order to find anything. False on absence or on any failure.
    ''' </summary>
    Public Function VerificaContexto(ByVal MyDataSet As DataSet) As Boolean
        Dim xNode As XmlNode
        Dim XmlDoc As New XmlDocument
        Try
            XmlDoc.LoadXml(MyDataSet.GetXml)
            xNode = XmlDoc.SelectSingleNode("//usuario1")
            If Not xNode Is Nothing Then
                Return (True)
            Else
                Return (False)
            End If
        Catch e As Exception
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Replaces the numeric text of every NomParametro element with its base-36 form from Dec2Any.
    ''' Text that is not a whole number fails the implicit conversion to Long and returns "-1".
    ''' </summary>
    Public Function ConstruirTraking(ByRef objXML As System.Xml.XmlDataDocument, ByVal NomParametro As String) As String
        Dim xNode As XmlNode
        Try
            objXML.DataSet.EnforceConstraints = False
            For Each xNode In objXML.SelectNodes("//" & NomParametro)
                xNode.InnerText = Dec2Any(xNode.InnerText, 36)
            Next
            Return ("0")
        Catch ex As Exception
            Return ("-1")
        End Try

    End Function
    ''' <summary>
    ''' Converts a non-negative number to digits 0–9 and A–Z in the given base by repeated division.
    ''' Example: 255 in base 16 gives remainders 15 and 15, so "FF"; 1295 in base 36 gives "ZZ".
    ''' </summary>
    Public Function Dec2Any(ByVal number As Long, ByVal [base] As Short) As String
        Dim remainder As Integer
        Dim strb As New StringBuilder
        If number < 0 Then
            Throw New ArgumentException( _
                    "The value to be converted must be positive")
        ElseIf [base] < 2 Or [base] > 36 Then
            Throw New ArgumentException( _
                    "Base must be in range 2-36")
        End If

        ' Zero never enters the loop, so Dec2Any(0, b) returns "" rather than "0".
        While number <> 0
            remainder = CInt(number Mod [base])
            strb.Insert(0, _
                    "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ" _
                        .Chars(remainder))
            number \= [base]
        End While

        Return strb.ToString()
    End Function
    ''' <summary>
    ''' Inverse of Dec2Any: the text is upper-cased, so "ff" in base 16 gives 255. An empty string
    ''' gives 0.
    ''' </summary>
    Public Function Any2Dec(ByVal otherBaseNumber As String, _
            ByVal [base] As Integer) As Long

        Dim returnValue As Long
        If [base] < 2 Or [base] > 36 Then
            Throw New ArgumentException( _
                "Base must be in range 2-36")
        End If

        ' Only the first [base] symbols are allowed. In base 16 that is "0" through "F", so a "G"
        ' raises "Invalid character".
        Dim allSymbols As String = _
            "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ" _
                .Substring(0, [base])

        For Each c As Char In otherBaseNumber.ToUpper()
            Dim thisSymbolsValue As Long = allSymbols.IndexOf(c)
            If thisSymbolsValue < 0 Then
                Throw New ArgumentException( _
                    "Invalid character")
            End If
            ' Horner's rule: for "FF" the value goes 0 → 15 → 15 × 16 + 15 = 255.
            returnValue = returnValue * [base] + thisSymbolsValue
        Next
        Return returnValue
    End Function


    ''' <summary>
    ''' Returns the lowercase event attribute name for _EventType; a value outside the enum falls
    ''' through and yields Nothing.
    ''' </summary>
    Private Function GetEvent(ByVal _EventType As EventType) As String

        Select Case _EventType

            Case EventType.OnAbort
                Return ("onabort")
            Case EventType.OnBlur
                Return ("onblur")
            Case EventType.OnChange
                Return ("onchange")
            Case EventType.OnClick
                Return ("onclick")
            Case EventType.OnError
                Return ("onerror")
            Case EventType.OnFocus
                Return ("onfocus")
            Case EventType.OnLoad
                Return ("onload")
            Case EventType.OnMouseOut
                Return ("onmouseout")
            Case EventType.OnMouseOver
                Return ("onmouseover")
            Case EventType.OnReset
                Return ("onreset")
            Case EventType.OnSelect
                Return ("onselect")
            Case EventType.OnSubmit
                Return ("onsubmit")
            Case EventType.OnUnload
                Return ("onunload")

        End Select

    End Function
    ''' <summary>
    ''' Registers, once per page under the key DisableSubmitv10, a client script that defines the
    ''' global submitcount counter and the functions disableSubmit and checkSubmit, which
    ''' AttachDisableSubmit's attributes call.
    ''' </summary>
    Private Sub InsertCodeForDisableSubmit(ByVal Page As System.Web.UI.Page)
        Try
            If Not Page.IsClientScriptBlockRegistered("DisableSubmitv10") Then
                Dim scriptBuilder As StringBuilder = New StringBuilder()
                scriptBuilder.Append("<script language=""javascript"">" & ControlChars.CrLf)
                scriptBuilder.Append(ControlChars.Tab + "<!--" & ControlChars.CrLf)
                ' The counter lives in the page's global scope, so every button wired on one page
                ' shares it and it resets only when the page reloads.
                scriptBuilder.Append("var submitcount=0;" & ControlChars.CrLf)
                scriptBuilder.Append(ControlChars.Tab + ControlChars.Tab + "function disableSubmit(causesValidation,alertMessage,showAlertPopUp)" & ControlChars.CrLf)
                scriptBuilder.Append(ControlChars.Tab + ControlChars.Tab + "{ " & ControlChars.CrLf)
                ' Client validation runs only when the page has Page_ClientValidate and the button
                ' asked for validation. A failed validation returns true without touching the
                ' counter, so a later click after the user corrects the fields is still treated as
                ' the first.
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "if ((typeof(Page_ClientValidate)=='function') && (causesValidation))" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "{" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "if(Page_ClientValidate()==true)" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "{" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "return checkSubmit(alertMessage, showAlertPopUp);" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "}" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "else" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "{" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "return true;" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "}" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "}" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "else" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "{" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "return checkSubmit(alertMessage,showAlertPopUp);" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "}" & ControlChars.CrLf)
                scriptBuilder.Append(ControlChars.Tab + ControlChars.Tab + "}" & ControlChars.CrLf)
                scriptBuilder.Append(ControlChars.Tab + ControlChars.Tab + "function checkSubmit(alertMessage,showAlertPopUp)" & ControlChars.CrLf)
                scriptBuilder.Append(ControlChars.Tab + ControlChars.Tab + "{" & ControlChars.CrLf)
                ' The first call counts and allows the submit; every later call returns false,
                ' cancelling the event.
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "if (submitcount==0)" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "{" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "submitcount++; return true;" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "}" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "else" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "{" & ControlChars.CrLf)
                ' The flag arrives as the text of a .NET Boolean, so only the exact string 'True'
                ' shows the alert.
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "if (showAlertPopUp=='True')" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "{" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "alert(alertMessage); return false;" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "}" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "else" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "{" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "return false;" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "}" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + ControlChars.Tab + "}" & ControlChars.CrLf)
                scriptBuilder.Append("" & ControlChars.Tab + ControlChars.Tab + "}" & ControlChars.CrLf)
                scriptBuilder.Append("//-->" & ControlChars.CrLf)
                scriptBuilder.Append("</script>" & ControlChars.CrLf)

                Page.RegisterClientScriptBlock("DisableSubmitv10", scriptBuilder.ToString)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Sub AttachDisableSubmit( _
                ByVal Page As System.Web.UI.Page, _
                ByVal Button As System.Web.UI.WebControls.Button, _
                ByVal _EventType As EventType, _
                Optional ByVal alertMessage As String = "This form has already been submitted.", _
                Optional ByVal showAlertPopUp As Boolean = True)
        Try
            ' The script block must exist before the attribute is useful; the registration key
            ' keeps repeated calls from adding it twice.
            InsertCodeForDisableSubmit(Page)
            Dim _event As String = GetEvent(_EventType)
            Dim causesValidation As String

            If Button.CausesValidation = True Then
                causesValidation = "true"
            Else
                causesValidation = "false"
            End If
            Button.Attributes.Add(_event, "javascript:return disableSubmit(" & causesValidation & ",'" & CodificarTextoScript(alertMessage) & "', '" & showAlertPopUp.ToString & "');")

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Stores valor under the context name Nombre for session sesID, using the same ctxID and
    ''' ctx_valor names that RecuperarVariableSesion reads from usuario1 rows. On failure it returns
    ''' a "-2" error DataSet from ComponeMensajeError.
    ''' </summary>
    Public Function AgregaDatosSession(ByVal sesID As String, ByVal Nombre As String, ByVal valor As String)
        Try
            Param.Limpiar()
            Param.Agregar("sesID", sesID)
            Param.Agregar("ctxID", Nombre)
            Param.Agregar("ctx_valor", valor)

            Return ObjSesion.ActualizarDatosSesion(StrKeyConn, Param.GeneraDocXML("parametros"))
        Catch ex As Exception
            Return (ComponeMensajeError(ex, "Com_Libreria", "AgregaDatosSesion"))
        End Try

    End Function

    ''' <summary>
    ''' Turns an exception into a DataSet with cod_error "-2" and the fields RevisaErrores reads.
    ''' TargetSite is read directly, so pass an exception that was actually thrown.
    ''' </summary>
    Public Function ComponeMensajeError(ByVal ex As Exception, ByVal ws_error As String, ByVal met_error As String) As DataSet
        Param.Limpiar()
        Param.Agregar("cod_error", "-2")
        Param.Agregar("gls_error", ex.Message)
        Param.Agregar("src_error", ex.Source)
        Param.Agregar("tgt_error", ex.TargetSite.Name)
        Param.Agregar("ws_error", ws_error)
        Param.Agregar("met_error", met_error)
        ' The fields are written as XML by Param and read back through a StringReader, so the
        ' DataSet's tables come from that XML.
        Dim XmlStr As String = Param.GeneraXML("error").InnerXml
        Dim SReader As New System.IO.StringReader(XmlStr)
        Dim MyDs As New DataSet
        MyDs.ReadXml(SReader)
        Return (MyDs)
    End Function

    ''' <summary>
    ''' Same DataSet shape built from explicit strings; cod_error defaults to "-2", but callers may
    ''' pass other codes.
    ''' </summary>
    Public Function ComponeMensajeError(ByVal gls_error As String, ByVal src_error As String, ByVal tgt_error As String, ByVal ws_error As String, ByVal met_error As String, Optional ByVal cod_error As String = "-2") As DataSet
        Param.Limpiar()
        Param.Agregar("cod_error", cod_error)
        Param.Agregar("gls_error", gls_error)
        Param.Agregar("src_error", src_error)
        Param.Agregar("tgt_error", tgt_error)
        Param.Agregar("ws_error", ws_error)
        Param.Agregar("met_error", met_error)
        Dim XmlStr As String = Param.GeneraXML("error").InnerXml
        Dim SReader As New System.IO.StringReader(XmlStr)
        Dim MyDs As New DataSet
        MyDs.ReadXml(SReader)
        Return (MyDs)
    End Function

    ''' <summary>
    ''' Appends an empty element named NomElemento under the first node matched by the NomPadre
    ''' XPath; when nothing matches, AppendChild is called on Nothing and throws.
    ''' </summary>
    Public Sub AgregaElementoSinTexto(ByRef XmlDatos As XmlDocument, ByVal NomPadre As String, ByVal NomElemento As String)
        Dim NewElement As XmlNode
        Dim xNode As XmlNode
        xNode = XmlDatos.SelectSingleNode(NomPadre)
        NewElement = XmlDatos.CreateNode(XmlNodeType.Element, NomElemento, "")
        xNode.AppendChild(NewElement)
    End Sub

    ''' <summary>
    ''' Like AgregaElementoSinTexto, but sets InnerText, which stores Texto as text so markup
    ''' characters in it are escaped rather than parsed.
    ''' </summary>
    Public Sub AgregaElementoConTexto(ByRef XmlDatos As XmlDocument, ByVal NomPadre As String, ByVal NomElemento As String, ByVal Texto As String)
        Dim NewElement As XmlNode
        Dim xNode As XmlNode
        xNode = XmlDatos.SelectSingleNode(NomPadre)
        NewElement = XmlDatos.CreateNode(XmlNodeType.Element, NomElemento, "")
        NewElement.InnerText = Texto
        xNode.AppendChild(NewElement)
    End Sub

    ''' <summary>
    ''' Wraps Contenido in a CDATA section, so it is written without escaping; the parent must
    ''' match, as in AgregaElementoSinTexto.
    ''' </summary>
    Public Sub AgregaElementoCDATA(ByRef XmlDatos As XmlDocument, ByVal NomPadre As String, ByVal NomElemento As String, ByVal Contenido As String)
        Dim NewElement As XmlNode
        Dim xNode As XmlNode

        xNode = XmlDatos.SelectSingleNode(NomPadre)
        NewElement = XmlDatos.CreateNode(XmlNodeType.Element, NomElemento, "")

        Dim CData As XmlCDataSection = XmlDatos.CreateCDataSection(Contenido)
        NewElement.AppendChild(CData)
        xNode.AppendChild(NewElement)
    End Sub

    ''' <summary>
    ''' Copies every node selected by FiltroHijo in XMLHijo into a new NewNodoPadre element, then
    ''' appends that element under the first FiltroPadre match. FiltroHijo must select elements
    ''' only, because each match is cast to XmlElement.
    ''' </summary>
    Public Sub AgregaArbolXML(ByRef XmlDatos As XmlDocument, _
                ByVal FiltroPadre As String, _
                ByVal XMLHijo As XmlDocument, _
                ByVal FiltroHijo As String, _
                ByVal NewNodoPadre As String)
        Dim xNode, eleCopia As XmlElement
        Dim eleHijo, newEle As XmlElement
        xNode = CType(XmlDatos.SelectSingleNode(FiltroPadre), XmlElement)
        newEle = XmlDatos.CreateElement(NewNodoPadre)

        For Each eleHijo In XMLHijo.SelectNodes(FiltroHijo)
            ' Nodes from another document cannot be appended directly; ImportNode with deep = True
            ' makes owned copies, including their subtrees.
            eleCopia = CType(XmlDatos.ImportNode(eleHijo, True), XmlElement)
            newEle.AppendChild(eleCopia)
        Next

        ' The wrapper is appended even when FiltroHijo matched nothing, leaving an empty
        ' NewNodoPadre.
        xNode.AppendChild(newEle)
    End Sub

    ''' <summary>
    ''' Discards any previous content and leaves a document whose only node is an empty TagRaiz
    ''' element; TagRaiz must be a valid XML name.
    ''' </summary>
    Public Sub CreaRootXML(ByRef XmlDatos As XmlDocument, ByVal TagRaiz As String)
        XmlDatos.LoadXml("<" & TagRaiz & "/>")
    End Sub
    ''' <summary>
    ''' Formats with the "N" pattern of es-CO: two decimals and that culture's separators. Example:
    ''' "1234567.891" becomes "1.234.567,89".
    ''' </summary>
    Public Function FormatearMontoNumero(ByVal Monto As String) As String
        Dim NbolAux As Double
        Dim culture As CultureInfo
        Dim numberFormat As NumberFormatInfo
        Try
            ' Val reads a leading number with "." as the decimal point and stops at the first
            ' character it cannot use. "1.234,5" therefore reads as 1.234, and non-numeric text
            ' gives 0 instead of failing.
            NbolAux = Val(Monto)
            culture = New CultureInfo("es-CO", False)
            numberFormat = culture.NumberFormat
            Monto = NbolAux.ToString("N", numberFormat)
            Return Monto
        Catch
            Return (Monto)
        End Try

    End Function

    ''' <summary>
    ''' Unlike FormatearMontoNumero, it parses with CDec under the current culture, so unparseable
    ''' text is returned unchanged; parsed values get the es-CO currency pattern.
    ''' </summary>
    Public Function FormatearMontoMoneda(ByVal Monto As String) As String
        Dim NbolAux As Decimal
        Dim Cultr As CultureInfo
        Dim numbfor As NumberFormatInfo
        Try
            NbolAux = CDec(Monto)
            Cultr = New CultureInfo("es-CO", False)
            numbfor = Cultr.NumberFormat
            Monto = NbolAux.ToString("C", numbfor)
            Return Monto
        Catch
            Return (Monto)
        End Try
    End Function

    ''' <summary>
    ''' Rearranges yyyyMMdd text into dd/MM/yyyy; "20020102" becomes "02/01/2002". Shorter input
    ''' yields shorter pieces instead of failing.
    ''' </summary>
    Public Function FormatearMontoFecha(ByVal Monto As String) As String
        Dim caracterdeseparacion As String = "/"
        Try
            Return Mid(Monto, 7, 2) & caracterdeseparacion & Mid(Monto, 5, 2) & caracterdeseparacion & Mid(Monto, 1, 4)
        Catch
            Return (Monto)
        End Try

    End Function

    ''' <summary>
    ''' Uses ':' as a literal between digit pairs: 143005 becomes "14:30:05", but 93005 becomes
    ''' "9:30:05", because # drops leading zeros.
    ''' </summary>
    Public Function FormatearMontoHora(ByVal Monto As String) As String
        Dim NbolAux As Double
        Try
            NbolAux = Val(Monto)
            Monto = String.Format("{0:##:##:##}", NbolAux)
            Return Monto
        Catch
            Return (Monto)
        End Try

    End Function
    ''' <summary>
    ''' Parses each NomParametro element's text as a decimal with "." as the separator, then
    ''' rewrites it with the chosen formatter. Returns "0", or "-1" on the first failure; nodes
    ''' already rewritten stay changed.
    ''' </summary>
    Public Function FormatearMontoXML(ByRef objXML As System.Xml.XmlDataDocument, ByVal NomParametro As String, Optional ByVal TipoFormato As String = "MONEDA") As String
        Dim xNode As XmlNode
        Dim Monto As Decimal
        Dim Cultr As CultureInfo
        Dim numbfor As NumberFormatInfo
        Cultr = New CultureInfo("en-us", False)
        numbfor = Cultr.NumberFormat
        objXML.DataSet.EnforceConstraints = False
        Try
            For Each xNode In objXML.SelectNodes("//" & NomParametro)
                ' Parsing happens before the format is chosen, so a non-numeric node fails even
                ' for NUMEXCEL and FECHA. The parsed Decimal is passed to the string formatters as
                ' current-culture text.
                Monto = System.Convert.ToDecimal(xNode.InnerText, numbfor)
                Select Case TipoFormato
                    Case "MONTO"
                        xNode.InnerText = FormatearMonto(Monto)
                    Case "RUT"
                        xNode.InnerText = FormatearRut(Monto)
                    Case "NUMERO"
                        xNode.InnerText = FormatearMontoNumero(Monto)
                    Case "MONEDA"
                        xNode.InnerText = FormatearMontoMoneda(Monto)
                    Case "FECHA"
                        xNode.InnerText = FormatearMontoFecha(Monto)
                    Case "HORA"
                        xNode.InnerText = FormatearMontoHora(Monto)
                    ' NUMEXCEL works on the original text, not on the parsed value.
                    Case "NUMEXCEL"
                        xNode.InnerText = FormatearNumeroExcel(xNode.InnerText)
                    Case Else
                        xNode.InnerText = FormatearMontoMoneda(Monto)
                End Select
            Next
            Return ("0")
        Catch ex As Exception
            Return ("-1")
        End Try

    End Function

    ''' <summary>
    ''' Like FormatearMontoXML, but for a plain XmlDocument, with no parse step. Each formatter
    ''' receives the raw text, so unparseable values mostly come back unchanged rather than
    ''' aborting. Empty text for "RUT" still throws and returns "-1".
    ''' </summary>
    Public Function FormatearMontoDocXML(ByRef objXML As System.Xml.XmlDocument, ByVal NomParametro As String, Optional ByVal TipoFormato As String = "MONEDA") As String
        Dim xNode As XmlNode
        Try
            For Each xNode In objXML.SelectNodes("//" & NomParametro)
                Select Case TipoFormato
                    Case "MONTO"
                        xNode.InnerText = FormatearMonto(xNode.InnerText)
                    Case "RUT"
                        xNode.InnerText = FormatearRut(xNode.InnerText)
                    Case "NUMERO"
                        xNode.InnerText = FormatearMontoNumero(xNode.InnerText)
                    Case "MONEDA"
                        xNode.InnerText = FormatearMontoMoneda(xNode.InnerText)
                    Case "FECHA"
                        xNode.InnerText = FormatearMontoFecha(xNode.InnerText)
                    Case "HORA"
                        xNode.InnerText = FormatearMontoHora(xNode.InnerText)
                    Case "NUMEXCEL"
                        xNode.InnerText = FormatearNumeroExcel(xNode.InnerText)
                    Case Else
                        xNode.InnerText = FormatearMontoMoneda(xNode.InnerText)
                End Select
            Next
            Return ("0")
        Catch ex As Exception
            Return ("-1")
        End Try
    End Function

    ' Formatea fechas de documentos completos 20020102 --> 02/01/2002 
    Public Function FormatearFechaDocXML(ByRef objXML As System.Xml.XmlDocument, ByVal NomParametro As String, ByVal caracterdeseparacion As String) As String
        Dim xNode As XmlNode
        Dim Fechaini As String
        Try
            For Each xNode In objXML.SelectNodes("//" & NomParametro)
                Fechaini = xNode.InnerText.ToString()
                ' Empty text and all-zero dates such as "00000000" become empty. Non-numeric text
                ' makes CDbl throw, which stops the loop with "-1". Example: "20020102" with "-"
                ' becomes "02-01-2002".
                If Trim(Fechaini) = "" OrElse CDbl(Fechaini) = 0 Then
                    xNode.InnerText = ""
                Else
                    xNode.InnerText = Mid(Fechaini, 7, 2) & caracterdeseparacion & Mid(Fechaini, 5, 2) & caracterdeseparacion & Mid(Fechaini, 1, 4)
                End If
            Next
            Return ("0")
        Catch ex As Exception
            Return ("-1")
        End Try
    End Function

    ' Formatea Fecha XML a un separador determinado.
    Public Function FormatearFechaXML(ByRef objXML As System.Xml.XmlDataDocument, ByVal NomParametro As String, ByVal caracterdeseparacion As String) As String
        Dim xNode As XmlNode
        Dim Fechaini As String

        Try
            ' Same conversion as FormatearFechaDocXML, but the document is an XmlDataDocument, so
            ' constraints must be relaxed before nodes can be edited.
            objXML.DataSet.EnforceConstraints = False
            For Each xNode In objXML.SelectNodes("//" & NomParametro)
                Fechaini = xNode.InnerText.ToString()
                If Trim(Fechaini) = "" OrElse CDbl(Fechaini) = 0 Then
                    xNode.InnerText = ""
                Else
                    xNode.InnerText = Mid(Fechaini, 7, 2) & caracterdeseparacion & Mid(Fechaini, 5, 2) & caracterdeseparacion & Mid(Fechaini, 1, 4)
                End If
            Next
            Return ("0")
        Catch ex As Exception
            Return ("-1")
        End Try

    End Function
    ''' <summary>
    ''' Drops "$" and parses with es-CO separators, where "." groups and "," marks decimals:
    ''' "$1.234,50" gives 1234.50. Text that cannot be parsed returns 0.
    ''' </summary>
    Public Function LimpiaFormato(ByVal Valor As String) As Decimal
        Dim NbolAux As Decimal
        Valor = Valor.Replace("$", "")
        Try
            Dim Cultr As CultureInfo
            Dim numbfor As NumberFormatInfo
            Cultr = New CultureInfo("es-CO", False)
            numbfor = Cultr.NumberFormat
            NbolAux = System.Convert.ToDecimal(Valor, numbfor)

            Return NbolAux
        Catch
            Return NbolAux
        End Try

    End Function
    ''' <summary>
    ''' Replaces every "." with the current culture's currency decimal separator; under a
    ''' comma-decimal culture "1234.5" becomes "1234,5". A Nothing value makes Replace throw, and
    ''' "0" is returned.
    ''' </summary>
    Public Function FormatearNumeroExcel(ByVal Valor As String) As String
        Try
            Dim SeparadorDecimal As String
            SeparadorDecimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
            Valor = Valor.Replace(".", SeparadorDecimal)
            Return Valor
        Catch
            Return ("0")
        End Try
    End Function
End Class
