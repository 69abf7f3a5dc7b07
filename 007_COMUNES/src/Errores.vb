Imports System.Web
Imports System.Configuration

Namespace TBIL

    Public Class Errores

        ''' <summary>
        ''' Reads cod_error as Libreria.RevisaErrores does and returns it (0 = no error). On an error,
        ''' MostrarMensaje shows gls_error in idMsgError and Redirigir sends the browser to the page the
        ''' PagError setting names.
        ''' </summary>
        Public Function RevisarErrores(ByVal ds As DataSet, ByVal idMsgError As Com_MsgError, ByVal Response As HttpResponse, ByVal Aplicacion As String, ByVal Servicio As String, ByVal MostrarMensaje As Boolean, ByVal Redirigir As Boolean, Optional ByVal Sesion As Object = Nothing) As Integer
            Dim GlsError, SrcError, WsError, MetError, NumError As String
            Dim CodError As Integer = CInt(New Libreria().RevisaErrores(ds, GlsError, SrcError, WsError, MetError, NumError))
            If CodError <> 0 Then
                If MostrarMensaje And Not idMsgError Is Nothing Then
                    idMsgError.MostrarMensaje(GlsError)
                End If
                If Redirigir Then
                    Response.Redirect(ConfigurationSettings.AppSettings.Get("PagError"))
                End If
            End If
            Return CodError
        End Function

        Public Sub MuestraPagSinAcceso(ByVal Response As HttpResponse, ByVal Aplicacion As String, ByVal Servicio As String)
            Response.Redirect(ConfigurationSettings.AppSettings.Get("PagSinAcceso"))
        End Sub

    End Class

End Namespace
