Imports System.Xml
Imports System.Data.SqlClient
Imports System.Text
Imports System.Configuration
Imports System
Imports System.Security.Cryptography
Partial Class rss
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Builds an RSS 2.0 feed of rejected orders and writes it straight to the response stream in
    ''' UTF-8, so the caller must have cleared the response first and must end it afterwards, as
    ''' Page_Load does.
    ''' </summary>
    Private Sub getCanalRSS()
        Dim _xml_writer As XmlTextWriter
        _xml_writer = New XmlTextWriter(Response.OutputStream, System.Text.Encoding.UTF8)
        Dim _ds_ordenes_rechazadas As DataSet
        Dim _x_hora As Integer
        Dim _cada_cuantos_minutos_actualizar_rss As Integer
        Try
            ' A missing or non-numeric setting throws inside the Try and leaves the interval at
            ' the default of 5 minutes.
            _cada_cuantos_minutos_actualizar_rss = Convert.ToInt32(ConfigurationManager.AppSettings.Item("cada_cuantos_minutos_actualizar_rss").ToString())
        Catch ex As Exception
            _cada_cuantos_minutos_actualizar_rss = 5
        End Try
        ' Turns the interval into updates per hour for syn:updateFrequency; for example 5 gives
        ' 12, and 7 gives 60/7 = 8.57, which Int truncates to 8.
        _x_hora = Int(60 / _cada_cuantos_minutos_actualizar_rss)
        _xml_writer.WriteStartDocument()
        _xml_writer.WriteStartElement("rss")
        _xml_writer.WriteAttributeString("xmlns:syn", "http://purl.org/rss/1.0/modules/syndication/")
        _xml_writer.WriteAttributeString("version", "2.0")
        _xml_writer.WriteStartElement("channel")
        _xml_writer.WriteElementString("title", "Ordenes Rechazadas")
        _xml_writer.WriteElementString("link", Request.Url.AbsoluteUri)
        _xml_writer.WriteElementString("description", "Órdenes Electrónicas Rechazadas por los Canales de Televisión")
        _xml_writer.WriteElementString("syn:updatePeriod", "hourly")
        _xml_writer.WriteElementString("syn:updateFrequency", _x_hora.ToString())
        _xml_writer.WriteElementString("syn:updateBase", "1971-01-01T00:00+00:00")
        ' If the query failed, this returns an empty DataSet with no tables, so the channel is
        ' still written but contains no items.
        _ds_ordenes_rechazadas = LlenarDataSetOrdenesRechazadas()
        If _ds_ordenes_rechazadas.Tables.Count <> 0 Then
            For Each _dr As DataRow In _ds_ordenes_rechazadas.Tables(0).Rows
                _xml_writer.WriteStartElement("item")
                ' The format string has no placeholder, so every author element reads "Rechazo"
                ' and the ordid argument does not appear.
                _xml_writer.WriteElementString("author", String.Format("Rechazo", _dr.Item("ordid").ToString))
                _xml_writer.WriteElementString("title", String.Format("Orden {0} Rechazada", _
                                                                      _dr.Item("ord_nro").ToString))
                ' The description text is looked up per row with a separate query keyed by the
                ' row's state and ordid.
                _xml_writer.WriteElementString("description", GetMotivoRechazo(_dr.Item("ord_estado").ToString, _dr.Item("ordid").ToString))
                ' The link is a relative query string back to this page, which Page_Load answers
                ' with a feed filtered to that single order.
                _xml_writer.WriteElementString("link", String.Format("?orden={0}", _dr.Item("ordid").ToString))
                _xml_writer.WriteElementString("pubDate", _dr.Item("ord_fec_rechazo").ToString)
                _xml_writer.WriteEndElement()

            Next
        End If
        ' Closes channel, then rss, mirroring the two WriteStartElement calls above; closing the
        ' writer also closes the response output stream.
        _xml_writer.WriteEndElement()
        _xml_writer.WriteEndElement()
        _xml_writer.WriteEndDocument()
        _xml_writer.Flush()
        _xml_writer.Close()
    End Sub
    ''' <summary>
    ''' Chooses the SQL from the query string: cuenta=all selects every rejected order, any other
    ''' cuenta filters on ord_agnm_usr with single quotes doubled, and orden filters on ordid; any
    ''' exception yields an empty DataSet.
    ''' </summary>
    Private Function LlenarDataSetOrdenesRechazadas() As DataSet
        Dim _data_set_ordenes_rechazadas As DataSet
        Dim _conector As Coneccion
        _conector = New Coneccion
        Dim _str_sql As String
        Dim _cuenta_email As String
        Dim _orden As String

        Dim _str_base_conexion As String
        _str_base_conexion = ConfigurationManager.AppSettings.Get("BASEINTERMEDIA")

        _cuenta_email = ""
        _str_sql = ""
        _orden = ""
        Try
            If Not String.IsNullOrEmpty(Request.QueryString("cuenta")) Then
                _cuenta_email = Request.QueryString("cuenta")
                If _cuenta_email = "all" Then
                    _str_sql = String.Format("select ordid,ord_nro,ord_fec_rechazo,ord_agnm_usr, ord_estado from get_ordenes_rechazadas")
                Else
                    _str_sql = String.Format("select ordid,ord_nro,ord_fec_rechazo,ord_agnm_usr,ord_estado from get_ordenes_rechazadas where ord_agnm_usr = '{0}'", _cuenta_email.Replace("'", "''"))
                End If
            End If
            If Not String.IsNullOrEmpty(Request.QueryString("orden")) Then
                _orden = Request.QueryString("orden")
                ' Because this runs after the cuenta branch, orden replaces the cuenta query when
                ' both parameters are present.
                _str_sql = String.Format("select ordid,ord_nro,ord_fec_rechazo,ord_agnm_usr,ord_estado from get_ordenes_rechazadas where ordid = '{0}'", _orden.Replace("'", "''"))
            End If
            _data_set_ordenes_rechazadas = _conector.executeQuery(_str_sql, _str_base_conexion)
        Catch ex As Exception
            _data_set_ordenes_rechazadas = New DataSet
        End Try
        Return _data_set_ordenes_rechazadas
    End Function
    ''' <summary>
    ''' Builds the description for one order: state "20" lists the order's rows from
    ''' view_aviso_sin_exhibicion, state "5" lists its translated rejection reasons, and any other
    ''' state, or any exception, returns an empty string.
    ''' </summary>
    Private Function GetMotivoRechazo(ByVal estado As String, ByVal ordenid As String) As String
        Dim _data_set_ordenes As DataSet
        Dim _conector As Coneccion
        _conector = New Coneccion
        Dim _str_sql As String
        Dim _str_base_conexion As String
        _str_base_conexion = ConfigurationManager.AppSettings.Get("BASEINTERMEDIA")
        Dim _motivo_rechazo As String = ""
        Try
            If estado.Trim = "20" Then
                '//orden sin exhibiciones
                _str_sql = String.Format("select aviso from view_aviso_sin_exhibicion where ordid ={0}", ordenid)
                _data_set_ordenes = _conector.executeQuery(_str_sql, _str_base_conexion)
                If _data_set_ordenes.Tables.Count <> 0 Then
                    For Each _dr As DataRow In _data_set_ordenes.Tables(0).Rows
                        ' Each row is followed by two HTML breaks, so two rows A and B produce
                        ' "A<br><br>B<br><br>".
                        _motivo_rechazo += _dr.Item("aviso").ToString + "<br><br>"
                    Next
                End If
            ElseIf estado.Trim = "5" Then
                '//orden rechazada
                _str_sql = String.Format("select ord_motivo_rechazo from orden_rechazo where ordid ={0}", ordenid)
                _data_set_ordenes = _conector.executeQuery(_str_sql, _str_base_conexion)
                If _data_set_ordenes.Tables.Count <> 0 Then
                    For Each _dr As DataRow In _data_set_ordenes.Tables(0).Rows
                        ' Stored reason codes are turned into display text by
                        ' Notificaciones.TranslateMotivoRechazo before being joined.
                        _motivo_rechazo += Notificaciones.TranslateMotivoRechazo.GetMotivoRechazo(_dr.Item("ord_motivo_rechazo").ToString) + "<br><br>"
                    Next
                End If
            End If
        Catch ex As Exception
            _motivo_rechazo = ""
        End Try
        Return _motivo_rechazo
    End Function
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The feed is served only when cuenta or orden is present; otherwise the page renders
        ' normally. Clear discards output that is already buffered, and End stops the rest of the
        ' page lifecycle so no HTML is appended after the XML.
        If Not String.IsNullOrEmpty(Request.QueryString("cuenta")) Or Not String.IsNullOrEmpty(Request.QueryString("orden")) Then
            Response.Clear()
            Response.ContentType = "text/xml"
            Me.getCanalRSS()
            Response.End()
        End If
    End Sub
End Class
