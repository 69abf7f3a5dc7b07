Imports System.Xml
Imports System.Xml.Serialization
Imports System.Data
Imports System.Configuration


Partial Class rss
    Inherits System.Web.UI.Page

    Private Sub getCanalRSS()

        Dim rssWriter As New XmlTextWriter(Response.OutputStream, System.Text.Encoding.UTF8)

        Dim tiempo_actualizacion_minutos As Integer
        Try
            tiempo_actualizacion_minutos = Convert.ToInt32(System.Configuration.ConfigurationManager.AppSettings("cada_cuantos_minutos_actualizar_rss").ToString)

        Catch ex As Exception
            tiempo_actualizacion_minutos = 5
        End Try
        Dim veces_por_hora As Integer = CInt(Int(60 / tiempo_actualizacion_minutos))


        'Escribe los datos del documento.
        rssWriter.WriteStartDocument()

        'Escribe el elemento <rss>.
        rssWriter.WriteStartElement("rss")

        'Escribe los atributos para el elemento <rss> (xmlns:syn y version).
        rssWriter.WriteAttributeString("xmlns:syn", "http://purl.org/rss/1.0/modules/syndication/")
        rssWriter.WriteAttributeString("version", "2.0")

        'Escribe el elemento <channel>.
        rssWriter.WriteStartElement("channel")

        'Crea los elementos secundarios para el elemento <channel>.

        rssWriter.WriteElementString("title", "Ordenes Rechazadas")

        rssWriter.WriteElementString("link", Request.Url.AbsoluteUri)
        rssWriter.WriteElementString("description", "Órdenes Electrónicas Rechazadas por los Canales de Televisión")

        'Escriba los elementos de sindicación después de la descripción del canal y antes de los elementos <item>.
        rssWriter.WriteElementString("syn:updatePeriod", "hourly")
        rssWriter.WriteElementString("syn:updateFrequency", veces_por_hora.ToString)
        rssWriter.WriteElementString("syn:updateBase", "1971-01-01T00:00+00:00")

        'se llena el dataset con los datos de las ordenes
        Dim dstOrdenes As DataSet = LlenarDataSetOrdenesRechazadas()

        If dstOrdenes.Tables.Count <> 0 Then
            'recorremos todas las filas del dataset
            For Each dr As DataRow In dstOrdenes.Tables(0).Rows
                'definimos el elemento <item>.
                rssWriter.WriteStartElement("item")

                'Crea elementos secundarios para el elemento <item>.
                rssWriter.WriteElementString("author", String.Format("Rechazo", dr("ordid").ToString))
                'se asigna un titulo
                rssWriter.WriteElementString("title", String.Format("Orden {0} Rechazada", dr("ord_nro").ToString))
                'se asigna la descripcion
                rssWriter.WriteElementString("description", GetMotivoRechazo(dr("ordid").ToString))

                'se agrega el link
                rssWriter.WriteElementString("link", String.Format("?orden={0}", dr("ordid").ToString))
                'se agregan la fecha en la las ordenes
                rssWriter.WriteElementString("pubDate", dr("ord_fec_rechazo").ToString)

                'cerramos el elemento actual
                rssWriter.WriteEndElement()
            Next
        End If

        'Cierra el elemento <channel>.
        rssWriter.WriteEndElement()

        'Cierra el elemento <rss>.
        rssWriter.WriteEndElement()

        'Escribe el final del documento.
        rssWriter.WriteEndDocument()

        rssWriter.Flush()
        rssWriter.Close()
    End Sub

    Private Function LlenarDataSetOrdenesRechazadas() As DataSet
        Dim con As Coneccion = New Coneccion()
        Dim baseintermedia As String = ConfigurationManager.AppSettings.Get("BASEINTERMEDIA")
        Dim cuenta As String = ""
        Dim queryOrdenesUsr As String = ""
        Dim orden As String = ""
        Try
            'consultamos por los datos de la orden web
            'se busca si se selecciono la cuenta
            If Not String.IsNullOrEmpty(Request.QueryString("cuenta")) Then
                cuenta = Request.QueryString("cuenta")
                If cuenta = "all" Then
                    queryOrdenesUsr = String.Format("select ordid,ord_nro,ord_fec_rechazo,ord_agnm_usr from get_ordenes_rechazadas")
                Else
                    queryOrdenesUsr = String.Format("select ordid,ord_nro,ord_fec_rechazo,ord_agnm_usr from get_ordenes_rechazadas where ord_agnm_usr = '{0}'", cuenta.Replace("'", "''"))
                End If
            End If
            'se busca si se especifico la orden 
            If Not String.IsNullOrEmpty(Request.QueryString("orden")) Then
                orden = Request.QueryString("orden")
                queryOrdenesUsr = String.Format("select ordid,ord_nro,ord_fec_rechazo,ord_agnm_usr from get_ordenes_rechazadas where ordid = '{0}'", orden.Replace("'", "''"))
            End If

            'se ejecuta la query
            LlenarDataSetOrdenesRechazadas = con.executeQuery(queryOrdenesUsr, baseintermedia)

        Catch ex As Exception
            'no se encontraron datos web
            LlenarDataSetOrdenesRechazadas = New DataSet
        End Try
    End Function

    Private Function GetMotivoRechazo(ByVal ordenid As String) As String
        Dim con As Coneccion = New Coneccion()
        Dim queryDescripcion As String
        Dim baseintermedia As String = ConfigurationManager.AppSettings.Get("BASEINTERMEDIA")
        Dim descripcion As String = ""
        Dim dstDescripciones As DataSet
        Try

            queryDescripcion = String.Format("select aviso from view_aviso_sin_exhibicion where ordid ={0}", ordenid)
            'se ejecuta la query
            dstDescripciones = con.executeQuery(queryDescripcion, baseintermedia)
            If dstDescripciones.Tables.Count <> 0 Then
                'recorremos todas las filas del dataset
                For Each dr As DataRow In dstDescripciones.Tables(0).Rows
                    descripcion = descripcion + dr("aviso").ToString() + "<br>"
                Next
            End If
            GetMotivoRechazo = descripcion

        Catch ex As Exception
            'no se encontraron motivos de rechazos web
            GetMotivoRechazo = ""
        End Try
    End Function


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not String.IsNullOrEmpty(Request.QueryString("cuenta")) Or Not String.IsNullOrEmpty(Request.QueryString("orden")) Then
            'ESTO ES LO IMPORTANTE
            'SE LIMPIA LA PAGINA, PARA QUE EXISTA UN CONTENIDO DISTINTO DE IMAGEN/JPG Y VUNDLE/VND
            Response.Clear()
            Response.ContentType = "text/xml"

            getCanalRSS()
            Response.End()

        End If

    End Sub
End Class
