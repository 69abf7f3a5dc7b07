Imports System.Data
Imports System.Xml
Imports System.Text
Imports System.Data.OleDb
Imports System.Configuration
Imports System.ComponentModel
Imports System.Exception
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.Web.Mail
Imports Notificaciones


Partial Public Class RssFeedPage
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Writes an RSS 2.0 document as UTF-8 directly to the response stream. The channel carries
    ''' syndication update hints, and there is one item per row returned by LlenarDataSetOrdenes.
    ''' Each item's description is built by GetMotivo.
    ''' </summary>
    Private Sub getCanalRSS()
        Dim veces_por_hora As Integer
        Dim cada_cuantos_minutos As Integer
        Dim writer As New System.Xml.XmlTextWriter(Response.OutputStream, System.Text.Encoding.UTF8)
        Try
            ' If the setting is missing (ToString on Nothing throws) or is not an integer, the
            ' refresh interval falls back to 5 minutes.
            cada_cuantos_minutos = Convert.ToInt32(ConfigurationManager.AppSettings("cada_cuantos_minutos_actualizar_rss").ToString)
        Catch ex As Exception
            cada_cuantos_minutos = 5
        End Try
        ' The interval is turned into updates per hour. For example, 15 minutes gives 60/15 = 4,
        ' and 7 minutes gives 8.57, which Int truncates to 8. Any interval above 60 gives 0.
        veces_por_hora = Int(60 / cada_cuantos_minutos)
        writer.WriteStartDocument()
        writer.WriteStartElement("rss")
        writer.WriteAttributeString("xmlns:syn", "http://purl.org/rss/1.0/modules/syndication/")
        writer.WriteAttributeString("version", "2.0")
        writer.WriteStartElement("channel")
        ' These channel settings have no fallback, so a missing key throws here and the feed is
        ' not completed.
        writer.WriteElementString("title", ConfigurationManager.AppSettings("rss_title").ToString)
        writer.WriteElementString("link", Request.Url.AbsoluteUri)
        writer.WriteElementString("description", ConfigurationManager.AppSettings("rss_description").ToString)
        writer.WriteElementString("syn:updatePeriod", "hourly")
        writer.WriteElementString("syn:updateFrequency", veces_por_hora.ToString)
        writer.WriteElementString("syn:updateBase", "1971-01-01T00:00+00:00")
        Dim datasetordenes As DataSet = LlenarDataSetOrdenes()
        ' A failed query comes back as a DataSet with no tables, and the channel is then written
        ' with no items.
        If datasetordenes.Tables.Count <> 0 Then
            For Each dr As DataRow In datasetordenes.Tables(0).Rows
                writer.WriteStartElement("item")
                writer.WriteElementString("author", ConfigurationManager.AppSettings("rss_item_author").ToString)
                ' The configured title format receives {0} the order number, {1} the action, {2}
                ' the state and {3} the responsible account.
                writer.WriteElementString("title", String.Format(ConfigurationManager.AppSettings("rss_item_title").ToString(), dr("ord_nro").ToString(), dr("rss_accion").ToString, dr("ord_estado").ToString(), dr("ord_agnm_resp").ToString()))
                writer.WriteElementString("description", GetMotivo(dr("ord_cliente").ToString, dr("ord_soporte").ToString, dr("ord_nro").ToString, dr("ord_estado").ToString, dr("ordid").ToString, dr("rss_tipo").ToString, dr("rss_encabezado").ToString, dr("rss_pie").ToString, dr("rss_accion").ToString))
                ' The link is a relative query string, so following it reloads this page filtered
                ' to that single order.
                writer.WriteElementString("link", String.Format("?orden={0}", dr("ordid").ToString()))
                writer.WriteElementString("pubDate", dr("ord_fec").ToString)
                writer.WriteEndElement()
            Next
        End If
        ' The first call closes channel and the second closes rss, matching the two start calls
        ' above.
        writer.WriteEndElement()
        writer.WriteEndElement()
        writer.WriteEndDocument()
        ' Flushing before Close sends all buffered XML to the output stream before Page_Load calls
        ' Response.End.
        writer.Flush()
        writer.Close()
    End Sub

    ''' <summary>
    ''' Builds the query on get_ordenes_rechazadas with optional filters from the query string.
    ''' "cuenta" filters on ord_agnm_usr unless it is "all", and "orden" filters on ordid. For
    ''' cuenta=abc&amp;orden=12 the SQL ends "where ord_agnm_usr = 'abc' and ordid = '12'".
    ''' </summary>
    Private Function LlenarDataSetOrdenes() As DataSet
        Dim cnx As New Coneccion
        Dim ds As DataSet
        Dim sql As String
        Dim baseruta As String = ConfigurationManager.AppSettings.Get("BASEINTERMEDIA")
        Dim cuenta As String = String.Empty
        Dim orden As String = String.Empty
        sql = String.Format("select ordid,ord_nro,ord_fec,ord_agnm_usr,ord_agnm_resp, ord_estado, ord_cliente,ord_soporte, rss_accion, rss_encabezado, rss_pie, rss_tipo from get_ordenes_rechazadas")

        Try
            If Not String.IsNullOrEmpty(Request.QueryString("cuenta")) Then
                cuenta = Request.QueryString("cuenta")
                If cuenta <> "all" Then
                    sql = String.Format("{0} where ord_agnm_usr = '{1}'", sql, cuenta.Replace("'", "''"))
                End If
            End If
            If Not String.IsNullOrEmpty(Request.QueryString("orden")) Then
                orden = Request.QueryString("orden")
                ' Uses "and" only when the cuenta filter has already added a where clause, so the
                ' two filters combine.
                sql = String.Format("{0} {1} ordid = '{2}'", sql, If(sql.Contains(" where "), "and", "where"), orden.Replace("'", "''"))
            End If
            ds = CType(cnx.executeQuery(sql, baseruta), DataSet)
        Catch ex As Exception
            ' Any failure returns an empty DataSet with no tables, which getCanalRSS treats as
            ' having no items.
            ds = New DataSet
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Builds the HTML item description. The header is formatted with {0} order number, {1} client,
    ''' {2} action and {3} support. Rows selected by tipo are then appended, each followed by two
    ''' line breaks, and the footer comes last.
    ''' </summary>
    Private Function GetMotivo(ByVal cliente As String, ByVal soporte As String, ByVal ordennro As String, ByVal estado As String, ByVal ordenid As String, ByVal tipo As String, ByVal encabezado As String, ByVal pie As String, ByVal accion As String) As String
        Dim cnx As New Coneccion
        Dim ds As DataSet
        Dim sql As String
        Dim baseruta As String = ConfigurationManager.AppSettings.Get("BASEINTERMEDIA")
        Dim msg As String
        msg = String.Format(encabezado, ordennro, cliente, accion, soporte)
        Try
            ' Any tipo other than 1, 2 or 3 leaves only the formatted header, which still gets the
            ' footer.
            If tipo.Trim = "1" Then ' es rss tipo 1 (exhibiciones no realizadas)
                ' ordenid is inserted without quotes, so it must be numeric for this query to run.
                sql = String.Format("select aviso from view_aviso_sin_exhibicion where ordid ={0}", ordenid)
                ds = CType(cnx.executeQuery(sql, baseruta), DataSet)
                If ds.Tables.Count <> 0 Then
                    For Each dr As DataRow In ds.Tables(0).Rows
                        msg = msg + dr("aviso").ToString() + "<br><br>"
                    Next
                End If
            ElseIf tipo.Trim = "2" Then ' por motivo rechazo ( cod + descr)
                sql = String.Format("select ord_motivo_rechazo from orden_rechazo where ordid ={0}", ordenid)
                ds = CType(cnx.executeQuery(sql, baseruta), DataSet)
                If ds.Tables.Count <> 0 Then
                    For Each dr As DataRow In ds.Tables(0).Rows
                        ' Type 2 maps each stored reason through
                        ' TranslateMotivoRechazo.GetMotivoRechazo, while type 3 below appends the
                        ' stored value unchanged.
                        msg = msg + TranslateMotivoRechazo.GetMotivoRechazo(dr("ord_motivo_rechazo").ToString()) + "<br><br>"
                    Next
                End If
            ElseIf tipo.Trim = "3" Then '(motivos de rechazo de radio)
                sql = String.Format("select ord_motivo_rechazo from orden_rechazo where ordid ={0}", ordenid)
                ds = CType(cnx.executeQuery(sql, baseruta), DataSet)
                If ds.Tables.Count <> 0 Then
                    For Each dr As DataRow In ds.Tables(0).Rows
                        msg = msg + dr("ord_motivo_rechazo").ToString() + "<br><br>"
                    Next
                End If
            End If
        Catch ex As Exception
            ' On any error the whole message, header included, is discarded, so the footer check
            ' below leaves the description empty.
            msg = ""
        End Try
        ' The footer is added only when something precedes it, so an empty header with no rows
        ' yields an empty description.
        If msg.Length > 0 Then
            msg = msg + pie
        End If
        Return msg
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The feed is produced only when cuenta or orden is present; otherwise the page renders
        ' normally.
        If Not String.IsNullOrEmpty(Request.QueryString("cuenta")) Or Not String.IsNullOrEmpty(Request.QueryString("orden")) Then
            ' Clearing first drops any buffered markup so that only the XML is sent, and
            ' Response.End stops the rest of the page lifecycle.
            Response.Clear()
            Response.ContentType = "text/xml"
            getCanalRSS()
            Response.End()
        End If
    End Sub
End Class
