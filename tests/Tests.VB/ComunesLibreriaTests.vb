Imports System.Globalization
Imports System.Xml

' 007_COMUNES Libreria: the helpers that need no service.
Public Class ComunesLibreriaTests
    Inherits LibreriaCompartidaTests(Of COMUNES.Libreria)
    Private ReadOnly Libr As New COMUNES.Libreria()

    ' FormatearItem dispatches to each formatter; the pages run in es-CL.
    <Theory>
    <InlineData("1234567", "MONTO", "1.234.567")>
    <InlineData("123456785", "RUT", "12.345.678-5")>
    <InlineData("1234.5", "NUMERO", "1.234,50")>
    <InlineData("20020102", "FECHA", "02/01/2002")>
    <InlineData("143005", "HORA", "14:30:05")>
    <InlineData("abc", "OTRO", "abc")>
    Public Sub FormatearItem(ByVal valor As String, ByVal tipo As String, ByVal esperado As String)
        Using New Cultura()
            Assert.Equal(esperado, Libr.FormatearItem(valor, tipo))
        End Using
    End Sub

    ' es-CL input, as the pages pass it.
    <Theory>
    <InlineData("0", "0")>
    <InlineData("1234567,6", "1.234.568")>
    <InlineData("abc", "abc")>
    Public Sub FormatearMontoRamas(ByVal monto As String, ByVal esperado As String)
        Using New Cultura()
            Assert.Equal(esperado, Libr.FormatearMonto(monto))
        End Using
    End Sub

    <Fact>
    Public Sub MonedaExcelYLimpiaFormato()
        Using New Cultura() ' es-CL in, es-CO currency out
            Assert.Equal(1234.5D.ToString("C", New CultureInfo("es-CO")), Libr.FormatearMontoMoneda("1234,5"))
            Assert.Equal("abc", Libr.FormatearMontoMoneda("abc"))
            Assert.Equal("1234,56", Libr.FormatearNumeroExcel("1234.56"))
            Assert.Equal(1234.5D, Libr.LimpiaFormato("$1.234,5"))
            Assert.Equal(0D, Libr.LimpiaFormato("x"))
        End Using
    End Sub

    <Fact>
    Public Sub CambioDeBase()
        Assert.Equal("21I3V9", Libr.Dec2Any(123456789, 36))
        Assert.Equal(123456789L, Libr.Any2Dec("21i3v9", 36))
        Assert.Equal("", Libr.Dec2Any(0, 36))
        Assert.Throws(Of ArgumentException)(Function() Libr.Dec2Any(-1, 36))
        Assert.Throws(Of ArgumentException)(Function() Libr.Dec2Any(5, 1))
        Assert.Throws(Of ArgumentException)(Function() Libr.Any2Dec("G", 16))
        Dim d = Doc("<r><t>1295</t><t>x</t></r>")
        Assert.Equal("-1", Libr.ConstruirTraking(d, "t"))
        Assert.Equal("ZZ", d.SelectSingleNode("//t").InnerText)
    End Sub

    <Fact>
    Public Sub MontosYFechasEnXml()
        Using New Cultura() ' node text is en-US; output follows the es-CL pages
            Dim d = Doc("<r><m>1234567</m><m>1234.5</m></r>")
            Assert.Equal("0", Libr.FormatearMontoXML(d, "m", "MONTO"))
            Assert.Equal("1.234.567|1.235", Textos(d, "m"))
            d = Doc("<r><m>5</m><m>abc</m></r>")
            Assert.Equal("-1", Libr.FormatearMontoXML(d, "m"))
            Assert.Equal(5D.ToString("C", New CultureInfo("es-CO")), d.SelectSingleNode("//m").InnerText)
            Dim x As New XmlDocument()
            x.LoadXml("<r><m>1234567</m></r>")
            Assert.Equal("0", Libr.FormatearMontoDocXML(x, "m", "MONTO"))
            Assert.Equal("1.234.567", x.SelectSingleNode("//m").InnerText)
        End Using
        Dim f = Doc("<r><f>20020102</f><f>0</f><f/></r>")
        Assert.Equal("0", Libr.FormatearFechaXML(f, "f", "-"))
        Assert.Equal("02-01-2002||", Textos(f, "f"))
        Assert.Equal("-1", Libr.FormatearFechaXML(Doc("<r><f>x</f></r>"), "f", "/"))
        Dim g As New XmlDocument()
        g.LoadXml("<r><f>20020102</f><f>x</f></r>")
        Assert.Equal("-1", Libr.FormatearFechaDocXML(g, "f", "/"))
        Assert.Equal("02/01/2002", g.SelectSingleNode("//f").InnerText)
    End Sub

    <Fact>
    Public Sub ArmadoDeXml()
        Dim x As New XmlDocument()
        Libr.CreaRootXML(x, "raiz")
        Libr.AgregaElementoSinTexto(x, "/raiz", "vacio")
        Libr.AgregaElementoConTexto(x, "/raiz", "t", "a<b")
        Libr.AgregaElementoCDATA(x, "/raiz", "c", "x&y")
        Dim hijo As New XmlDocument()
        hijo.LoadXml("<h><i>1</i><i>2</i></h>")
        Libr.AgregaArbolXML(x, "/raiz", hijo, "//i", "lista")
        Assert.Equal("<raiz><vacio /><t>a&lt;b</t><c><![CDATA[x&y]]></c><lista><i>1</i><i>2</i></lista></raiz>", x.OuterXml)
    End Sub

    <Fact>
    Public Sub VariablesDeSesion()
        Dim ds As New DataSet()
        ds.ReadXml(New IO.StringReader("<d><usuario1><ctxID>A</ctxID><ctx_valor>1</ctx_valor></usuario1>" &
            "<usuario2><parID>P</parID><par_valor>9</par_valor></usuario2></d>"))
        Assert.Equal("", Libr.RecuperarVariableSesion(ds, "o'k"))
        Assert.Equal("9", Libr.RecuperarParametro(ds, "P"))
    End Sub

    <Fact>
    Public Sub ErroresLeeElCodigoCompuesto()
        Dim gls = "", src = "", ws = "", met = "", num = ""
        Assert.Equal("-2", Libr.RevisaErrores(Libr.ComponeMensajeError("g", "s", "t", "w", "m"), gls, src, ws, met, num))
        Dim ds = Libr.ComponeMensajeError("falla", "origen", "destino", "servicio", "metodo", "-7")
        Assert.Equal(-7, New COMUNES.TBIL.Errores().RevisarErrores(ds, Nothing, Nothing, "", "", True, False))
    End Sub

    <Fact>
    Public Sub RevisaErroresSinErrorYConFalla()
        Dim gls = "viejo", src = "", ws = "", met = "", num = ""
        Dim ok As New DataSet()
        ok.Tables.Add("usuario").Columns.Add("a")
        ok.Tables(0).Rows.Add("1")
        Assert.Equal("0", Libr.RevisaErrores(ok, gls, src, ws, met, num))
        Assert.Equal("", gls)
        Assert.Equal(0, New COMUNES.TBIL.Errores().RevisarErrores(ok, Nothing, Nothing, "", "", True, False))
        Assert.Equal("-2", Libr.RevisaErrores(Nothing, gls, src, ws, met, num))
        Assert.Equal("RevisaErrores", met)
    End Sub
End Class
