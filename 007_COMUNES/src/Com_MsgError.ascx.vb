Namespace TBIL

    Public Class Com_MsgError
        Inherits System.Web.UI.UserControl

        Protected WithEvents lblMsgError As System.Web.UI.WebControls.Label

        Public Sub MostrarMensaje(ByVal Mensaje As String)
            lblMsgError.Text = Mensaje
            lblMsgError.Visible = True
        End Sub

    End Class

End Namespace
