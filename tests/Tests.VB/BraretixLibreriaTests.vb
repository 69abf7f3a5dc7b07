Imports System.Xml

' 009_BRARETIX Libreria: the helpers that need no service.
Public Class BraretixLibreriaTests
    Inherits LibreriaCompartidaTests(Of BRARETIX.Libreria)
    Private ReadOnly Libr As New BRARETIX.Libreria()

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
    Public Sub MontosEnXml()
        Using New Cultura() ' es-CL pages
            Dim d = Doc("<r><m>1234567</m><m>0</m></r>")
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
