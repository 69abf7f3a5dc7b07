Imports System.Web.UI.WebControls
Imports BRARETIX

' 009_BRARETIX against the running host (./start): the List* drop-downs and session helpers through
' its proxies (the Gartebex replacement, URLs in App.config), its page bases in /Ejemplos/BRARETIX.
Public Class BraretixServiciosTests
    Private ReadOnly Libr As New Libreria()

    ' The list that llenar fills, as "value=text ...".
    Private Shared Function Lista(ByVal llenar As Action(Of DropDownList)) As String
        Dim d As New DropDownList
        llenar(d)
        Return ComunesServiciosTests.Items(d)
    End Function

    <Fact>
    Public Sub CadaListaSeEnlazaConSusColumnas()
        Assert.Equal("SCL=Santiago VAP=Valparaíso", Lista(Sub(d) Libr.ListarCuidades("AppFront", "PRUEBA", "", Nothing, Nothing, d, "10")))
        Assert.Equal("PRO=Providencia NUN=Ñuñoa", Lista(Sub(d) Libr.ListarComunas("AppFront", "PRUEBA", "", Nothing, Nothing, d, "SCL")))
        Assert.Equal("1=Tope diario 2=Horario prime", Lista(Sub(d) Libr.ListarReglasXConvenio("AppFront", "PRUEBA", "", Nothing, Nothing, d, "10")))
        Assert.Equal("2=Nómina de órdenes", Lista(Sub(d) Libr.ListarPlantillaCapturaXConvenio("AppFront", "PRUEBA", "", Nothing, Nothing, d, "10", "OR")))
        Assert.Equal("AVI=Avisos ORD=Órdenes", Lista(Sub(d) Libr.ListarServiciosXConvenio("AppFront", "PRUEBA", "", Nothing, Nothing, "", d, "10")))
        Assert.Equal("FAC=Factura BOL=Boleta", Lista(Sub(d) Libr.ListarDocumentosXConvenio("AppFront", "PRUEBA", "", Nothing, Nothing, "", d, "10")))
        Assert.Equal("TV=Televisión RAD=Radio PRE=Prensa", Lista(Sub(d) Libr.ListarCodigos("AppFront", "PRUEBA", "SES-0003", Nothing, Nothing, "MEDIO", d)))
    End Sub

    <Fact>
    Public Sub UnSoloElementoQuedaComoEtiqueta()
        Dim llenar As Action(Of DropDownList, Label)() = {
            Sub(d, l) Libr.ListarServiciosXConvenio("AppFront", "PRUEBA", "", Nothing, Nothing, "", d, "20", lblLista:=l),
            Sub(d, l) Libr.ListarDocumentosXConvenio("AppFront", "PRUEBA", "", Nothing, Nothing, "", d, "20", lblLista:=l),
            Sub(d, l) Libr.ListarCodigos("AppFront", "PRUEBA", "SES-0003", Nothing, Nothing, "MONEDA", d, lblLista:=l)}
        For Each accion In llenar
            Dim d As New DropDownList, l As New Label With {.Visible = False}
            accion(d, l)
            Assert.True(l.Visible AndAlso Not d.Visible)
            Assert.Equal(d.Items(0).Text, l.Text)
        Next
        Dim varios As New DropDownList, etiqueta As New Label With {.Visible = False}
        Libr.ListarCodigos("AppFront", "PRUEBA", "SES-0003", Nothing, Nothing, "MEDIO", varios, lblLista:=etiqueta)
        Assert.True(varios.Visible AndAlso Not etiqueta.Visible)
    End Sub

    <Fact>
    Public Sub ContextoDeSesionSeGuardaYSeLimpiaPorNombre()
        Libr.AgregaDatosSession("SES-0005", "Orden", "glosa")
        Assert.Equal("TV", Libr.RecuperarVariableSesion(Libr.AgregaDatosSession("SES-0005", "Filtro", "TV"), "Filtro"))
        Dim ds As DataSet = Libr.LimpiarContextoSesion("SES-0005", "Filtro")
        Assert.Equal("", Libr.RecuperarVariableSesion(ds, "Filtro"))
        Assert.Equal("glosa", Libr.RecuperarVariableSesion(ds, "Orden"))
        Assert.Equal("-1", Libr.RevisaErrores(Libr.AgregaDatosSession("NADA", "Orden", "x"), "", "", "", "", ""))
    End Sub

    <Fact>
    Public Sub PaginasSobreSbSesionYSBSesionMiddle()
        Dim v As New Visita
        Assert.Null(v.Pedir("/Ejemplos/BRARETIX/Sesion.aspx?pasa=si&ex=SES-0004"))
        Assert.Equal("mrojas María Rojas OPE 2 20", v.Etiqueta("lblUsuario"))
        Assert.Contains("<option value=""TAL"">Talcahuano</option>", v.Html)
        Assert.Equal("Parrillas", v.Etiqueta("lblServicios"))
        Assert.Null(v.Pedir("/Ejemplos/BRARETIX/Middle.aspx"))
        Assert.Equal("mrojas 102 OPE 502 77654321-K 2 20 20", v.Etiqueta("lblUsuario"))
    End Sub

    <Fact>
    Public Sub SinSesionValidaVaDondeLaMandaErrores()
        Dim v As New Visita
        Assert.Equal("/Ejemplos/BRARETIX/Error.aspx", v.Pedir("/Ejemplos/BRARETIX/Sesion.aspx?pasa=si&ex=NADA"))
        Assert.Null(v.Pedir("/Ejemplos/BRARETIX/Error.aspx"))
        Assert.Contains("un error", v.Html)
        Assert.Equal("/Ejemplos/BRARETIX/SinAcceso.aspx", New Visita().Pedir("/Ejemplos/BRARETIX/Middle.aspx"))
        Assert.Null(v.Pedir("/Ejemplos/BRARETIX/SinAcceso.aspx"))
        Assert.Contains("No tiene acceso", v.Html)
    End Sub
End Class
