Imports System.Xml

' The helpers that 007's and 009's Libreria both have, under the same rules: ComunesLibreriaTests
' and BraretixLibreriaTests inherit these cases, each on its own part's Libreria.
Public MustInherit Class LibreriaCompartidaTests(Of T As New)
    Protected ReadOnly Libreria As Object = New T()

    Protected Shared Function Doc(ByVal xml As String) As XmlDataDocument
        Dim d As New XmlDataDocument()
        d.LoadXml(xml)
        Return d
    End Function

    Protected Shared Function Textos(ByVal d As XmlNode, ByVal nombre As String) As String
        Return String.Join("|", d.SelectNodes("//" & nombre).Cast(Of XmlNode).Select(Function(n) n.InnerText))
    End Function

    <Theory>
    <InlineData("12.345.678-5", True)>
    <InlineData("12345678-4", False)>
    <InlineData("6-k", True)>
    <InlineData("7920-0", True)>
    <InlineData("0", False)>
    <InlineData("000-0", False)>
    <InlineData("5", False)>
    Public Sub ValidarRut(ByVal rut As String, ByVal esperado As Boolean)
        Assert.Equal(esperado, Libreria.ValidarRut(rut))
    End Sub

    <Theory>
    <InlineData("12345678", "5")>
    <InlineData("6", "K")>
    <InlineData("7920", "0")>
    <InlineData("0", "")>
    <InlineData("12a", "")>
    Public Sub CalculaDVRUT(ByVal cuerpo As String, ByVal dv As String)
        Assert.Equal(dv, Libreria.CalculaDVRUT(cuerpo))
    End Sub

    <Fact>
    Public Sub FormatoYPartesDelRut()
        Assert.Equal("12.345.678-5", Libreria.FormatearRut("123456785"))
        Assert.Equal("12.345.678-5", Libreria.FormatearRut(" 12.345.678-5"))
        Assert.Equal("1-9", Libreria.FormatearRut("19"))
        Assert.Equal("123456785", Libreria.DesFormatearRut("12.345 .678-5"))
        Assert.Equal("12345678", Libreria.ObtRutParteNum("123456785"))
        Assert.Equal("5", Libreria.ObtRutParteDV("123456785"))
    End Sub

    ' Dates are dd/MM/yyyy as the es-CL pages read them.
    <Theory>
    <InlineData("31/12/2005", True)>
    <InlineData("12/31/2005", False)>
    <InlineData("1/1/2005", False)>
    <InlineData("aa/12/2005", False)>
    Public Sub ValidarFecha(ByVal fecha As String, ByVal esperado As Boolean)
        Using New Cultura()
            Assert.Equal(esperado, Libreria.ValidarFecha(fecha))
        End Using
    End Sub

    <Fact>
    Public Sub RutYRellenoEnXml()
        Dim d = Doc("<r><rut>123456785</rut><x><rut>19</rut></x><n>42</n></r>")
        Assert.Equal("0", Libreria.FormatearRUTXML(d, "rut"))
        Assert.Equal("12.345.678-5|1-9", Textos(d, "rut"))
        Assert.Equal("-1", Libreria.FormatearRUTXML(Doc("<r><rut/></r>"), "rut"))
        Assert.Equal("0", Libreria.FormatoCampoXML(d, "n", 5, "0", "D"))
        Assert.Equal("00042", Textos(d, "n"))
        Libreria.FormatoCampoXML(d, "n", 7, "*", "I")
        Libreria.FormatoCampoXML(d, "n", 9, "#", "X")
        Assert.Equal("00042**", Textos(d, "n"))
    End Sub

    <Fact>
    Public Sub LecturaDeXmlYContexto()
        Dim ds As DataSet = Libreria.ComponeMensajeError("texto", "s", "t", "w", "m", "7")
        Assert.Equal("texto", Libreria.GetParametroXMLDs(ds, "gls_error"))
        Assert.Equal("", Libreria.GetParametroXMLDs(ds, "nada"))
        Assert.Equal("-1", Libreria.GetParametroXMLDs(Nothing, "gls_error"))
        Assert.Equal("b", Libreria.GetParametroXMLString("<r><x><a>b</a></x></r>", "a"))
        Assert.Equal("-1", Libreria.GetParametroXMLString("no es xml", "a"))
        Dim sesion As New DataSet()
        sesion.ReadXml(New IO.StringReader("<d><usuario1><ctxID>A</ctxID><ctx_valor>1</ctx_valor></usuario1>" &
                                           "<usuario1><ctxID>B</ctxID><ctx_valor>2</ctx_valor></usuario1></d>"))
        Assert.Equal("2", Libreria.RecuperarVariableSesion(sesion, "B"))
        Assert.Equal("", Libreria.RecuperarVariableSesion(sesion, "C"))
        Assert.True(Libreria.VerificaContexto(sesion))
        Assert.False(Libreria.VerificaContexto(ds))
    End Sub

    <Fact>
    Public Sub ErrorCompuestoSeLeeConRevisaErrores()
        Dim gls = "", src = "", ws = "", met = "", num = ""
        Dim ds As DataSet = Libreria.ComponeMensajeError("falla", "origen", "destino", "servicio", "metodo", "-7")
        Assert.Equal("-7", Libreria.RevisaErrores(ds, gls, src, ws, met, num))
        Assert.Equal("falla|origen|servicio|metodo|", String.Join("|", gls, src, ws, met, num))
        Try
            Throw New InvalidOperationException("se cayó")
        Catch ex As Exception
            ds = Libreria.ComponeMensajeError(ex, "Com_Libreria", "Prueba")
        End Try
        Assert.Equal("-2", Libreria.RevisaErrores(ds, gls, src, ws, met, num))
        Assert.Equal("se cayó|Com_Libreria|Prueba", String.Join("|", gls, ws, met))
        Assert.Equal("ErrorCompuestoSeLeeConRevisaErrores", Libreria.GetParametroXMLDs(ds, "tgt_error"))
    End Sub
End Class
