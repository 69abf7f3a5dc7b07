Imports System.Xml

' 009_BRARETIX Libreria: the helpers that need no service.
Public Class BraretixLibreriaTests
    Private ReadOnly Libr As New BRARETIX.Libreria()

    Private Shared Function Doc(ByVal xml As String) As XmlDataDocument
        Dim d As New XmlDataDocument()
        d.LoadXml(xml)
        Return d
    End Function

    Private Shared Function Textos(ByVal d As XmlNode, ByVal nombre As String) As String
        Return String.Join("|", d.SelectNodes("//" & nombre).Cast(Of XmlNode).Select(Function(n) n.InnerText))
    End Function

    ' Amounts arrive with a dot as decimal point; the pages run in es-CL.
    <Theory>
    <InlineData("1234567", "ANTIGUO", "1.234.567")>
    <InlineData("1234.4", "ANTIGUO", "1.234")>
    <InlineData("0", "ANTIGUO", "0")>
    <InlineData("1234.5", "EXCEL", "1234,5")>
    <InlineData("1234.5", "XSL", "1.234,50")>
    <InlineData("1234.5", "HTML", "1.234,50")>
    <InlineData("1234,5", "MONEDA", "$ 1.234,50")>
    <InlineData("1234.5", "GRILLA", "1234.5")>
    <InlineData("abc", "XSL", "abc")>
    Public Sub FormatearMonto(ByVal monto As String, ByVal para As String, ByVal esperado As String)
        Using New Cultura()
            Assert.Equal(esperado, Libr.FormatearMonto(monto, para))
        End Using
    End Sub

    ' Dates are dd/MM/yyyy as the es-CL pages read them.
    <Theory>
    <InlineData("31/12/2005", True)>
    <InlineData("12/31/2005", False)>
    <InlineData("1/1/2005", False)>
    <InlineData("aa/12/2005", False)>
    Public Sub ValidarFecha(ByVal fecha As String, ByVal esperado As Boolean)
        Using New Cultura()
            Assert.Equal(esperado, Libr.ValidarFecha(fecha))
        End Using
    End Sub

    <Fact>
    Public Sub CambioDeBase()
        Assert.Equal("FF", Libr.Dec2Any(255, 16))
        Assert.Equal(255L, Libr.Any2Dec("ff", 16))
        Assert.Equal("", Libr.Dec2Any(0, 36))
        Assert.Throws(Of ArgumentException)(Function() Libr.Dec2Any(-1, 36))
        Assert.Throws(Of ArgumentException)(Function() Libr.Any2Dec("9", 8))
        Assert.Throws(Of ArgumentException)(Function() Libr.Any2Dec("1", 37))
        Dim d = Doc("<r><t>1295</t><t>x</t></r>")
        Assert.Equal("-1", Libr.ConstruirTraking(d, "t"))
        Assert.Equal("ZZ|x", Textos(d, "t"))
    End Sub

    <Fact>
    Public Sub RutRellenoYMontosEnXml()
        Dim d = Doc("<r><rut>123456785</rut><x><rut>19</rut></x><n>42</n></r>")
        Assert.Equal("0", Libr.FormatearRUTXML(d, "rut"))
        Assert.Equal("12.345.678-5|1-9", Textos(d, "rut"))
        Assert.Equal("-1", Libr.FormatearRUTXML(Doc("<r><rut/></r>"), "rut"))
        Assert.Equal("0", Libr.FormatoCampoXML(d, "n", 5, "0", "D"))
        Libr.FormatoCampoXML(d, "n", 7, "*", "I")
        Libr.FormatoCampoXML(d, "n", 9, "#", "X")
        Assert.Equal("00042**", Textos(d, "n"))
        Using New Cultura() ' es-CL pages
            d = Doc("<r><m>1234567</m><m>0</m></r>")
            Assert.Equal("0", Libr.FormatearMontoXML(d, "m"))
            Assert.Equal("1.234.567|0", Textos(d, "m"))
        End Using
    End Sub

    ' FormatearMonedaXML: currency from the sibling named by the second argument; es-CL pages.
    <Fact>
    Public Sub FormatearMonedaXML()
        Using New Cultura()
            Dim d = Doc("<r><i><m>1234567</m><mon>PESOS</mon></i><i><m>1234.5</m><mon>UF</mon></i>" &
                        "<i><m>10,5</m><mon>USD</mon></i><i><m>0</m><mon>UF</mon></i><i><m>77</m></i></r>")
            Assert.Equal(0, Libr.FormatearMonedaXML(d, "m", "mon"))
            Assert.Equal("$ 1.234.567|UF 1.234,5000|US$ 10,50|0|US$ 77,00", Textos(d, "m"))
            d = Doc("<r><i><m>77</m></i><i><m>-5</m></i></r>")
            Libr.FormatearMonedaXML(d, "m", "nom_moneda", False)
            Assert.Equal("77|-5", Textos(d, "m"))
            d = Doc("<r><m>5</m><m>1,234.5</m></r>")
            Assert.Equal(-1, Libr.FormatearMonedaXML(d, "m"))
            Assert.Equal("$ 5|1,234.5", Textos(d, "m"))
        End Using
    End Sub

    <Fact>
    Public Sub LecturaDeXml()
        Dim ds = Libr.ComponeMensajeError("texto", "s", "t", "w", "m", "7")
        Assert.Equal("texto", Libr.GetParametroXMLDs(ds, "gls_error"))
        Assert.Equal("", Libr.GetParametroXMLDs(ds, "nada"))
        Assert.Equal("-1", Libr.GetParametroXMLDs(Nothing, "gls_error"))
        Assert.Equal("b", Libr.GetParametroXMLString("<r><x><a>b</a></x></r>", "a"))
        Assert.Equal("-1", Libr.GetParametroXMLString("no es xml", "a"))
        Dim sesion As New DataSet()
        sesion.ReadXml(New IO.StringReader("<d><usuario1><ctxID>A</ctxID><ctx_valor>1</ctx_valor></usuario1>" &
                                           "<usuario1><ctxID>B</ctxID><ctx_valor>2</ctx_valor></usuario1></d>"))
        Assert.Equal("2", Libr.RecuperarVariableSesion(sesion, "B"))
        Assert.Equal("", Libr.RecuperarVariableSesion(sesion, "C"))
        Assert.True(Libr.VerificaContexto(sesion))
        Assert.False(Libr.VerificaContexto(ds))
    End Sub

    <Fact>
    Public Sub ErrorCompuestoSeLeeConRevisaErrores()
        Dim gls = "", src = "", ws = "", met = "", num = ""
        Dim ds = Libr.ComponeMensajeError("falla", "origen", "destino", "servicio", "metodo", "-7")
        Assert.Equal("-7", Libr.RevisaErrores(ds, gls, src, ws, met, num))
        Assert.Equal("falla|origen|servicio|metodo|", String.Join("|", gls, src, ws, met, num))
        Try
            Throw New InvalidOperationException("se cayó")
        Catch ex As Exception
            ds = Libr.ComponeMensajeError(ex, "Com_Libreria", "Prueba")
        End Try
        Assert.Equal("-2", Libr.RevisaErrores(ds, gls, src, ws, met, num))
        Assert.Equal("se cayó|Com_Libreria|Prueba", String.Join("|", gls, ws, met))
        Assert.Equal("ErrorCompuestoSeLeeConRevisaErrores", Libr.GetParametroXMLDs(ds, "tgt_error"))
    End Sub

    ' The error row is the first row of the first non-empty table that has cod_error.
    <Fact>
    Public Sub RevisaErroresBuscaLaTablaDeError()
        Dim gls = "viejo", src = "", ws = "", met = "", num = ""
        Dim ds As New DataSet()
        ds.Tables.Add("vacia").Columns.Add("cod_error")
        ds.Tables.Add("datos").Columns.Add("a")
        ds.Tables(1).Rows.Add("1")
        Assert.Equal("0", Libr.RevisaErrores(ds, gls, src, ws, met, num))
        Assert.Equal("", gls)
        Dim t = ds.Tables.Add("error")
        t.Columns.Add("cod_error")
        t.Columns.Add("gls_error")
        t.Rows.Add("-3", "malo")
        t.Rows.Add("-4", "otro")
        Assert.Equal("-3", Libr.RevisaErrores(ds, gls, src, ws, met, num))
        Assert.Equal("malo", gls)
        Assert.Equal("0", Libr.RevisaErrores(Nothing, gls, src, ws, met, num))
    End Sub

    <Fact>
    Public Sub CalcularEdad()
        Dim hace30 = Date.Today.AddYears(-30)
        Assert.Equal(30, Libr.CalcularEdad(hace30.Day, hace30.Month, hace30.Year))
        Dim manana = hace30.AddDays(1)
        Assert.Equal(29, Libr.CalcularEdad(manana.Day, manana.Month, manana.Year))
    End Sub

    <Theory>
    <InlineData("^[0-9]+$", "123", True)>
    <InlineData("^[0-9]+$", "12a", False)>
    Public Sub ValidarExpresionRegular(ByVal expresion As String, ByVal valor As String, ByVal esperado As Boolean)
        Assert.Equal(esperado, Libr.ValidarExpresionRegular(expresion, valor))
    End Sub

    <Fact>
    Public Sub ExpresionRegularInvalidaLanza()
        Assert.Throws(Of ArgumentException)(Function() Libr.ValidarExpresionRegular("[", "x"))
    End Sub
End Class
