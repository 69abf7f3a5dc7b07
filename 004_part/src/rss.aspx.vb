Imports Notificaciones
Imports System.Data.Sql
Imports System.Configuration
Imports System.Web
Imports System.Xml
Imports System.Text
Imports System.Net.Mail
Imports Microsoft.VisualBasic

''' <summary>
''' Serves an RSS 2.0 feed of rejected orders, but only when the query string carries a non-empty
''' "cuenta" or "orden"; otherwise the page renders as usual. Page_Load clears the response and
''' calls getCanalRSS, which streams the XML straight to the response. getCanalRSS gets the rows
''' from LlenarDataSetOrdenesRechazadas and builds each item's description with GetMotivoRechazo,
''' which runs one more query per row, chosen by the order's status. Both queries go through
''' Coneccion.executeQuery against the database named by the BASEINTERMEDIA app setting.
''' </summary>
Public Class rss
    Inherits System.Web.UI.Page

    '''<summary>
    '''Control form1.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Propiedad Profile.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''Propiedad ApplicationInstance.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.System.Web.HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    ''' <summary>
    ''' Writes straight to Response.OutputStream as UTF-8, so it relies on Page_Load having cleared
    ''' the response first, leaving the XML declaration as the first output.
    ''' </summary>
    Private Sub getCanalRSS()


        Dim ordenesRechazadas As DataSet
        Dim Writer As System.Xml.XmlTextWriter
        Dim VecesPorHora As Integer
        Dim cada_cuantos_minutos_actualizar As Integer
        Writer = New System.Xml.XmlTextWriter(Response.OutputStream, System.Text.Encoding.UTF8)


        'OBTENER HORAS PARA EL CANAL. SE SUMARA 5 X LO QUE SE VA A DEMORAR EN PROCESAR EN CONFIGURACION
        Try
            ' A missing setting makes ToString throw on Nothing, and non-numeric text makes the
            ' conversion throw; both fall back to 5 minutes.
            cada_cuantos_minutos_actualizar = Convert.ToInt32(System.Configuration.ConfigurationManager.AppSettings("cada_cuantos_minutos_actualizar_rss").ToString())
        Catch ex As Exception
            cada_cuantos_minutos_actualizar = 5 '60 minutos / 5 minutos = 12 veces a la hora
        End Try

        ' Int rounds down: 5 minutes gives 60/5 = 12 updates an hour, and 7 minutes gives
        ' Int(8.57) = 8.
        VecesPorHora = Int(60 / cada_cuantos_minutos_actualizar)
        Writer.WriteStartDocument()
        Writer.WriteStartElement("rss")
        Writer.WriteAttributeString("xmlns:syn", "http://purl.org/rss/1.0/modules/syndication/")
        Writer.WriteAttributeString("version", "2.0")
        Writer.WriteStartElement("channel")
        Writer.WriteElementString("title", "Ordenes Rechazadas")
        Writer.WriteElementString("link", Request.Url.AbsoluteUri)
        Writer.WriteElementString("description", "Órdenes Electrónicas Rechazadas por los Canales de Televisión")
        ' Together with updateFrequency, this tells readers to refresh VecesPorHora times per
        ' hour, counted from updateBase.
        Writer.WriteElementString("syn:updatePeriod", "hourly")
        Writer.WriteElementString("syn:updateFrequency", VecesPorHora.ToString())
        Writer.WriteElementString("syn:updateBase", "1971-01-01T00:00+00:00")


        'LLENAR
        ordenesRechazadas = LlenarDataSetOrdenesRechazadas()

        'recorrer

        If ordenesRechazadas.Tables.Count() <> 0 Then
            For Each Orden As DataRow In ordenesRechazadas.Tables(0).Rows
                Writer.WriteStartElement("item")
                Writer.WriteElementString("author", String.Format("*** RECHAZO ***"))
                Writer.WriteElementString("title", String.Format("Orden {0} Rechazada ({1}) a {2}", Orden("ord_nro").ToString(), Orden("ord_estado").ToString(), Orden("ord_agnm_resp").ToString()))
                ' This runs a second database query for every row, so feed cost grows with the
                ' number of rejected orders.
                Writer.WriteElementString("description", GetMotivoRechazo(Orden("ord_cliente").ToString, Orden("ord_soporte").ToString, Orden("ord_nro").ToString, Orden("ord_estado").ToString, Orden("ordid").ToString))
                ' The relative link points back to this page with "orden", which returns a feed
                ' holding only that order.
                Writer.WriteElementString("link", String.Format("?orden={0}", Orden("ordid").ToString))
                ' The date is written in the value's default string form, not reformatted to RFC
                ' 822.
                Writer.WriteElementString("pubDate", Orden("ord_fec_rechazo").ToString)
                Writer.WriteEndElement()
            Next
        End If

        ' The two end calls close "channel" and then "rss", in the reverse order they were opened.
        Writer.WriteEndElement()
        Writer.WriteEndElement()
        Writer.WriteEndDocument()
        Writer.Flush()
        Writer.Close()

    End Sub

    ''' <summary>
    ''' Picks one of three queries from the query string and returns the rows from
    ''' get_ordenes_rechazadas.
    ''' </summary>
    Private Function LlenarDataSetOrdenesRechazadas() As DataSet

        Dim loConex As New Coneccion
        Dim lsError As String
        Dim lsSql As String
        Dim ldatos As DataSet
        Dim lsBaseOrdenes As String
        Dim lsCuenta As String
        Dim lsCodigoOrden As String


        lsBaseOrdenes = System.Configuration.ConfigurationManager.AppSettings.Get("BASEINTERMEDIA")

        lsCuenta = ""
        lsSql = ""
        lsCodigoOrden = ""

        Try
            If String.IsNullOrEmpty(Request.QueryString("cuenta")) = False Then
                lsCuenta = Request.QueryString("cuenta")

                ' "all" returns every rejected order; any other value filters on ord_agnm_usr,
                ' with single quotes doubled inside the literal.
                If lsCuenta = "all" Then
                    lsSql = String.Format("select ordid,ord_nro,ord_fec_rechazo,ord_agnm_usr,ord_agnm_resp, ord_estado, ord_cliente,ord_soporte from get_ordenes_rechazadas")
                Else
                    lsSql = String.Format("select ordid,ord_nro,ord_fec_rechazo,ord_agnm_usr,ord_agnm_resp,ord_estado,ord_cliente,ord_soporte from get_ordenes_rechazadas where ord_agnm_usr = '{0}'", lsCuenta.Replace("'", "''"))
                End If
            End If

            ' Checked after "cuenta", so when both parameters are given, the "orden" query
            ' replaces the account query.
            If String.IsNullOrEmpty(Request.QueryString("orden")) = False Then
                lsCodigoOrden = Request.QueryString("orden")
                lsSql = String.Format("select ordid,ord_nro,ord_fec_rechazo,ord_agnm_usr,ord_agnm_resp,ord_estado,ord_cliente,ord_soporte from get_ordenes_rechazadas where ordid = '{0}'", lsCodigoOrden.Replace("'", "''"))
            End If

            ' If neither parameter is present, lsSql stays empty; Page_Load only calls this method
            ' when at least one is present.
            ldatos = loConex.executeQuery(lsSql, lsBaseOrdenes)

        Catch ex As Exception
            ldatos = New DataSet
        End Try

        Return ldatos

    End Function

    ''' <summary>
    ''' Builds the item description: a fixed header naming order, client and channel, then the
    ''' status-specific detail lines.
    ''' </summary>
    Private Function GetMotivoRechazo(ByVal cliente As String, ByVal soporte As String, _
                                     ByVal ordennro As String, ByVal estado As String, _
                                     ByVal ordenid As String) As String


        Dim datos As DataSet
        Dim loConex As New Coneccion
        Dim baseintermedia As String
        Dim sql As String
        Dim sMensaje As String
        Dim sAviso As String


        baseintermedia = System.Configuration.ConfigurationManager.AppSettings.Get("BASEINTERMEDIA")
        ' The <br> tags are stored as text; XmlTextWriter escapes them inside the description
        ' element.
        sMensaje = String.Format("La orden {0} del cliente {1} ha sido rechazada por el canal {2} por: <br><br>", ordennro, cliente, soporte)

        Try

            ' Status "20" lists ads without exhibition; "5" and "21" to "24" list the stored
            ' rejection reasons; any other status returns only the header.
            Select Case estado.Trim

                Case "20"

                    ' ordenid is placed in the SQL unquoted, as a number, unlike the quoted ordid
                    ' filter in LlenarDataSetOrdenesRechazadas.
                    sql = String.Format("select aviso from view_aviso_sin_exhibicion where ordid ={0}", ordenid)
                    datos = loConex.executeQuery(sql, baseintermedia)
                    If datos.Tables.Count() <> 0 Then
                        For Each detalle As DataRow In datos.Tables(0).Rows
                            sAviso = detalle("aviso").ToString
                            sMensaje = sMensaje & sAviso & "<br><br>"
                        Next
                    End If
                    sMensaje = sMensaje & String.Format("Debe revisar la exhibición de los programas antes descritos y generar un Anula/Reemplaza.")

                Case "5", "21", "22", "23", "24"

                    sql = String.Format("select ord_motivo_rechazo from orden_rechazo where ordid ={0}", ordenid)
                    datos = loConex.executeQuery(sql, baseintermedia)
                    If datos.Tables.Count() <> 0 Then
                        For Each detalle As DataRow In datos.Tables(0).Rows
                            sAviso = detalle("ord_motivo_rechazo").ToString
                            ' Each stored reason code goes through
                            ' TranslateMotivoRechazo.GetMotivoRechazo before being appended.
                            sMensaje = sMensaje & TranslateMotivoRechazo.GetMotivoRechazo(sAviso) & "<br><br>"
                        Next
                    End If


            End Select


            Return sMensaje

        Catch ex As Exception
            ' Any failure gives an empty description, so the item is still written with its other
            ' fields.
            sMensaje = ""
        End Try

        Return sMensaje

    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Only a non-empty "cuenta" or "orden" switches the page into feed mode.
        If (String.IsNullOrEmpty(Request.QueryString("cuenta")) = False) Or (String.IsNullOrEmpty(Request.QueryString("orden")) = False) Then
            Response.Clear()
            Response.ContentType = "text/xml"
            getCanalRSS()
            ' Response.End stops page processing, so no page markup follows the XML.
            Response.End()
        End If

    End Sub

End Class
