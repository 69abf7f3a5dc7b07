' Shared helpers for ASP.NET pages. They check and format RUT numbers, format amounts and
' currencies in strings or across XML nodes, and convert between number bases. They also register
' client scripts for alerts, focus and a double-submit guard. Dropdown loaders build an XML
' parameter set in the shared Param field and call a data object with the StrKeyConn connection
' key. They pass the returned DataSet to objErrores.RevisarErrores and bind only when it returns
' 0. ComponeMensajeError builds the cod_error/gls_error DataSet that RevisaErrores reads back, so
' both must agree on those column names.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Globalization.DateTimeFormatInfo
Imports System.Xml
Imports System.IO
Imports System.Management
Imports BRARETIX.SBGartebexUsuarios
Imports BRARETIX.SolraRen
Imports BRARETIX.SBGartebexReglas

Public Class Libreria

    ''' <summary>
    ''' One parameter builder shared by most methods of this instance. Each use starts with Limpiar
    ''' so entries left by an earlier call are not sent again. Calls on the same instance must not
    ''' overlap.
    ''' </summary>
    Dim Param As New Parametros
    ''' <summary>
    ''' Connection key read from the "BD" app setting when the instance is built. It is handed
    ''' unchanged to every data-object call below.
    ''' </summary>
    Dim StrKeyConn As String = System.Configuration.ConfigurationSettings.AppSettings.Get("BD")
    Dim ObjSesion As New GartebexUsuarios
    ''' <summary>
    ''' Shared by ListarServiciosXConvenio, ListarDocumentosXConvenio and ListarCodigos. The other
    ''' list loaders create their own table objects.
    ''' </summary>
    Dim ObjTablasCodigos As New Gartebex_TablasCodigos()
    ''' <summary>
    ''' Its RevisarErrores result decides whether a loader binds its dropdown; only 0 lets binding
    ''' go ahead.
    ''' </summary>
    Dim objErrores As New Errores
    ''' <summary>
    ''' Client-side events a button handler can be attached to. GetEvent turns each one into its
    ''' lowercase HTML attribute name.
    ''' </summary>
    Public Enum EventType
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
    ''' Accepts a RUT with or without dots and hyphen and treats the last character as the check
    ''' digit. It returns False for empty input, "0", a non-numeric body or a zero body, and
    ''' otherwise compares the digit with the modulus-11 result.
    ''' </summary>
    Public Function ValidarRut(ByVal Rut As String) As Boolean
        Dim d As Integer
        Dim DigNum, N, s As String
        Dim Aux As String
        Dim LargoSerie, NumTotal As String
        Dim D3, N4, V As String
        Dim D4, Posicion, Total, Producto, i, j As Integer
        Dim LargoRut As String
        Dim Serie As String
        Dim DigVer As String
        Dim Digito As String = ""

        'encontrar el rut
        Rut = Rut.Trim
        'quitando guiones y puntos
        Rut = Rut.Replace("-", "")
        Rut = Rut.Replace(".", "")
        Dim RutNum As String
        If Rut.Length > 0 Then
            ' The body is every character except the last. An input of "5" gives an empty body,
            ' which fails IsNumeric below.
            RutNum = Rut.Substring(0, Rut.Length - 1)
        Else
            RutNum = ""
        End If

        Dim DigSerie As String
        Dim NumDigVer As Integer

        If Rut = "0" Or Rut = "" Then
            Return False

        Else
            If IsNumeric(RutNum) Then
                ' The string is compared as a number, so a body such as "000" is also rejected.
                If RutNum = 0 Then
                    Return False
                End If
            Else
                Return False

            End If
            Digito = Rut.Substring(Rut.Length - 1, 1)

            ' The weights are read from the right end of the series, giving 2,3,4,5,6,7,2,3,...
            ' from the rightmost digit of the body. For 12345678 the products are
            ' 16+21+24+25+24+21+4+3 = 138, and 138 Mod 11 = 6, so the check digit is 11-6 = 5. A
            ' body longer than the series has no weight to pair with its extra digits.
            Serie = "765432765432"
            LargoRut = CStr(RutNum.Length) 'longitud del num del campo
            LargoSerie = CStr(Serie.Length) 'longitud de la serie
            Total = 0
            For Posicion = 1 To LargoRut
                DigNum = RutNum.Substring(LargoRut - Posicion, 1) 'valor del campo
                DigSerie = Serie.Substring(LargoSerie - Posicion, 1) 'valor del campo serie
                Total = Total + CInt(DigNum) * CInt(DigSerie) 'Producto de las acumulacion
            Next
            ' NumDigVer ranges from 1 to 11. 11 maps to "0" and 10 to "K", the only letter a check
            ' digit can take.
            NumDigVer = 11 - (Total Mod 11)
            Select Case NumDigVer
                Case 11
                    DigVer = "0"
                Case 10
                    DigVer = "K"
                Case Else
                    DigVer = CStr(NumDigVer)
            End Select
            ' Upper-casing lets a lowercase "k" match the "K" produced for a result of 10.
            If Digito.ToUpper = DigVer Then 'checkeo digito ingresado por el sistema
                Return True
            Else
                Return False
            End If

        End If

    End Function

    ''' <summary>
    ''' Treats the whole cleaned input as the RUT body, with no check digit, and returns the digit
    ''' it should carry. For "12.345.678" it returns "5". It returns an empty string for the same
    ''' rejected inputs as ValidarRut, whose weighting loop it repeats; keep the two in step.
    ''' </summary>
    Public Function CalculaDVRUT(ByVal Rut As String) As String
        Dim d As Integer
        Dim DigNum, N, s As String
        Dim Aux As String
        Dim LargoSerie, NumTotal As String
        Dim D3, N4, V As String
        Dim D4, Posicion, Total, Producto, i, j As Integer
        Dim LargoRut As String
        Dim Serie As String
        Dim DigVer As String
        Dim Rut2 As String
        Rut2 = Rut


        'encontrar el rut
        Rut = Rut.Trim
        'quitando guiones y puntos
        Rut = Rut.Replace("-", "")
        Rut = Rut.Replace(".", "")
        Dim RutNum As String
        RutNum = Rut
        Dim Digito As String
        Dim DigSerie As String
        Dim NumDigVer As Integer

        If Rut = "0" Or Rut = "" Then
            Return ""

        Else
            If IsNumeric(RutNum) Then
                If RutNum = 0 Then
                    Return ""
                End If
            Else
                Return ""

            End If
            Serie = "765432765432"
            LargoRut = CStr(RutNum.Length) 'longitud del num del campo
            LargoSerie = CStr(Serie.Length) 'longitud de la serie
            Total = 0
            For Posicion = 1 To LargoRut
                DigNum = RutNum.Substring(LargoRut - Posicion, 1) 'valor del campo
                DigSerie = Serie.Substring(LargoSerie - Posicion, 1) 'valor del campo serie
                Total = Total + CInt(DigNum) * CInt(DigSerie) 'Producto de las acumulacion
            Next
            NumDigVer = 11 - (Total Mod 11)
            Select Case NumDigVer
                Case 11
                    DigVer = "0"
                Case 10
                    DigVer = "K"
                Case Else
                    DigVer = CStr(NumDigVer)
            End Select
            Return DigVer

        End If

    End Function

    ''' <summary>
    ''' Requires exactly ten characters. Positions 0-1, 3-4 and 6-9 must each convert to an Integer,
    ''' and the whole string must then convert to a DateTime; any failed conversion returns False.
    ''' The characters at positions 2 and 5 are not checked directly.
    ''' </summary>
    Public Function ValidarFecha(ByVal Fecha As String) As Boolean

        Dim Dia As Integer
        Dim Mes As Integer
        Dim Ano As Integer
        Dim FechaEntrada As DateTime


        If Fecha.Length <> 10 Then
            Return False
        Else
            Try
                Dia = Fecha.Substring(0, 2)
            Catch
                Return False
            End Try
            Try
                Mes = Fecha.Substring(3, 2)
            Catch
                Return False
            End Try
            Try
                Ano = Fecha.Substring(6, 4)
            Catch
                Return False
            End Try
            Try
                ' The implicit String-to-Date conversion uses the current culture, so whether day
                ' or month comes first depends on the server culture.
                FechaEntrada = Fecha
            Catch
                Return False
            End Try

        End If

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds the dotted form by reversing the digits, inserting separators, then reversing
    ''' again. The return type is undeclared, so the result comes back as an Object holding a
    ''' String. For "123456785" the reversed string is "587654321", the formatted reversed string is
    ''' "5-876.543.21", and the result is "12.345.678-5".
    ''' </summary>
    Public Function FormatearRut(ByVal sRut As String)

        Dim I, D As Integer
        Dim Rut, RutInvertido, RutFormateadoInvertido As String

        Rut = sRut.Replace(" ", "") 'Sacar los espacios en blanco al inicio y final del Rut 
        RutInvertido = ""
        'elimina el formateo anterior que halla sido realizado.
        Rut = DesFormatearRut(Rut)
        'Se almacena la longitud de rut en la variable i.
        I = Rut.Length
        'Se recorre ese rut inverso.
        While (I >= 1)
            RutInvertido = RutInvertido + Rut.Substring(I - 1, 1)
            I = I - 1
        End While
        'Se formatea con los puntos.
        RutFormateadoInvertido = RutInvertido.Substring(0, 1) + "-"
        D = 0
        For I = 2 To Rut.Length
            ' D counts digits in the current group of three. When it reaches 3, a dot is written
            ' before the next digit and the count restarts at 1.
            If D = 3 Then
                RutFormateadoInvertido = RutFormateadoInvertido & "."
                D = 1
            Else
                D = D + 1
            End If
            RutFormateadoInvertido = RutFormateadoInvertido & RutInvertido.Substring(I - 1, 1)
        Next
        'Se deja el rut en su sentido original.
        I = RutFormateadoInvertido.Length
        While (I >= 1)
            FormatearRut = FormatearRut & RutFormateadoInvertido.Substring(I - 1, 1)
            I = I - 1
        End While

    End Function

    ''' <summary>
    ''' Removes spaces, dots and hyphens and keeps the check digit attached. "12.345.678-5" becomes
    ''' "123456785".
    ''' </summary>
    Public Function DesFormatearRut(ByVal sRut As String) As String


        Dim Rut As String
        Rut = sRut.Replace(" ", "")
        Rut = Rut.Replace(".", "")
        Rut = Rut.Replace("-", "")


        Return Rut

    End Function

    ''' <summary>
    ''' Expects an unformatted RUT and returns all but the last character. An empty string makes
    ''' Substring throw.
    ''' </summary>
    Public Function ObtRutParteNum(ByVal rut As String) As String

        Return rut.Substring(0, rut.Length - 1)

    End Function

    ''' <summary>
    ''' Returns the last character, the check digit. An empty string makes Substring throw.
    ''' </summary>
    Public Function ObtRutParteDV(ByVal rut As String) As String

        Return rut.Substring(rut.Length - 1, 1)

    End Function

    ''' <summary>
    ''' FormatoPara selects the output. ANTIGUO gives whole numbers with dot grouping. EXCEL only
    ''' swaps the decimal point. XSL and HTML give culture "N" formatting. MONEDA adds a "$ "
    ''' prefix. GRILLA and unknown modes leave the value as it came.
    ''' </summary>
    Public Function FormatearMonto(ByVal Monto As String, Optional ByVal FormatoPara As String = "ANTIGUO", Optional ByVal CultuIdioma As String = "es-CL") As String

        Dim Diferencia As Double
        Dim MontoNumerico As Double
        Dim MontoRedondeado As Long
        Dim iDecimal As Decimal
        Dim SimbDecimal As Object

        Try
            Select Case FormatoPara
                Case "ANTIGUO"
                    ' "0" is returned as is, because the "#,###" pattern below renders zero as an
                    ' empty string.
                    If Monto <> "0" Then
                        ' Val reads "." as the decimal point whatever the culture and stops at the
                        ' first character it cannot parse.
                        MontoRedondeado = System.Math.Round(Val(Monto), 0)
                        Diferencia = MontoRedondeado - Val(Monto)
                        If Diferencia = 0 Then
                            Monto = CStr(System.Math.Round(Val(Monto), 0))
                        End If
                        MontoNumerico = Val(Monto)
                        ' The pattern has no decimal places, so any fraction is rounded away. The
                        ' current culture's group separator is then forced to a dot, so 1234567
                        ' becomes "1.234.567".
                        Monto = String.Format("{0:#,###}", MontoNumerico)
                        Monto = Monto.Replace(",", ".")
                    End If
                Case "EXCEL"
                    ' Swaps the point for the current culture's currency decimal separator and
                    ' applies no grouping.
                    SimbDecimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
                    Monto = Monto.Replace(".", SimbDecimal)
                Case "XSL"
                    SimbDecimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
                    Monto = Monto.Replace(".", SimbDecimal)

                    ' Under a culture whose decimal separator is a comma, "1234.5" becomes
                    ' "1234,5". CDec reads that as 1234.5 and formats it with the default es-CL
                    ' numbers as "1.234,50".
                    Dim FormatoNumero As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo(CultuIdioma, False).NumberFormat
                    iDecimal = CDec(Monto)
                    Monto = iDecimal.ToString("N", FormatoNumero)

                Case "HTML"
                    SimbDecimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
                    Monto = Monto.Replace(".", SimbDecimal)

                    Dim FormatoNumero As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo(CultuIdioma, False).NumberFormat
                    iDecimal = CDec(Monto)
                    Monto = iDecimal.ToString("N", FormatoNumero)

                Case "MONEDA"
                    ' Unlike XSL and HTML, no separator swap is done first, so the raw string must
                    ' already suit the current culture for CDec.
                    Dim FormatoNumero As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo(CultuIdioma, False).NumberFormat

                    iDecimal = CDec(Monto)
                    Monto = "$ " & iDecimal.ToString("N", FormatoNumero)

                ' Left empty on purpose, so the amount goes back unchanged for grid use.
                Case "GRILLA"
                    'seccion para dejar el monto como decimal en el grid
            End Select

            Return Monto
        Catch
            ' On a conversion failure the value is returned in whatever state it had reached, for
            ' example after the separator swap but before formatting.
            Return Monto
        End Try
    End Function

    ''' <summary>
    ''' Serialises the DataSet to XML and returns the text of the first element with the given name
    ''' at any depth. It returns "" when no such element exists and "-1" when loading or the XPath
    ''' query throws.
    ''' </summary>
    Public Function GetParametroXMLDs(ByVal MyDataSet As DataSet, ByVal NomParametro As String) As String

        Dim MyDoc As New XmlDocument
        Dim myNode As XmlNode

        Try
            MyDoc.LoadXml(MyDataSet.GetXml)
            myNode = MyDoc.SelectSingleNode("//" & NomParametro)
            If Not myNode Is Nothing Then
                Return myNode.InnerText
            Else
                Return ""
            End If

        Catch myex As Exception
            Return "-1"
        End Try

    End Function

    Public Function GetParametroXMLString(ByVal MyString As String, ByVal NomParametro As String) As String

        Dim MyDoc As New XmlDocument
        Dim myNode As XmlNode

        Try
            ' With no resolver, loading the string does not fetch external DTDs or entities.
            MyDoc.XmlResolver = Nothing
            MyDoc.LoadXml(MyString)
            myNode = MyDoc.SelectSingleNode("//" & NomParametro)
            If Not myNode Is Nothing Then
                Return myNode.InnerText
            Else
                Return ""
            End If

        Catch myex As Exception
            Return "-1"
        End Try

    End Function

    ''' <summary>
    ''' Rewrites in place, through FormatearMonto, every element with the given name. It returns "0"
    ''' when done and "-1" on the first failure; nodes already rewritten stay rewritten.
    ''' </summary>
    Public Function FormatearMontoXML(ByRef objXML As XmlDataDocument, ByVal NomParametro As String, Optional ByVal FormatoPara As String = "ANTIGUO") As String

        'recorre nodos y formateas monto
        Dim Node As XmlNode

        Try

            ' An XmlDataDocument tied to a DataSet refuses edits made on the XML side while
            ' constraints are enforced, so they are switched off before any node is changed. The
            ' same step appears in the other node-rewriting methods.
            objXML.DataSet.EnforceConstraints = False

            For Each Node In objXML.SelectNodes("//" & NomParametro)
                Node.InnerText = formatearMonto(Node.InnerText, FormatoPara)
            Next

            Return "0"

        Catch myex As Exception
            Return "-1"
        End Try

    End Function

    ''' <summary>
    ''' Applies FormatearRut to every element with the given name. It returns "0" or "-1" in the
    ''' same way as FormatearMontoXML.
    ''' </summary>
    Public Function FormatearRUTXML(ByRef objXML As XmlDataDocument, ByVal NomParametro As String) As String

        'recorre nodos y formatea RUt
        Dim Node As XmlNode

        Try

            objXML.DataSet.EnforceConstraints = False

            For Each Node In objXML.SelectNodes("//" & NomParametro)
                Node.InnerText = FormatearRut(Node.InnerText)
            Next

            Return "0"

        Catch myex As Exception
            Return "-1"
        End Try

    End Function

    ''' <summary>
    ''' Pads each matching node to Largo characters. "D" pads on the left and "I" pads on the right;
    ''' any other code leaves the text alone. With Largo 5, Caracter "0" and "D", "45" becomes
    ''' "00045". Text already Largo characters long or longer is not shortened.
    ''' </summary>
    Public Function FormatoCampoXML(ByRef objXML As XmlDataDocument, ByVal NomParametro As String, ByVal Largo As Integer, ByVal Caracter As String, ByVal Alineado As String) As String

        'recorre nodos y rellena con el caracter indicado
        Dim Node As XmlNode

        Try

            objXML.DataSet.EnforceConstraints = False
            Dim sTexto As String

            For Each Node In objXML.SelectNodes("//" & NomParametro)
                sTexto = Node.InnerText
                Select Case Alineado
                    Case "D"
                        Node.InnerText = sTexto.PadLeft(Largo, Caracter)
                    Case "I"
                        Node.InnerText = sTexto.PadRight(Largo, Caracter)
                    Case Else
                        Node.InnerText = sTexto
                End Select
            Next

            Return "0"

        Catch myex As Exception
            Return "-1"
        End Try

    End Function
    ''' <summary>
    ''' Finds the usuario1 row whose ctxID equals the given name and returns its ctx_valor text. A
    ''' missing row, a missing ctx_valor child, or a name that breaks the quoted XPath all end in
    ''' "".
    ''' </summary>
    Public Function RecuperarVariableSesion(ByVal MyDataSet As DataSet, ByVal NomVariable As String) As String


        Dim MyDoc As New XmlDocument
        Dim myNode As XmlNode

        Try
            MyDoc.LoadXml(MyDataSet.GetXml)
            myNode = MyDoc.SelectSingleNode("//usuario1[ctxID = '" & NomVariable & "']")
            If Not myNode Is Nothing Then
                Return myNode.SelectSingleNode("ctx_valor").InnerText
            Else
                Return ""
            End If

        Catch myex As Exception
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' True when the DataSet's XML holds at least one usuario1 element, the row shape read by
    ''' RecuperarVariableSesion.
    ''' </summary>
    Public Function VerificaContexto(ByVal MyDataSet As DataSet) As Boolean
        Dim MyDoc As New XmlDocument
        Dim myNode As XmlNode

        Try
            MyDoc.LoadXml(MyDataSet.GetXml)
            myNode = MyDoc.SelectSingleNode("//usuario1")
            If Not myNode Is Nothing Then
                Return True
            Else
                Return False
            End If

        Catch myex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Replaces the text of each matching node with its base-36 form. The text must convert to a
    ''' non-negative Long; otherwise the method returns "-1", keeping the nodes already converted.
    ''' </summary>
    Public Function ConstruirTraking(ByRef objXML As XmlDataDocument, ByVal NomParametro As String) As String

        Dim Node As XmlNode

        Try

            objXML.DataSet.EnforceConstraints = False

            For Each Node In objXML.SelectNodes("//" & NomParametro)
                Node.InnerText = Dec2Any(CType(Node.InnerText, Long), 36)
            Next

            Return "0"

        Catch myex As Exception
            Return "-1"
        End Try

    End Function

    ''' <summary>
    ''' Builds the digits from least to most significant by repeated Mod and integer division,
    ''' inserting each one at the front. 255 in base 16 gives 15 ("F") then 15 ("F"), so the result
    ''' is "FF".
    ''' </summary>
    Public Function Dec2Any(ByVal number As Long, ByVal base As Short) As String
        Dim sb As New Text.StringBuilder
        Dim r As Integer

        If number < 0 Then Throw New ArgumentException("The value to be converted must be positive")
        If base < 2 Or base > 36 Then Throw New ArgumentException("Base must be in range 2-36")

        'all numerals (concatenated)
        Dim numerals As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        ' The loop never runs for 0, so zero comes back as an empty string rather than "0".
        While number <> 0
            r = number Mod base
            number \= base
            sb.Insert(0, numerals.Chars(r))
        End While

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Reverses Dec2Any without regard to case. "ff" in base 16 is 15*16+15 = 255. A character
    ''' outside the first base numerals throws, and an empty string gives 0.
    ''' </summary>
    Public Function Any2Dec(ByVal otherBaseNumber As String, ByVal base As Integer) As Long
        If base < 2 Or base > 36 Then Throw New ArgumentException("Base must be in range 2-36")

        Dim sum As Long

        'all numerals (concatenated)
        Dim numerals As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

        'keep only usable digits, because base < 36
        Dim useNumerals As String = numerals.Substring(0, base)

        'iterate through number
        For Each c As Char In otherBaseNumber.ToUpper
            Dim d As Long = useNumerals.IndexOf(c)
            If d < 0 Then Throw New ArgumentException("Invalid character")
            ' Long arithmetic is overflow-checked, so a value too large for a Long throws
            ' OverflowException.
            sum = sum * base + d
        Next

        Return sum
    End Function

#Region "Accesorios para codificar el submit automatico"

    ''' <summary>
    ''' Turns the enum into the lowercase attribute name used by AttachDisableSubmit. A value with
    ''' no matching case returns Nothing.
    ''' </summary>
    Private Function GetEvent(ByVal _EventType As EventType) As String
        Select Case _EventType
            Case EventType.OnAbort
                Return "onabort"
            Case EventType.OnBlur
                Return "onblur"
            Case EventType.OnChange
                Return "onchange"
            Case EventType.OnClick
                Return "onclick"
            Case EventType.OnError
                Return "onerror"
            Case EventType.OnFocus
                Return "onfocus"
            Case EventType.OnLoad
                Return "onload"
            Case EventType.OnMouseOut
                Return "onmouseout"
            Case EventType.OnMouseOver
                Return "onmouseover"
            Case EventType.OnReset
                Return "onreset"
            Case EventType.OnSelect
                Return "onselect"
            Case EventType.OnSubmit
                Return "onsubmit"
            Case EventType.OnUnload
                Return "onunload"
        End Select
    End Function

    ''' <summary>
    ''' Registers the guard script once per page under the key "DisableSubmitv10", so several
    ''' buttons share one copy.
    ''' </summary>
    Private Sub InsertCodeForDisableSubmit(ByVal Page As Page)
        Dim strScript As System.Text.StringBuilder
        Try
            If Not Page.IsClientScriptBlockRegistered("DisableSubmitv10") Then
                strScript = New System.Text.StringBuilder
                'Javascript code
                strScript.Append("<script language=""javascript"">" & vbNewLine)
                strScript.Append(vbTab & "<!--" & vbNewLine)
                ' Page-wide counter shared by every guarded button. After the first counted
                ' submit, any guarded button is blocked until the page reloads.
                strScript.Append("var submitcount=0;" & vbNewLine)
                strScript.Append(vbTab & vbTab & "function disableSubmit(causesValidation,alertMessage,showAlertPopUp)" & vbNewLine)
                strScript.Append(vbTab & vbTab & "{ " & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "if ((typeof(Page_ClientValidate)=='function') && (causesValidation))" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "{" & vbNewLine)
                ' When client validation fails the function returns true without counting, leaving
                ' ASP.NET's validators to stop the post. The user can then correct the form and
                ' submit again.
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "if(Page_ClientValidate()==true)" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "{" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "return checkSubmit(alertMessage, showAlertPopUp);" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "}" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "else" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "{" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "return true;" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "}" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "}" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "else" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "{" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "return checkSubmit(alertMessage,showAlertPopUp);" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "}" & vbNewLine)
                strScript.Append(vbTab & vbTab & "}" & vbNewLine)
                strScript.Append(vbTab & vbTab & "function checkSubmit(alertMessage,showAlertPopUp)" & vbNewLine)
                strScript.Append(vbTab & vbTab & "{" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "if (submitcount==0)" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "{" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "submitcount++; return true;" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "}" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "else" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "{" & vbNewLine)
                ' Compared as text, because the server side writes Boolean.ToString, which gives
                ' "True" or "False".
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "if (showAlertPopUp=='True')" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "{" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "alert(alertMessage); return false;" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "}" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "else" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "{" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "return false;" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & vbTab & "}" & vbNewLine)
                strScript.Append(vbTab & vbTab & vbTab & "}" & vbNewLine)
                strScript.Append(vbTab & vbTab & "}" & vbNewLine)

                strScript.Append("//-->" & vbNewLine)

                strScript.Append("</script>" & vbNewLine)

                Page.RegisterClientScriptBlock("DisableSubmitv10", strScript.ToString)
            End If
        Catch myEx As Exception
            Throw myEx
        End Try
    End Sub

    ''' <summary>
    ''' Registers the script first and then attaches the handler, since the handler calls
    ''' disableSubmit from that script. The button's CausesValidation decides whether page
    ''' validation runs before the counter check.
    ''' </summary>
    Public Sub AttachDisableSubmit(ByVal Page As Page, ByVal Button As Button, ByVal _EventType As EventType, Optional ByVal alertMessage As String = "This form has already been submitted.", Optional ByVal showAlertPopUp As Boolean = True)
        Dim strCausesValidation As String
        Dim strEvento As String

        Try
            InsertCodeForDisableSubmit(Page)
            strEvento = GetEvent(_EventType)
            If Button.CausesValidation Then
                strCausesValidation = "true"
            Else
                strCausesValidation = "false"
            End If
            ' The message is escaped for a single-quoted JavaScript literal inside an HTML
            ' attribute, and the alert flag is passed as text for the 'True' test in checkSubmit.
            Button.Attributes.Add(strEvento, "javascript:return disableSubmit(" & strCausesValidation & ",'" & CodificarCadenaJs(alertMessage) & "', '" & showAlertPopUp.ToString & "');")
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Adds the attribute value exactly as given. Nothing is returned, so callers get Nothing.
    ''' </summary>
    Public Function ConfigurarImagenBoton(ByVal btnConfigurar As ImageButton, ByVal Evento As String, ByVal Atributo As String)

        btnConfigurar.Attributes.Add(Evento, Atributo)

    End Function


    ''' <summary>
    ''' Builds a one-row error DataSet with cod_error "-2" and the exception's message, source and
    ''' failing method name. RevisaErrores reads back these same column names.
    ''' </summary>
    Public Function ComponeMensajeError(ByVal ex As System.Exception, ByVal ws_error As String, ByVal met_error As String) As DataSet
        'Esta funcion compone un xml de 0 registro para retornar
        'los errores inesperados en componente.
        Dim MyDataSet As DataSet
        ' Clears the shared builder first, so parameters from the previous request do not end up
        ' in the error row.
        Param.Limpiar()
        Param.Agregar("cod_error", "-2")
        Param.Agregar("gls_error", ex.Message)
        Param.Agregar("src_error", ex.Source)
        Param.Agregar("tgt_error", ex.TargetSite.Name)
        Param.Agregar("ws_error", ws_error)
        Param.Agregar("met_error", met_error)
        Dim StrXmlError, StrXmlErrorLimpio As String
        ' The XML from GeneraXML is read back through ReadXml, so each added name becomes a column
        ' of the resulting table.
        StrXmlError = Param.GeneraXML("error").InnerXml
        Dim sr As New StringReader(StrXmlError)
        MyDataSet = New DataSet
        MyDataSet.ReadXml(sr)

        Return MyDataSet

    End Function

    ''' <summary>
    ''' Same error DataSet from plain strings, with the code defaulting to "-2" when not given.
    ''' </summary>
    Public Function ComponeMensajeError(ByVal gls_error As String, ByVal src_error As String, ByVal tgt_error As String, ByVal ws_error As String, ByVal met_error As String, Optional ByVal cod_error As String = "-2") As DataSet
        'Esta funcion compone un xml de 0 registro para retornar
        'los errores inesperados en componente.
        Dim MyDataSet As DataSet
        Param.Limpiar()
        Param.Agregar("cod_error", cod_error)
        Param.Agregar("gls_error", gls_error)
        Param.Agregar("src_error", src_error)
        Param.Agregar("tgt_error", tgt_error)
        Param.Agregar("ws_error", ws_error)
        Param.Agregar("met_error", met_error)
        Dim StrXmlError, StrXmlErrorLimpio As String
        StrXmlError = Param.GeneraXML("error").InnerXml
        Dim sr As New StringReader(StrXmlError)
        MyDataSet = New DataSet
        MyDataSet.ReadXml(sr)

        Return MyDataSet

    End Function

    ''' <summary>
    ''' Asks the session object to clear the named context entry and returns its DataSet. If the
    ''' call throws, it returns an error DataSet built inline with ws_error "Com_Libreria", in the
    ''' same shape ComponeMensajeError produces.
    ''' </summary>
    Public Function LimpiarContextoSesion(ByVal sesID As String, ByVal Nombre As String) As DataSet
        Dim MyDataSet As DataSet
        Try

            Param.Limpiar()
            Param.Agregar("sesID", sesID)
            Param.Agregar("param", Nombre)
            Return ObjSesion.LimpiarContextoSesion(StrKeyConn, Param.GeneraDocXML("parametros"))

        Catch ex As Exception

            Dim StrXmlError, StrXmlErrorLimpio As String
            Param.Limpiar()
            Param.Agregar("cod_error", "-2")
            Param.Agregar("gls_error", ex.Message)
            Param.Agregar("src_error", ex.Source)
            Param.Agregar("tgt_error", ex.TargetSite.Name)
            Param.Agregar("ws_error", "Com_Libreria")
            Param.Agregar("met_error", "LimpiarContextoSesion")
            StrXmlError = Param.GeneraXML("error").InnerXml
            Dim sr As New StringReader(StrXmlError)
            MyDataSet = New DataSet
            MyDataSet.ReadXml(sr)

            Return MyDataSet
        End Try
    End Function

    ''' <summary>
    ''' Binds a fixed three-item list without calling any data object. The field names must match
    ''' properties of CuentasAbono for DataBind to find them.
    ''' </summary>
    Public Sub ListarCuentaAbonoXUsuario(ByVal Aplicacion As String, _
                                        ByVal Servicio As String, _
                                        ByVal Sesion As String, _
                                        ByVal Response As HttpResponse, _
                                        ByRef idMsgError As Com_MsgError, _
                                        ByVal dropLista As DropDownList, _
                                        ByVal conID As String, _
                                        ByVal usuID As String)

        'lista los codigos
        Dim DsTipus As New DataSet
        Dim myDocXML As XmlDocument
        Dim MyArray As ArrayList = New ArrayList
        ' The first entry has an empty value, so a selection left on the prompt posts back as an
        ' empty string.
        MyArray.Add(New CuentasAbono("", "-- Seleccione opción --"))
        MyArray.Add(New CuentasAbono("99999", "Cuenta Corriente  9999"))
        MyArray.Add(New CuentasAbono("99998", "Cuenta Corriente  9998"))
        dropLista.DataSource = MyArray
        dropLista.DataTextField = "descripcion"
        dropLista.DataValueField = "cuenta"
        dropLista.DataBind()

    End Sub

    ''' <summary>
    ''' Loads the communes of one city, identified by ciu_codigo, into the dropdown.
    ''' </summary>
    Public Sub ListarComunas(ByVal Aplicacion As String, _
                                      ByVal Servicio As String, _
                                      ByVal Sesion As String, _
                                      ByVal Response As HttpResponse, _
                                      ByRef idMsgError As Com_MsgError, _
                                      ByVal dropLista As DropDownList, _
                                      ByVal ciu_codigo As String)


        Dim DsTipus As New DataSet
        Dim DsResultadoXML As DataSet
        Dim myDocXML As XmlDocument

        Dim ObjTabla As New SolraRen.Gartebex_TablasCodigos()

        ' Uses a local builder instead of the shared field, so this call leaves the shared Param
        ' untouched.
        Dim Param As New Parametros()
        Param.Limpiar()
        Param.Agregar("ciu_codigo", ciu_codigo)
        DsResultadoXML = New DataSet
        DsTipus = ObjTabla.ListarComunas(StrKeyConn, Param.GeneraDocXML("parametros"))
        ' When RevisarErrores returns anything other than 0, the dropdown keeps whatever items it
        ' already had.
        If objErrores.RevisarErrores(DsTipus, idMsgError, Response, Aplicacion, Servicio, True, True) = 0 Then
            dropLista.DataSource = DsTipus
            dropLista.DataTextField = "com_glosa"
            dropLista.DataValueField = "com_codigo"
            dropLista.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Sends conID to the city query and binds ciu_glosa as text and ciu_codigo as value.
    ''' </summary>
    Public Sub ListarCuidades(ByVal Aplicacion As String, _
                                      ByVal Servicio As String, _
                                      ByVal Sesion As String, _
                                      ByVal Response As HttpResponse, _
                                      ByRef idMsgError As Com_MsgError, _
                                      ByVal dropLista As DropDownList, _
                                      ByVal conID As String)


        'lista los cuidades
        Dim DsTipus As New DataSet

        Dim ObjTabla As New SolraRen.Gartebex_TablasCodigos()

        Param.Limpiar()
        Param.Agregar("conID", conID)
        DsTipus = ObjTabla.ListarCuidad(StrKeyConn, Param.GeneraDocXML("parametros"))

        If objErrores.RevisarErrores(DsTipus, idMsgError, Response, Aplicacion, Servicio, True, True) = 0 Then
            dropLista.DataSource = DsTipus
            dropLista.DataTextField = "ciu_glosa"
            dropLista.DataValueField = "ciu_codigo"
            dropLista.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Binds the rule types tied to a conID, showing reg_nombre with regID as the value.
    ''' </summary>
    Public Sub ListarReglasXConvenio(ByVal Aplicacion As String, _
                                     ByVal Servicio As String, _
                                     ByVal Sesion As String, _
                                     ByVal Response As HttpResponse, _
                                     ByRef idMsgError As Com_MsgError, _
                                     ByVal dropLista As DropDownList, _
                                     ByVal conID As String)
        'lista los codigos
        Dim DsTipus As New DataSet

        Dim ObjTabla As New Gartebex_Reglas
        Param.Limpiar()
        Param.Agregar("conID", conID)

        DsTipus.Clear()
        DsTipus = ObjTabla.TiposReglasXConvenio(StrKeyConn, Param.GeneraDocXML("parametros"))
        If objErrores.RevisarErrores(DsTipus, idMsgError, Response, Aplicacion, Servicio, True, True) = 0 Then
            dropLista.DataSource = DsTipus
            dropLista.DataTextField = "reg_nombre"
            dropLista.DataValueField = "regID"
            dropLista.DataBind()

        End If

    End Sub
    'FUNCION lista los productos activos de la tabla gartebex_ser asociados al convenio
    Public Sub ListarServiciosXConvenio(ByVal Aplicacion As String, _
                                  ByVal Servicio As String, _
                                  ByVal Sesion As String, _
                                  ByVal Response As HttpResponse, _
                                  ByRef idMsgError As Com_MsgError, _
                                  ByVal TipoCodigo As String, _
                                  ByVal dropLista As DropDownList, _
                                  Optional ByVal conID As String = "", _
                                  Optional ByVal Orden As String = "", _
                                  Optional ByVal Inicio As String = "", _
                                  Optional ByVal NoVan As String = "", _
                                  Optional ByVal SoloVan As String = "", _
                                  Optional ByVal CampoValor As String = "", _
                                  Optional ByVal CampoTexto As String = "", _
                                  Optional ByVal lblLista As Label = Nothing)

        'lista los codigos
        Dim DsTipus As New DataSet
        ' Only conID reaches the query; the ordering and filter arguments of this method are not
        ' sent.
        Param.Limpiar()
        Param.Agregar("conID", conID)


        DsTipus.Clear()
        DsTipus = ObjTablasCodigos.ServiciosXConvenio(StrKeyConn, Param.GeneraDocXML("parametros"))


        If objErrores.RevisarErrores(DsTipus, idMsgError, Response, Aplicacion, Servicio, True, True) = 0 Then

            dropLista.DataSource = DsTipus
            ' An empty CampoTexto or CampoValor falls back to ser_glosa or ser_codigo. A non-empty
            ' one must name a column of the returned table.
            If CampoTexto = "" Then
                dropLista.DataTextField = "ser_glosa"
            Else
                dropLista.DataTextField = CampoTexto
            End If
            If CampoValor = "" Then
                dropLista.DataValueField = "ser_codigo"
            Else
                dropLista.DataValueField = CampoValor
            End If
            dropLista.DataBind()
        End If

        ' Runs whether or not binding happened, so it looks at whatever items the list holds. With
        ' exactly one item, its text moves into the label and the dropdown is hidden, while the
        ' dropdown still holds the value.
        If Not lblLista Is Nothing Then
            'si hay solo un elemento se deja como un literal y se ocultada el control.
            If dropLista.Items.Count = 1 Then
                lblLista.Visible = True
                lblLista.Text = dropLista.SelectedItem.Text
                dropLista.Visible = False
            End If
        End If

    End Sub
    'FUNCION lista los productos
    Public Sub ListarDocumentosXConvenio(ByVal Aplicacion As String, _
                                     ByVal Servicio As String, _
                                     ByVal Sesion As String, _
                                     ByVal Response As HttpResponse, _
                                     ByRef idMsgError As Com_MsgError, _
                                     ByVal TipoCodigo As String, _
                                     ByVal dropLista As DropDownList, _
                                     Optional ByVal conID As String = "", _
                                     Optional ByVal Orden As String = "", _
                                     Optional ByVal Inicio As String = "", _
                                     Optional ByVal NoVan As String = "", _
                                     Optional ByVal SoloVan As String = "", _
                                     Optional ByVal CampoValor As String = "", _
                                     Optional ByVal CampoTexto As String = "", _
                                     Optional ByVal lblLista As Label = Nothing)

        'lista los codigos
        Dim DsTipus As New DataSet
        ' As with services, only conID is sent. The default columns are td_nombre and td_codigo.
        Param.Limpiar()
        Param.Agregar("conID", conID)


        DsTipus.Clear()
        DsTipus = ObjTablasCodigos.TiposDocumentosXConvenio(StrKeyConn, Param.GeneraDocXML("parametros"))

        If objErrores.RevisarErrores(DsTipus, idMsgError, Response, Aplicacion, Servicio, True, True) = 0 Then

            dropLista.DataSource = DsTipus
            If CampoTexto = "" Then
                dropLista.DataTextField = "td_nombre"
            Else
                dropLista.DataTextField = CampoTexto
            End If
            If CampoValor = "" Then
                dropLista.DataValueField = "td_codigo"
            Else
                dropLista.DataValueField = CampoValor
            End If
            dropLista.DataBind()
        End If

        ' Same single-item rule as ListarServiciosXConvenio, shown as a label with the dropdown
        ' hidden.
        If Not lblLista Is Nothing Then
            'si hay solo un elemento se deja como un literal y se ocultada el control.
            If dropLista.Items.Count = 1 Then
                lblLista.Visible = True
                lblLista.Text = dropLista.SelectedItem.Text
                dropLista.Visible = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Sends conID and the optional portfolio type as TipoCart and binds epc_nombre with epcID as
    ''' the value.
    ''' </summary>
    Public Sub ListarPlantillaCapturaXConvenio(ByVal Aplicacion As String, _
                                     ByVal Servicio As String, _
                                     ByVal Sesion As String, _
                                     ByVal Response As HttpResponse, _
                                     ByRef idMsgError As Com_MsgError, _
                                     ByVal dropLista As DropDownList, _
                                     ByVal conID As String, _
                                     Optional ByVal TipoCartera As String = "")

        'lista los codigos
        Dim DsTipus As New DataSet

        Dim ObjTabla As New Gartebex_TablasCodigos()
        Param.Limpiar()
        Param.Agregar("conID", conID)
        Param.Agregar("TipoCart", TipoCartera)

        DsTipus.Clear()
        DsTipus = ObjTabla.PlantillaCapXConvenio(StrKeyConn, Param.GeneraDocXML("parametros"))

        If objErrores.RevisarErrores(DsTipus, idMsgError, Response, Aplicacion, Servicio, True, True) = 0 Then
            dropLista.DataSource = DsTipus
            dropLista.DataTextField = "epc_nombre"
            dropLista.DataValueField = "epcID"
            dropLista.DataBind()
        End If

    End Sub
    ''' <summary>
    ''' General code-table loader. The table comes from TipoCodigo, and ordering, starting entry,
    ''' the NoVan and SoloVan filters and the session ID are sent along. cod_glosa and cod_codigo
    ''' are the default text and value columns.
    ''' </summary>
    Public Sub ListarCodigos(ByVal Aplicacion As String, _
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

        'lista los codigos
        Dim DsTipus As New DataSet
        ' Every key is added even when empty, so the query always receives the same six
        ' parameters.
        Param.Limpiar()
        Param.Agregar("tipocodigo", TipoCodigo)
        Param.Agregar("orden", Orden)
        Param.Agregar("inicio", Inicio)
        Param.Agregar("NoVan", NoVan)
        Param.Agregar("SoloVan", SoloVan)
        Param.Agregar("SesID", Sesion)

        DsTipus.Clear()
        DsTipus = ObjTablasCodigos.TablasCodigos(StrKeyConn, Param.GeneraDocXML("parametros"))


        If objErrores.RevisarErrores(DsTipus, idMsgError, Response, Aplicacion, Servicio, True, True) = 0 Then

            dropLista.DataSource = DsTipus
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

        ' With a single returned code, the label shows it and the dropdown is hidden.
        If Not lblLista Is Nothing Then
            'si hay solo un elemento se deja como un literal y se ocultada el control.
            If dropLista.Items.Count = 1 Then
                lblLista.Visible = True
                lblLista.Text = dropLista.SelectedItem.Text
                dropLista.Visible = False
            End If
        End If

    End Sub


    ''' <summary>
    ''' Stores a name and value pair in the session context and returns the session object's
    ''' DataSet. On an exception it returns the error DataSet from ComponeMensajeError instead.
    ''' </summary>
    Public Function AgregaDatosSession(ByVal sesID As String, ByVal Nombre As String, ByVal valor As String)
        Try

            Param.Limpiar()
            Param.Agregar("sesID", sesID)
            Param.Agregar("ctxID", Nombre)
            Param.Agregar("ctx_valor", valor)
            Return ObjSesion.ActualizarDatosSesion(StrKeyConn, Param.GeneraDocXML("parametros"))

        Catch myex As Exception

            Return ComponeMensajeError(myex, "Com_Libreria", "AgregaDatosSesion")

        End Try
    End Function
    ''' <summary>
    ''' Late-bound on Object, so any control exposing an Attributes collection works. Anything else
    ''' fails at run time.
    ''' </summary>
    Function ConfigurarBoton(ByVal btnConfigurar As Object, ByVal Evento As String, ByVal Atributo As String)

        btnConfigurar.Attributes.Add(Evento, Atributo)

    End Function


    ''' <summary>
    ''' Emits a startup script focusing the element of that name in the first form. The name is
    ''' escaped for its quoted JavaScript literal. NombreCodigo is the registration key, so reusing
    ''' a key on one page keeps only the first script.
    ''' </summary>
    Public Function SetearFoco(ByVal pagina As System.Web.UI.Page, ByVal NombreCodigo As String, ByVal Campo As String)
        pagina.RegisterStartupScript(NombreCodigo, "<script language=javascript> document.forms[0]['" & CodificarCadenaJs(Campo) & "'].focus(); </script>")
    End Function

    Private Function CodificarCadenaJs(ByVal valor As String) As String
        If valor Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder(valor.Length)
        For Each c As Char In valor
            Dim codigo As Integer = AscW(c)
            If c = "\"c Then
                sb.Append("\\")
            ElseIf codigo < 32 OrElse c = "'"c OrElse c = """"c OrElse c = "<"c OrElse c = ">"c OrElse c = "&"c OrElse codigo = &H2028 OrElse codigo = &H2029 Then
                sb.Append("\u" & codigo.ToString("X4"))
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Shows the escaped message as a browser alert on page load. The NombreCodigo key rule is the
    ''' same as in SetearFoco.
    ''' </summary>
    Public Function DespliegaAlert(ByVal pagina As System.Web.UI.Page, ByVal NombreCodigo As String, ByVal Mensaje As String, Optional ByVal ConTimeout As Boolean = True)

        If ConTimeout Then
            ' The 1 ms timeout runs the alert after the current script finishes instead of
            ' blocking it.
            pagina.RegisterStartupScript(NombreCodigo, "<script language=javascript> setTimeout(function(){alert('" & CodificarCadenaJs(Mensaje) & "');},1); </script>")
        Else
            pagina.RegisterStartupScript(NombreCodigo, "<script language=javascript>alert('" & CodificarCadenaJs(Mensaje) & "'); </script>")
        End If


    End Function

    ''' <summary>
    ''' Returns the cod_error of the first error row it finds, or "0" when the DataSet is Nothing or
    ''' holds no such row. It also fills the ByRef outputs from that row; each output stays empty
    ''' when its column is missing or null.
    ''' </summary>
    Public Function RevisaErrores(ByVal DsError As DataSet, ByRef GlsError As String, ByRef SrcError As String, ByRef WsError As String, ByRef MetError As String, ByRef NumError As String) As String

        Dim cod_error, tabla As String
        Dim ind, num_filas As Integer
        Dim Reg As DataRow

        GlsError = ""
        SrcError = ""
        WsError = ""
        MetError = ""
        NumError = ""

        If DsError Is Nothing Then

            Return "0"

        End If

        'recorre todas las tablas, el registro con error viene en la primera tabla
        For ind = 0 To DsError.Tables.Count - 1
            ' Empty tables are skipped. The first table whose first row has a cod_error column
            ' stops the search; a table whose row lacks that column resets Reg and moves on.
            With DsError.Tables(ind)
                tabla = LCase(.TableName)
                num_filas = .Rows.Count
                If num_filas = 0 Then Continue For

                Reg = .Rows(0)
                Try
                    cod_error = Reg("cod_error")
                Catch ex As Exception
                    Reg = Nothing
                    Continue For
                End Try
                Exit For
            End With
        Next

        ' Reaching here with no row means no table carried an error, which counts as success.
        If Reg Is Nothing Then
            Return "0"
        End If

        With Reg
            ' Each field is read on its own, so a missing or null column blanks only that output.
            Try
                cod_error = Reg("cod_error")
            Catch ex As Exception
            End Try
            Try
                GlsError = Reg("gls_error")
            Catch ex As Exception
            End Try
            Try
                SrcError = Reg("src_error")
            Catch ex As Exception
            End Try
            Try
                WsError = Reg("ws_error")
            Catch ex As Exception
            End Try
            Try
                MetError = Reg("met_error")
            Catch ex As Exception
            End Try
            Try
                NumError = Reg("num_error")
            Catch ex As Exception
            End Try
        End With

        ' The code is returned as stored, for example "-2" from ComponeMensajeError.
        Return cod_error

    End Function
    ''' <summary>
    ''' Formats every matching node as currency. The currency code is taken from a sibling element
    ''' named NomParametroMoneda. It returns 0 when all nodes are done and -1 on the first failure.
    ''' </summary>
    Public Function FormatearMonedaXML(ByRef objXML As XmlDataDocument, ByVal NomParametro As String, Optional ByVal NomParametroMoneda As String = "PESOS", Optional ByVal Simbolo As Boolean = True) As Integer

        'recorre nodos y formateas monto
        Dim Node As XmlNode
        Dim NodeParent As XmlNode
        Dim MonedaActual As String = NomParametroMoneda
        Dim ln_cantidad As Integer = 0
        Try

            objXML.DataSet.EnforceConstraints = False

            For Each Node In objXML.SelectNodes("//" & NomParametro)
                NodeParent = Node.ParentNode
                Try
                    ' When the parent has no such child, the lookup returns Nothing and the
                    ' InnerText call throws. A name of "nom_moneda" then means PESOS; any other
                    ' name is itself used as the currency code, so a caller can pass "UF"
                    ' directly.
                    MonedaActual = NodeParent(NomParametroMoneda).InnerText
                Catch ex As Exception
                    'Si no existe el parametro en el XML viene en formato PESOS
                    MonedaActual = IIf(NomParametroMoneda = "nom_moneda", "PESOS", NomParametroMoneda)
                End Try
                'Procesamiento en lote: recorre todas las filas
                Node.InnerText = formatearMoneda(Node.InnerText, MonedaActual, Simbolo)
            Next

            ' ln_cantidad is never incremented, so success always returns 0.
            Return ln_cantidad

        Catch myex As Exception
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Nothing, DBNull, "" and "0" all give "0". Other values have their separator matched to the
    ''' current culture, are read as a Decimal, and are formatted for the currency using
    ''' CultuIdioma's grouping and decimal symbols.
    ''' </summary>
    Private Function FormatearMoneda(ByVal value As Object, ByVal formato As String, Optional ByVal Simbolo As Boolean = True, Optional ByVal CultuIdioma As String = "es-CL") As String

        Dim iDecimal As Decimal
        Dim SimbDecimal As String

        SimbDecimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator

        'si el valor objeto es nothing o vacio, retorna cero
        If IsNothing(value) Or value Is DBNull.Value Then
            Return "0"
        End If

        If value.ToString = "" Or value.ToString = "0" Then
            Return "0"
        End If

        ' Commas or dots are all turned into the current culture's decimal symbol before
        ' conversion, so input written with either separator parses the same way.
        If SimbDecimal = "." Then
            iDecimal = Convert.ToDecimal(value.ToString.Replace(",", "."))
        Else
            iDecimal = Convert.ToDecimal(value.ToString.Replace(".", ","))
        End If

        Dim FormatoNumero As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo(CultuIdioma, False).NumberFormat
        Dim ValorRetorno As String
        ' With es-CL numbers, 1234567 in PESOS gives "$ 1.234.567" and 25.5 in UF gives "UF
        ' 25,5000". Any other code uses the US$ pattern with two decimals.
        Select Case formato
            Case "PESOS"
                If Simbolo Then
                    ValorRetorno = iDecimal.ToString("$ #,##0;$-#,##0;Zero", FormatoNumero)
                Else
                    ValorRetorno = iDecimal.ToString("#,##0;-#,##0;Zero", FormatoNumero)
                End If
            Case "UF"
                If Simbolo Then
                    ValorRetorno = iDecimal.ToString("UF #,##0.0000;UF-#,##0.0000;Zero", FormatoNumero)
                Else
                    ValorRetorno = iDecimal.ToString("#,##0.0000; -#,##0.0000;Zero", FormatoNumero)
                End If
            Case Else
                If Simbolo Then
                    ValorRetorno = iDecimal.ToString("US$ #,##0.00;US$-#,##0.00;Zero", FormatoNumero)
                Else
                    ValorRetorno = iDecimal.ToString("#,##0.00; -#,##0.00;Zero", FormatoNumero)
                End If
        End Select

        Return ValorRetorno

    End Function

    ''' <summary>
    ''' Funcion q calcula la edad del cliente Pasivo
    ''' </summary>
    ''' <param name="dia">dia de nacimiento pasivo </param>
    ''' <param name="mes">mes de nacimiento pasivo</param>
    ''' <param name="ano">año de nacimiento pasivo</param>
    Public Function CalcularEdad(ByVal dia As Integer, ByVal mes As Integer, ByVal ano As Integer) As Integer
        Dim edad As Integer
        ' Subtracts the birth year from the current year, then takes one off when the birthday has
        ' not yet come this year. For example, with a birth month of 8 and a current month of 3,
        ' the result is the year difference minus one.
        edad = DateTime.Now.Year - ano
        If DateTime.Now.Month < mes Or (DateTime.Now.Month = mes And DateTime.Now.Day < dia) Then
            edad -= 1
        End If
        Return edad
    End Function

    ''' <summary>
    ''' funcion que valida si un valor corresponde a expression regular indicada
    ''' </summary>
    Public Function ValidarExpresionRegular(ByVal expresion As String, ByVal valor As String) As Boolean
        ' True when the pattern matches anywhere in the value; whole-value matching needs ^ and $
        ' in the pattern. An invalid pattern makes the Regex constructor throw ArgumentException.
        Dim RegexObj As Regex = New Regex(expresion)
        Dim MatchResults As MatchCollection = RegexObj.Matches(valor)
        If MatchResults.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
