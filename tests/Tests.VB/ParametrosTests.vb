Imports System.Xml

' Parametros of 007 (in Com_Navegador.ascx.vb) and of 009: the XML every service call sends.
Public Class ParametrosTests
    Private Shared Function Nuevo(ByVal parte As String) As Object
        ' Nuevo returns Object, so the calls below bind late. One test body can then drive both
        ' classes through members of the same name.
        If parte = "007" Then Return New COMUNES.Parametros()
        Return New BRARETIX.Parametros()
    End Function

    <Theory>
    <InlineData("007")>
    <InlineData("009")>
    Public Sub GeneraDocXMLEnOrdenYEscapado(ByVal parte As String)
        Dim p = Nuevo(parte)
        p.Agregar("ORDID", "7")
        p.Agregar("MOTIVO", "<rechazo>a & ""b""</rechazo>")
        ' A repeated name is kept as a second element after the first. A Nothing value gives an
        ' empty <ORDID></ORDID>.
        p.Agregar("ORDID", Nothing)
        Dim xml As String = p.GeneraDocXML("parametros")
        Assert.Equal("<?xml version='1.0' encoding='iso-8859-1'?><parametros><ORDID>7</ORDID>" &
                     "<MOTIVO>&lt;rechazo&gt;a &amp; ""b""&lt;/rechazo&gt;</MOTIVO><ORDID></ORDID></parametros>", xml)
        Dim d As New XmlDocument()
        d.LoadXml(xml)
        Assert.Equal("<rechazo>a & ""b""</rechazo>", d.SelectSingleNode("/parametros/MOTIVO").InnerText)
    End Sub

    <Theory>
    <InlineData("007")>
    <InlineData("009")>
    Public Sub VacioYLimpiarDanRaizVacia(ByVal parte As String)
        Dim p = Nuevo(parte)
        Assert.Equal("<?xml version='1.0' encoding='iso-8859-1'?><parametros />", p.GeneraDocXML("parametros"))
        p.Agregar("IDTEMA", "1")
        ' Limpiar drops IDTEMA, so only tmaID appears. GeneraXML returns a node with no
        ' declaration, unlike GeneraDocXML.
        p.Limpiar()
        p.Agregar("tmaID", "2")
        Assert.Equal("<error><tmaID>2</tmaID></error>", p.GeneraXML("error").OuterXml)
        p.Limpiar()
        Assert.Equal("<?xml version='1.0' encoding='iso-8859-1'?><parametros />", p.GeneraDocXML("parametros"))
    End Sub
End Class
