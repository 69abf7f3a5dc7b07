Imports System.Configuration
Imports System.Web.UI.WebControls
Imports COMUNES
Imports COMUNES.TBIL

' Example host pages for COMUNES (007): Com_Navegador's checkpoints and Com_MsgError, against the
' outside services that stubs/gartebex replaces. The session id arrives once as ?ex=<id>.
Public Class Pagina
    Inherits System.Web.UI.Page

    Protected navegador As Com_Navegador
    Protected msgError As Com_MsgError

    ' The navigator takes its stack from the session's context values (ValidarSesion's usuario1 rows).
    Private Sub Cargar(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Request("ex") <> "" Then Session("sesID") = Request("ex")
        Dim param As New Parametros
        param.Agregar("sesID", Session("sesID"))
        Dim ds As DataSet = New Usuarios.Gartebex_Usuarios().ValidarSesion(ConfigurationSettings.AppSettings("BD"), param.GeneraDocXML("parametros"))
        navegador.Inicializa(Session("sesID"), ds, msgError, "AppFront", "EJEMPLO")
    End Sub

End Class

Public Class Inicio
    Inherits Pagina

    Protected ddlMedios As DropDownList
    Protected WithEvents btnIr, btnLimpiar, btnIrLimpiando As Button

    Private Sub Listar(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not IsPostBack Then Call New Libreria().ListarCodigos("AppFront", "EJEMPLO", Session("sesID"), Response, msgError, "MEDIO", ddlMedios)
    End Sub

    Private Sub btnIr_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnIr.Click
        navegador.Redirige("Destino.aspx", True, False)
    End Sub

    Private Sub btnLimpiar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLimpiar.Click
        navegador.Limpiar()
    End Sub

    Private Sub btnIrLimpiando_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnIrLimpiando.Click
        navegador.RedirigeLimpiando("Destino.aspx", False)
    End Sub

End Class

Public Class Destino
    Inherits Pagina

    Protected WithEvents btnVolver As Button

    Private Sub btnVolver_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVolver.Click
        navegador.Volver(False)
    End Sub

End Class
