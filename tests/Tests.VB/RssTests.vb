Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.ServiceModel.Syndication
Imports System.Xml
Imports NegocioJalvizo

' The rejected orders the feeds show, put in the database once for the feed tests: published
' through 002's Service and answered through SymeLio as the Windows service (or, for state 5, a
' channel) does. Keys are the states given; "otro" is another user's, "1" stays pending.
Public Class RssDatos
    ''' <summary>
    ''' Unique for each fixture, so the cuenta=&lt;user&gt; feed lists only this fixture's orders.
    ''' The "otro" order belongs to "otro" plus this user.
    ''' </summary>
    Public ReadOnly Usuario As String = "usr" & Unico() & "@agencia.cl"
    Public ReadOnly Nro As New Dictionary(Of String, String)
    Public ReadOnly Id As New Dictionary(Of String, String)

    Public Sub New()
        Dim compania As Integer = NuevaCompania(), u As String = Unico()
        ' Each key becomes an order number of the form key plus the suffix. Only "20" gets two
        ' lines, which its reason names by their stored ids. The others have no lines of their
        ' own.
        For Each k As String In {"20", "21", "24", "5", "otro", "1", "10"}
            Nro(k) = k & "-" & u
            Id(k) = PublicarOrden(compania, If(k = "otro", "otro" & Usuario, Usuario), Nro(k), "",
                If(k = "20", {Linea("A" & u, "P1", 21), Linea("B" & u, "P2", 22)}, New DetalleOrden() {})).ID.ToString()
        Next
        Dim det() As String = DetIds(CLng(Id("20")))
        ' 20 is answered with line reasons, 21 and 24 with order reasons, and "otro" as 22. 10 is
        ' accepted with no reason. "1" is left pending.
        Responder(Id("20"), "20", Rechazo(Nothing, det(0), "No exhibido uno", det(1), "No exhibido dos"))
        Responder(Id("21"), "21", Rechazo("Tarifa no vigente"))
        Responder(Id("24"), "24", Rechazo("Datos insuficientes: falta el contrato"))
        Responder(Id("otro"), "22", Rechazo("Otro usuario"))
        Responder(Id("10"), "10")
        ' State 5 and its reason arrive together in one call to ACTUALIZAR_ORDENES_PUBLICIDAD, not
        ' through Responder.
        Call New ServWinJalviZoInitiative.SWInitiative.SWInitiative().ACTUALIZAR_ORDENES_PUBLICIDAD(Parametros("ORDID", Id("5"), "ESTADO", "5", "MOTIVO", Rechazo("Spot fuera de norma")))
    End Sub
End Class

' The four rss.aspx sites (003-006) on the running host.
Public Class RssTests
    Implements IClassFixture(Of RssDatos)
    Private ReadOnly d As RssDatos

    Public Sub New(ByVal datos As RssDatos)
        ' Through IClassFixture, xUnit builds RssDatos once for the class and hands the same
        ' instance to every test.
        d = datos
    End Sub

    ' The feed as a feed reader takes it (valid RSS 2.0), its items by the order id of their link.
    Private Shared Function Feed(ByVal parte As String, ByVal consulta As String) As Dictionary(Of String, SyndicationItem)
        Using wc As New WebClient()
            Dim doc As New XmlDocument()
            doc.Load(New MemoryStream(wc.DownloadData(Sitio & "/rss" & parte & "/rss.aspx?" & consulta)))
            Assert.StartsWith("text/xml", wc.ResponseHeaders("Content-Type"))
            ' The XPath asks for an rss element with version 2.0 whose channel has non-empty
            ' title, link and description.
            Assert.NotNull(doc.SelectSingleNode("/rss[@version='2.0']/channel[title!='' and link!='' and description!='']"))
            ' Items are keyed by their link with "?orden=" removed, so a link "?orden=42" keys as
            ' "42". ToDictionary fails on two items with the same link, and Single fails on an
            ' item without exactly one link.
            Return SyndicationFeed.Load(New XmlNodeReader(doc)).Items.ToDictionary(Function(i) i.Links.Single().Uri.OriginalString.Replace("?orden=", ""))
        End Using
    End Function

    ' cuenta=all holds every rejected order (not the pending or accepted ones), orden=<id> that
    ' order, cuenta=<user> the user's rejected orders, whose items it returns.
    Private Function DelUsuario(ByVal parte As String) As Dictionary(Of String, SyndicationItem)
        Dim todas = Feed(parte, "cuenta=all")
        Assert.All({"20", "21", "24", "5", "otro"}, Sub(k) Assert.Contains(d.Id(k), todas.Keys))
        Assert.DoesNotContain(d.Id("1"), todas.Keys)
        Assert.DoesNotContain(d.Id("10"), todas.Keys)
        ' orden=<id> alone gives just that order's item.
        Assert.Equal({d.Id("21")}, Feed(parte, "orden=" & d.Id("21")).Keys)
        Dim items = Feed(parte, "cuenta=" & Uri.EscapeDataString(d.Usuario))
        ' Both sides are sorted because the feed's item order is not asserted. The "otro" order
        ' must not appear for this user.
        Assert.Equal({"20", "21", "24", "5"}.Select(Function(k) d.Id(k)).OrderBy(Function(s) s), items.Keys.OrderBy(Function(s) s))
        Return items
    End Function

    Private Shared Function Texto(ByVal i As SyndicationItem) As String
        ' Feeds that leave out the description compare as "".
        Return If(i.Summary Is Nothing, "", i.Summary.Text)
    End Function

    <Fact>
    Public Sub Feed003ExplicaSegunRssTipo()
        Dim f = DelUsuario("003")
        Dim desc = Function(k As String) Texto(f(d.Id(k)))
        Assert.Equal("Orden " & d.Nro("20") & " rechazada (20) a Resp " & d.Nro("20"), f(d.Id("20")).Title.Text)
        ' The publish date is the ORD_FEC that PublicarOrden sends.
        Assert.Equal("2025-12-15 10:30", f(d.Id("21")).PublishDate.ToString("yyyy-MM-dd HH:mm"))
        Assert.Contains("La orden " & d.Nro("21") & " del cliente Cliente " & d.Nro("21") & " ha sido rechazada por el canal Soporte " & d.Nro("21"), desc("21"))
        ' rss_tipo 1: the lines not aired, then the foot; 2: the reason translated.
        Assert.Matches("(?s)No exhibido (uno|dos)<br><br>.*No exhibido (uno|dos)<br><br>Debe revisar", desc("20"))
        ' In feed 003 the translated reason follows a line feed and ends with a double <br>.
        Assert.EndsWith(vbLf & "Tarifa no vigente<br><br>", desc("21"))
        Assert.EndsWith(vbLf & "Spot fuera de norma<br><br>", desc("5"))
        Assert.EndsWith(vbLf & "Datos insuficientes: falta el contrato<br><br>", desc("24"))
        ' cuenta and orden together: that order of the user.
        Assert.Equal({d.Id("24")}, Feed("003", "cuenta=" & Uri.EscapeDataString(d.Usuario) & "&orden=" & d.Id("24")).Keys)
    End Sub

    <Fact>
    Public Sub Feed004ExplicaSegunEstado()
        Dim f = DelUsuario("004")
        Dim desc = Function(k As String) Texto(f(d.Id(k)))
        Assert.Equal("Orden " & d.Nro("24") & " Rechazada (24) a Resp " & d.Nro("24"), f(d.Id("24")).Title.Text)
        ' Feed 004 dates its items near the current time, within an hour either side.
        Assert.InRange(f(d.Id("24")).PublishDate, DateTimeOffset.Now.AddHours(-1), DateTimeOffset.Now.AddHours(1))
        Dim cabeza = Function(k As String) "La orden " & d.Nro(k) & " del cliente Cliente " & d.Nro(k) & " ha sido rechazada por el canal Soporte " & d.Nro(k) & " por: <br><br>"
        ' 20: the lines not aired and what to do; 5, 21-24: the reason translated, not its markup.
        Assert.Matches("^" & cabeza("20") & "[^<]*No exhibido (uno|dos)<br><br>[^<]*No exhibido (uno|dos)<br><br>Debe revisar la exhibición de los programas antes descritos y generar un Anula/Reemplaza.$", desc("20"))
        Assert.Equal(cabeza("21") & "Tarifa no vigente<br><br>", desc("21"))
        Assert.Equal(cabeza("5") & "Spot fuera de norma<br><br>", desc("5"))
        Assert.Equal(cabeza("24") & "Datos insuficientes: falta el contrato<br><br>", desc("24"))
    End Sub

    <Fact>
    Public Sub Feed005ExplicaLosEstados20Y5()
        Dim f = DelUsuario("005")
        ' Feed 005's title has no state code and no representative.
        Assert.Equal("Orden " & d.Nro("5") & " Rechazada", f(d.Id("5")).Title.Text)
        Assert.InRange(f(d.Id("5")).PublishDate, DateTimeOffset.Now.AddHours(-1), DateTimeOffset.Now.AddHours(1))
        Assert.Matches("^[^<]*No exhibido (uno|dos)<br><br>[^<]*No exhibido (uno|dos)<br><br>$", Texto(f(d.Id("20"))))
        Assert.Equal("Spot fuera de norma<br><br>", Texto(f(d.Id("5"))))
        ' Feed 005 explains only states 20 and 5, so orders 21 and 24 have empty descriptions.
        Assert.Equal({"", ""}, {Texto(f(d.Id("21"))), Texto(f(d.Id("24")))})
    End Sub

    <Fact>
    Public Sub Feed006ExplicaLasExhibicionesNoRealizadas()
        Dim f = DelUsuario("006")
        Assert.Equal("Orden " & d.Nro("20") & " Rechazada", f(d.Id("20")).Title.Text)
        Assert.InRange(f(d.Id("20")).PublishDate, DateTimeOffset.Now.AddHours(-1), DateTimeOffset.Now.AddHours(1))
        ' Feed 006 ends each line not aired with a single <br>.
        Assert.Matches("^[^<]*No exhibido (uno|dos)<br>[^<]*No exhibido (uno|dos)<br>$", Texto(f(d.Id("20"))))
        Assert.Equal({"", "", ""}, {Texto(f(d.Id("21"))), Texto(f(d.Id("5"))), Texto(f(d.Id("24")))})
    End Sub

    <Fact>
    Public Sub SinParametrosEsUnaPaginaConSuFormulario()
        ' Without a query string, each site serves its HTML page with form1 and no RSS.
        For Each parte As String In {"003", "004", "005", "006"}
            Using wc As New WebClient()
                Dim html As String = wc.DownloadString(Sitio & "/rss" & parte & "/rss.aspx")
                Assert.StartsWith("text/html", wc.ResponseHeaders("Content-Type"))
                Assert.Contains("id=""form1""", html)
                Assert.DoesNotContain("<rss", html)
            End Using
        Next
    End Sub
End Class
