Imports System.Web.UI.WebControls

' Example host pages for BRARETIX (009): the page bases sbSesion and SBSesionMiddle and the List*
' drop-downs, against the outside services that stubs/gartebex replaces. The base's own Load handler
' runs first: it validates the session, and an invalid one is sent where Errores sends it.
Public Class Sesion
    Inherits BRARETIX.sbSesion

    Protected lblUsuario, lblServicios, lblDocumentos, lblCodigos As Label
    Protected ddlCiudades, ddlComunas, ddlServicios, ddlDocumentos, ddlPlantillas, ddlReglas, ddlCodigos As DropDownList

    ' The session arrives as ?pasa=si&ex=<id>.
    Private Sub Mostrar(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim ses As String = Session("sesID")
        lblUsuario.Text = usrID & " " & DsUsuario.Tables("Usuario").Rows(0)("usr_nombre") & " " & rolID & " " & capa & " " & conID
        objLib.ListarCuidades("AppFront", "EJEMPLO", ses, Response, idMsgError, ddlCiudades, conID)
        objLib.ListarComunas("AppFront", "EJEMPLO", ses, Response, idMsgError, ddlComunas, ddlCiudades.SelectedValue)
        objLib.ListarServiciosXConvenio("AppFront", "EJEMPLO", ses, Response, idMsgError, "", ddlServicios, conID, lblLista:=lblServicios)
        objLib.ListarDocumentosXConvenio("AppFront", "EJEMPLO", ses, Response, idMsgError, "", ddlDocumentos, conID, lblLista:=lblDocumentos)
        objLib.ListarPlantillaCapturaXConvenio("AppFront", "EJEMPLO", ses, Response, idMsgError, ddlPlantillas, conID)
        objLib.ListarReglasXConvenio("AppFront", "EJEMPLO", ses, Response, idMsgError, ddlReglas, conID)
        objLib.ListarCodigos("AppFront", "EJEMPLO", ses, Response, idMsgError, "MEDIO", ddlCodigos, lblLista:=lblCodigos)
    End Sub

End Class

' Takes the session that Sesion.aspx left in the ASP.NET session; without one it goes to PagSinAcceso.
Public Class Middle
    Inherits BRARETIX.SBSesionMiddle

    Protected lblUsuario As Label

    Private Sub Mostrar(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        lblUsuario.Text = usrID & " " & usuID & " " & rolID & " " & empID & " " & emp_rut & " " & capa & " " & conID & " " & RegsPag
    End Sub

End Class
