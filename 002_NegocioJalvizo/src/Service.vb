Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Net.Mail
Imports System.Web
Imports Microsoft.Reporting.WebForms
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.Data
Imports COMUNES
Imports Notificaciones
''' <summary>
''' Exposes web operations that pass orders, detail lines, themes, clients and grids to stored
''' procedures and map the rows they return back into response objects. Each operation fills the
''' shared Param list, serialises it with GeneraDocXML under a root element name, runs one procedure
''' against strconn, and reads the first row of the first result table.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Service
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Shared by every operation in this instance; each one calls Limpiar before adding values.
    ''' PublicarOrdenes serialises its own list before it calls PublicarDetalleOrdenes, which clears
    ''' and refills the same list.
    ''' </summary>
    Dim Param As New Parametros
    Dim objconn As New Coneccion
    ''' <summary>
    ''' Connection string read once per instance from the BASEINTERMEDIA application setting and
    ''' passed to every query and procedure call.
    ''' </summary>
    Dim strconn As String = System.Configuration.ConfigurationSettings.AppSettings.Get("BASEINTERMEDIA")
#Region "FUNCIONES IMPORTANTES"
    ''' <summary>
    ''' Builds a notification text for one order. encabezado is a format template, and the loops
    ''' append one CR LF terminated line per row found for the order. Any failure while querying
    ''' blanks the whole text, so no footer is added and the caller gets an empty string.
    ''' </summary>
    Private Function GetMotivo(ByVal cliente As String, ByVal soporte As String, ByVal ordennro As String, ByVal estado As String, ByVal ordenid As String, ByVal tipo As String, ByVal encabezado As String, ByVal pie As String, ByVal accion As String) As String
        Dim notificacion As New Notificaciones.Notificaciones()
        Dim res As DataSet
        Dim sql As String
        Dim detalle As String = encabezado
        Dim mensaje As String
        ' Template slots are {0} order number, {1} client, {2} action and {3} support; "Orden {0}
        ' de {1}" with "55" and "ACME" becomes "Orden 55 de ACME". This runs outside the Try, so a
        ' malformed template throws to the caller instead of yielding an empty string.
        detalle = String.Format(detalle, ordennro, cliente, accion, soporte)
        Try
            ' Type "1" lists notices from the view, "2" lists rejection codes translated to text,
            ' and "3" lists the stored rejection values unchanged. Any other type returns only the
            ' header plus the footer.
            If tipo.Trim = "1" Then
                ' CLng throws on a non-numeric ordenid, and the Catch below turns that into an
                ' empty result.
                sql = String.Format("select aviso from view_aviso_sin_exhibicion where ordid ={0}", CLng(ordenid))
                res = objconn.executeQuery(sql, strconn)
                If res.Tables.Count <> 0 Then
                    For Each Row As DataRow In res.Tables(0).Rows
                        detalle = detalle + Row.Item("aviso").ToString() + Chr(13) + Chr(10)
                    Next
                End If
            ElseIf tipo.Trim = "2" Then
                sql = String.Format("select ord_motivo_rechazo from orden_rechazo where ordid ={0}", CLng(ordenid))
                res = objconn.executeQuery(sql, strconn)
                If res.Tables.Count <> 0 Then
                    For Each Row As DataRow In res.Tables(0).Rows
                        ' Each stored code goes through GetMotivoRechazo, so the caller receives
                        ' readable text instead of the raw code that type "3" returns.
                        detalle = detalle + Notificaciones.TranslateMotivoRechazo.GetMotivoRechazo(Row.Item("ord_motivo_rechazo").ToString()) + Chr(13) + Chr(10)
                    Next
                End If
            ElseIf tipo.Trim = "3" Then
                sql = String.Format("select ord_motivo_rechazo from orden_rechazo where ordid ={0}", CLng(ordenid))
                res = objconn.executeQuery(sql, strconn)
                If res.Tables.Count <> 0 Then
                    For Each Row As DataRow In res.Tables(0).Rows
                        detalle = detalle + Row.Item("ord_motivo_rechazo").ToString() + Chr(13) + Chr(10)
                    Next
                End If
            End If
        Catch ex As Exception
            ' A partial text built before the failure is discarded, so the caller never receives
            ' half a list.
            detalle = ""
        End Try
        ' The footer is added only to non-empty text. An empty result therefore stays empty and
        ' can be told apart from a real message.
        If (detalle.Length > 0) Then
            detalle = detalle + pie
        End If
        Return detalle
    End Function
#End Region

    ''' <summary>
    ''' Registers an order header through biztvscc_publicarOrdenes and, unless the procedure returns
    ''' status "1", publishes each detail line under the new order ID. A detail that returns status
    ''' 1 replaces the order's description and status in the reply.
    ''' </summary>
    <WebMethod()> _
    Public Function PublicarOrdenes(ByVal orden As orden) As Resultado
        Dim result As New Resultado
        Dim rechazoDetalle As Resultado = Nothing
        Param.Limpiar()
        ' The agency, client and detail collection are dereferenced without checks, so the request
        ' must include them.
        Param.Agregar("AGNID", CStr(orden.Agencia.AGNID))
        Param.Agregar("ORD_ESTADO", orden.ORD_ESTADO)
        Param.Agregar("ORD_NRO", orden.ORD_NRO)
        Param.Agregar("CLT_RUT", orden.Cliente.CLT_RUT)
        Param.Agregar("AGNM_RUT", orden.AGNM_RUT)
        Param.Agregar("ORD_AGNM_USR", orden.ORD_AGNM_USR)
        Param.Agregar("ORD_AGNM_RESP", orden.ORD_AGNM_RESP)
        Param.Agregar("AGNC_RUT", orden.Agencia.AGN_RUT)
        Param.Agregar("ORD_FEC", orden.ORD_FEC.ToString)
        Param.Agregar("ORD_CLIENTE", orden.Cliente.CLT_RAZON_SOCIAL)
        Param.Agregar("ORD_MEDIO", orden.ORD_MEDIO)
        Param.Agregar("ORD_CANAL", orden.ORD_CANAL)
        Param.Agregar("ORD_EJEC_CANAL", orden.ORD_EJEC_CANAL)
        Param.Agregar("ORD_PARR_ZONA", orden.ORD_PARR_ZONA)
        Param.Agregar("ORD_SOPORTE", orden.ORD_SOPORTE)
        Param.Agregar("ORD_OBSERVACIONES", orden.ORD_OBSERVACIONES)
        Param.Agregar("ORD_CONTRATO", orden.ORD_CONTRATO)
        Param.Agregar("ORD_PERIODO", orden.ORD_PERIODO)
        Param.Agregar("ORD_PRESUPUESTO", orden.ORD_PRESUPUESTO)
        Param.Agregar("ORD_PRODUCTO", orden.ORD_PRODUCTO)
        Param.Agregar("ORD_CAMPANA", orden.ORD_CAMPANA)
        Param.Agregar("ORD_TIPO_PUBLICIDAD", CStr(orden.ORD_TIPO_PUBLICIDAD))
        Param.Agregar("ORD_GRUPO_OBJETIVO", orden.ORD_GRUPO_OBJETIVO)
        Param.Agregar("COMPANIA", CStr(orden.COMPANIA))
        Param.Agregar("CONTROL_ESTADO", orden.CONTROL_ESTADO)
        Param.Agregar("ORD_NRO_AR", orden.ORD_NRO_AR)
        Param.Agregar("MOTIVO_AR", orden.MOTIVO_AR)
        Param.Agregar("EXPLICACION", orden.EXPLICACION)
        ' Sends the number of detail lines with the header, even though the lines themselves are
        ' sent later in separate calls.
        Param.Agregar("CANTIDAD_DETALLE", CStr(orden.Detalles.Count))
        ' The header XML is produced here, before the detail loop calls Limpiar on the shared
        ' Param list. The header values are therefore complete before the list is reused.
        Dim res As DataSet = objconn.executeSPDatos("biztvscc_publicarOrdenes", Param.GeneraDocXML("ORDEN"), strconn)
        ' The procedure must return at least one row carrying IDDB, status and mensaje; with no
        ' row the Rows(0) indexer throws and the operation fails.
        result.ID = CInt(res.Tables(0).Rows(0).Item("IDDB")).ToString()
        result.Estado = res.Tables(0).Rows(0).Item("status")
        ' Status "1" from the header call skips all detail publishing. The header's own status and
        ' message are then returned as they are.
        If result.Estado <> "1" Then
            If orden.Detalles.Count > 0 Then
                For i As Integer = 0 To orden.Detalles.Count - 1
                    ' Nothing entries in the detail list are skipped, not sent.
                    If Not IsNothing(orden.Detalles(i)) Then
                        ' Each detail is linked to the header through the ID just returned, before
                        ' it is sent.
                        orden.Detalles(i).ORDID = result.ID
                        Dim resultDetalle As Resultado = PublicarDetalleOrdenes(orden.Detalles(i))
                        ' Only a detail that returns status 1 is kept. If several do, the last one
                        ' overwrites the earlier ones and is the one reported.
                        If resultDetalle.Estado = 1 Then rechazoDetalle = resultDetalle
                    End If
                Next
            End If
        End If
        ' The reply is rebuilt from the header row, so values set earlier in the method are
        ' overwritten here.
        result.ID = res.Tables(0).Rows(0).Item("IDDB")
        result.DESCRIPCION = res.Tables(0).Rows(0).Item("mensaje")
        result.Estado = res.Tables(0).Rows(0).Item("status")
        ' A refused detail line is reported with the order's ID.
        If Not rechazoDetalle Is Nothing Then
            result.DESCRIPCION = rechazoDetalle.DESCRIPCION
            result.Estado = rechazoDetalle.Estado
        End If
        Return result
    End Function


    ''' <summary>
    ''' Returns the raw DataSet from sp_BuscaProgramas for one company, with no mapping into
    ''' response objects.
    ''' </summary>
    <WebMethod()> _
    Public Function ConsultaProgramas(ByVal compania As Integer) As DataSet
        Dim result As New Resultado
        Param.Limpiar()
        Param.Agregar("compania", compania)
        Return objconn.executeSPDatos("sp_BuscaProgramas", Param.GeneraDocXML("parametros"), strconn)
    End Function

    ''' <summary>
    ''' Has no WebMethod attribute, so it is not published as a web operation. It is used by
    ''' PublicarOrdenes once per detail line, after that caller has set ORDID.
    ''' </summary>
    Public Function PublicarDetalleOrdenes(ByVal detalle As DetalleOrden) As Resultado
        Dim result As New Resultado
        Param.Limpiar()
        Param.Agregar("ORDID", CStr(detalle.ORDID))
        Param.Agregar("TMA_COD_MEGATIME", detalle.tema.TMA_COD_MEGATIME)
        Param.Agregar("PRG_CODMEGATIME", detalle.programa.PRG_CODMEGATIME)
        Param.Agregar("DET_ORDIDAGM", detalle.DET_ORDIDAGM)
        ' Date parts are joined with "/" in year/month/day order and are not zero-padded. Month 3
        ' and day 5 are sent as "3" and "5", not "03" and "05".
        Param.Agregar("DET_ORD_FEC", detalle.DET_ORD_FEC.Year.ToString + "/" + detalle.DET_ORD_FEC.Month.ToString + "/" + detalle.DET_ORD_FEC.Day.ToString)
        ' The time is also sent without padding: 9 hours, 5 minutes and 0 seconds becomes "9:5:0".
        Param.Agregar("DET_ORD_HORARIO", detalle.DET_ORD_HORARIO.Hour & ":" & detalle.DET_ORD_HORARIO.Minute & ":" & detalle.DET_ORD_HORARIO.Second)
        Param.Agregar("DET_ORD_TARIFA", detalle.DET_ORD_TARIFA)
        Param.Agregar("DET_ORD_VALOR", CStr(detalle.DET_ORD_VALOR))
        Param.Agregar("DET_ORD_UBICACION", CStr(detalle.DET_ORD_UBICACION))
        Param.Agregar("DET_PARRID_CANAL", detalle.DET_PARRID_CANAL)
        Dim res As DataSet = objconn.executeSPDatos("biztvscc_publicarDetalleOrdenes", Param.GeneraDocXML("DETALLE"), strconn)
        result.ID = res.Tables(0).Rows(0).Item("IDDB")
        result.DESCRIPCION = res.Tables(0).Rows(0).Item("mensaje")
        result.Estado = res.Tables(0).Rows(0).Item("status")
        Return result
    End Function


    ''' <summary>
    ''' Registers a theme (material) through biztvscc_RegistrarTemas under the TEMA root. The reply
    ''' is the procedure's ID, message and status, with status converted to Integer.
    ''' </summary>
    <WebMethod()> _
    Public Function PublicarTemas(ByVal tema As Tema) As Resultado
        Dim result As New Resultado
        Param.Limpiar()
        Param.Agregar("TMA_ESTADO", tema.TMA_ESTADO)
        ' The client and agency objects must be present, because their fields are read without
        ' checks.
        Param.Agregar("CLT_RUT", tema.Cliente.CLT_RUT)
        Param.Agregar("CLT_RAZON_SOCIAL", tema.Cliente.CLT_RAZON_SOCIAL)
        Param.Agregar("TMA_COD_AG_MEDIOS", tema.TMA_COD_AG_MEDIOS)
        Param.Agregar("AGN_RUT", tema.Agencia.AGN_RUT)
        Param.Agregar("TMA_DURACION", CStr(tema.TMA_DURACION))
        Param.Agregar("TMA_GLOSA", tema.TMA_GLOSA)
        Param.Agregar("TMA_COOPERADO", CStr(tema.TMA_COOPERADO))
        Param.Agregar("TMA_OBS", tema.TMA_OBS)
        Param.Agregar("TMA_CALIDAD", tema.TMA_CALIDAD)
        ' TMA_FEC_DESDE is sent with ToString, so its text follows the server's current culture,
        ' unlike the fixed year/month/day layout used for detail dates.
        Param.Agregar("TMA_FEC_DESDE", tema.TMA_FEC_DESDE.ToString)
        Param.Agregar("TMA_RUBRO", tema.TMA_RUBRO)
        Param.Agregar("TMA_MARCA", tema.TMA_MARCA)
        Param.Agregar("TMA_CAMPANA", tema.TMA_CAMPANA)
        Param.Agregar("TMA_PRODUCTO", tema.TMA_PRODUCTO)
        Param.Agregar("COMPANIA", CStr(tema.COMPANIA))
        Param.Agregar("CONTROL_ESTADO", tema.CONTROL_ESTADO)
        Param.Agregar("EQUIVALENCIA", tema.EQUIVALENCIA)
        Param.Agregar("CODIGO_MATERIAL", tema.CODIGO_MATERIAL)
        Dim res As DataSet = objconn.executeSPDatos("biztvscc_RegistrarTemas", Param.GeneraDocXML("TEMA"), strconn)
        result.ID = CLng(res.Tables(0).Rows(0).Item("IDDB"))
        result.ID = res.Tables(0).Rows(0).Item("IDDB")
        result.DESCRIPCION = res.Tables(0).Rows(0).Item("mensaje")
        result.Estado = CInt(res.Tables(0).Rows(0).Item("status"))
        Return result
    End Function

    ''' <summary>
    ''' Lists orders for a company from biztvscc_ConsultarEstadoOrdenes. For each returned row it
    ''' builds an order carrying its ID, number, state, company and date, plus a notification text
    ''' from GetMotivo.
    ''' </summary>
    <WebMethod()> _
    Public Function ConsultarEstadoOrdenes(ByVal consulta As Consulta) As Respuesta_Orden
        Dim Respuesta As New Respuesta_Orden
        Param.Limpiar()
        Param.Agregar("IDCOMPANIA", consulta.IDCOMPANIA)
        Dim res As DataSet = objconn.executeSPDatos("biztvscc_ConsultarEstadoOrdenes", Param.GeneraDocXML("CONSULTA"), strconn)
        Dim ordenes() As orden 'DEFINIMOS LA VARIABLE
        Dim cant As Integer
        Dim i As Integer
        Try
            If ordenes Is Nothing Then
                cant = 1
            Else
                cant = ordenes.Length
            End If
        Catch ex As Exception
            cant = 1
        End Try

        ' The array is sized from the number of returned rows.
        cant = res.Tables(0).Rows.Count
        ' With zero rows this becomes ReDim ordenes(-1), which yields an empty array rather than
        ' Nothing, so callers always receive an array.
        ReDim Preserve ordenes(cant - 1) 'RESERVAD EL TAMAÑO PARA EL ARRAY DE LA CLASE
        i = 0
        For Each Row As DataRow In res.Tables(0).Rows
            Dim ordenenvio As New orden
            ordenenvio.ORDENID = Row.Item("IDDB").ToString()
            ordenenvio.ORD_NRO = Row.Item("ORDEN").ToString()
            ordenenvio.ORD_ESTADO = Row.Item("ESTADO").ToString()
            ordenenvio.COMPANIA = Row.Item("COMPANIA").ToString()
            ' The rss_tipo, rss_encabezado, rss_pie and rss_accion columns of the same row choose
            ' which reason list is built and supply its header, footer and action. This costs one
            ' extra query per order row.
            ordenenvio.EXPLICACION = GetMotivo(Row.Item("ord_cliente").ToString(), Row.Item("ord_soporte").ToString(), Row.Item("orden").ToString(), Row.Item("estado").ToString(), Row.Item("iddb").ToString(), Row.Item("rss_tipo").ToString(), Row.Item("rss_encabezado").ToString(), Row.Item("rss_pie").ToString(), Row.Item("rss_accion").ToString())
            ordenenvio.ORD_FEC = Row.Item("FECHA").ToString()
            ' i matches the position of the current row, so each slot from 0 to cant - 1 is filled
            ' exactly once.
            ordenes(i) = ordenenvio
            i =
            i + 1
        Next
        Respuesta.Ordenes = ordenes
        Return Respuesta
    End Function

    ''' <summary>
    ''' Asks biztvscc_CambiarEstadoOrden to change an order's state. The order number is sent in the
    ''' IDORDEN field, together with the company.
    ''' </summary>
    <WebMethod()> _
    Public Function CambiarEstadoOrden(ByVal ORDEN As orden) As Resultado
        Dim result As New Resultado
        Param.Limpiar()
        Param.Agregar("COMPANIA", ORDEN.COMPANIA)
        Param.Agregar("IDORDEN", ORDEN.ORD_NRO)
        Dim res As DataSet = objconn.executeSPDatos("biztvscc_CambiarEstadoOrden", Param.GeneraDocXML("ORDEN"), strconn)

        ' When IDDB is missing, null or not convertible, the ID falls back to 0, while message and
        ' status are still read from the same row.
        Try
            result.ID = res.Tables(0).Rows(0).Item("IDDB")
        Catch ex As Exception
            result.ID = 0
        End Try

        result.DESCRIPCION = res.Tables(0).Rows(0).Item("mensaje")
        result.Estado = res.Tables(0).Rows(0).Item("status")
        Return result
    End Function

    ''' <summary>
    ''' Lists themes for a company from biztvscc_ConsultarEstadoTemas and returns them in an array
    ''' sized to the row count. An empty result gives an empty array.
    ''' </summary>
    <WebMethod()> _
    Public Function ConsultarEstadoTemas(ByVal consulta As Consulta) As Respuesta_tema
        Dim Respuesta As New Respuesta_tema
        Param.Limpiar()
        Param.Agregar("IDCOMPANIA", consulta.IDCOMPANIA.ToString)
        Dim res As DataSet = objconn.executeSPDatos("biztvscc_ConsultarEstadoTemas", Param.GeneraDocXML("CONSULTA"), strconn)
        Dim temas() As Tema 'DEFINIMOS LA VARIABLE
        Dim cant As Integer
        Dim i As Integer
        Try
            If temas Is Nothing Then
                cant = 1
            Else
                cant = temas.Length
            End If
        Catch ex As Exception
            cant = 1
        End Try

        cant = res.Tables(0).Rows.Count
        ReDim Preserve temas(cant - 1) 'RESERVAD EL TAMAÑO PARA EL ARRAY DE LA CLASE
        i = 0
        For Each Row As DataRow In res.Tables(0).Rows
            Dim temaenvio As New Tema
            ' IDTEMA goes through CInt, so a null or non-numeric value in that column makes the
            ' whole call fail.
            temaenvio.IDTEMA = CInt(Row.Item("IDTEMA"))
            temaenvio.TMA_COD_MEGATIME = Row.Item("CODMEGATIME")
            temaenvio.EQUIVALENCIA = Row.Item("EQUIVALENCIA")
            ' The theme's existing fields carry the rejection data: TMA_GLOSA holds the rejection
            ' reason and TMA_FEC_DESDE holds the rejection date.
            temaenvio.TMA_GLOSA = Row.Item("MOTIVO_RECHAZO").ToString()
            temaenvio.TMA_FEC_DESDE = Row.Item("FECHA_RECHAZO").ToString()
            ' The company is copied from the request rather than from the row, so every returned
            ' theme has the company that was asked for.
            temaenvio.COMPANIA = consulta.IDCOMPANIA
            temas(i) = temaenvio
            i =
            i + 1
        Next
        Respuesta.Temas = temas
        Return Respuesta
    End Function

    ''' <summary>
    ''' Changes a theme's state through biztvscc_CambiarEstadoTemas, sending only its IDTEMA.
    ''' </summary>
    <WebMethod()> _
    Public Function CambiarEstadoTemas(ByVal TEMA As Tema) As Resultado
        Dim result As New Resultado
        Param.Limpiar()
        Param.Agregar("IDTEMA", TEMA.IDTEMA.ToString())
        Dim res As DataSet = objconn.executeSPDatos("biztvscc_CambiarEstadoTemas", Param.GeneraDocXML("TEMA"), strconn)
        result.ID = res.Tables(0).Rows(0).Item("IDDB")
        result.DESCRIPCION = res.Tables(0).Rows(0).Item("mensaje")
        result.Estado = res.Tables(0).Rows(0).Item("status")
        Return result
    End Function

    ''' <summary>
    ''' Registers a client's RUT, business name, company and equivalence code through
    ''' biztvscc_RegistrarClientes. It returns the procedure's first-row ID, message and status.
    ''' </summary>
    <WebMethod()> _
    Public Function RegistrarClientes(ByVal cliente As cliente) As Resultado
        Dim result As New Resultado
        Param.Limpiar()
        Param.Agregar("CLT_RUT", cliente.CLT_RUT)
        Param.Agregar("CLT_RAZON_SOCIAL", cliente.CLT_RAZON_SOCIAL)
        Param.Agregar("COMPANIA", CStr(cliente.COMPANIA))
        Param.Agregar("EQUIVALENCIA", cliente.EQUIVALENCIA)
        Dim res As DataSet = objconn.executeSPDatos("biztvscc_RegistrarClientes", Param.GeneraDocXML("CLIENTE"), strconn)
        result.ID = res.Tables(0).Rows(0).Item("IDDB")
        result.DESCRIPCION = res.Tables(0).Rows(0).Item("mensaje")
        result.Estado = res.Tables(0).Rows(0).Item("status")
        Return result
    End Function

    ''' <summary>
    ''' Builds the grid tree for a company from four result tables: 0 holds grids, 1 holds grid
    ''' details keyed by PARRID, and 2 holds programs and 3 holds classifications, both keyed by
    ''' DET_PARRID. Child rows are matched with DataTable.Select filters.
    ''' </summary>
    <WebMethod()> _
    Public Function ConsultarEstadoParrillas(ByVal consulta As Consulta) As Respuesta_Parrilla
        Dim Respuesta As New Respuesta_Parrilla
        Param.Limpiar()
        Param.Agregar("IDCOMPANIA", CStr(consulta.IDCOMPANIA))
        Dim res As DataSet = objconn.executeSPDatos("biztvscc_ConsultarEstadoParrillas", Param.GeneraDocXML("CONSULTA"), strconn)
        Dim parrillas() As PARRILLA 'DEFINIMOS LA VARIABLE
        Dim cant As Integer
        Dim i As Integer
        Try
            If parrillas Is Nothing Then
                cant = 1
            Else
                cant = parrillas.Length
            End If
        Catch ex As Exception
            cant = 1
        End Try

        ' The outer array has one slot per grid row, and zero rows give an empty array.
        cant = res.Tables(0).Rows.Count
        ReDim Preserve parrillas(cant - 1) 'RESERVAD EL TAMAÑO PARA EL ARRAY DE LA CLASE
        i = 0

        For Each Row As DataRow In res.Tables(0).Rows
            Dim pa As New PARRILLA
            pa.PARRID = Row.Item("PARRID").ToString()
            pa.PARR_ESTADO = Row.Item("PARR_ESTADO").ToString()
            pa.PARRID_CANAL = Row.Item("PARRID_CANAL").ToString()
            pa.PARRID_AGM = Row.Item("PARRID_AGM").ToString()
            pa.PARR_CANAL = Row.Item("PARR_CANAL").ToString()
            pa.PARR_ZONA = Row.Item("PARR_ZONA").ToString()
            pa.PARR_PERIODO = Row.Item("PARR_PERIODO").ToString()
            pa.PARR_FEC_DESDE = Row.Item("PARR_FEC_DESDE").ToString()
            pa.PARR_FEC_HASTA = Row.Item("PARR_FEC_HASTA").ToString()
            pa.STRPARR_FEC_DESDE = Row.Item("STRPARR_FEC_DESDE").ToString()
            pa.STRPARR_FEC_HASTA = Row.Item("STRPARR_FEC_HASTA").ToString()
            pa.PARR_COMENTARIOS = Row.Item("PARR_COMENTARIOS").ToString()
            pa.PARR_CONTACTOS = Row.Item("PARR_CONTACTOS").ToString()

            Dim det_parrillas() As DETALLE_PARRILLA
            Dim clasificaciones() As CLASIFICACION

            ' The details array is sized to the number of table 1 rows whose PARRID matches. The
            ' filter inserts the value unquoted, so it depends on PARRID being numeric.
            ReDim Preserve det_parrillas(res.Tables(1).Select("PARRID=" + pa.PARRID.ToString).Length - 1)
            Dim cant_detalle_parrillas As Integer = 0
            ' The same filter runs again to walk the rows. The counter below fills the array in
            ' Select order from index 0.
            For Each detrow As DataRow In res.Tables(1).Select("PARRID=" + pa.PARRID.ToString)
                Dim det_parrilla As New DETALLE_PARRILLA
                det_parrilla.DET_PARRID = detrow.Item("DET_PARRID").ToString()
                det_parrilla.PARRID = detrow.Item("PARRID").ToString()
                ' Program codes are trimmed here and in the program loop, so padded database
                ' values still compare equal when matched by code.
                det_parrilla.PRG_CODMEGATIME = detrow.Item("PRG_CODMEGATIME").ToString().Trim()
                det_parrilla.DET_PARRID_CANAL = detrow.Item("DET_PARRID_CANAL").ToString()
                det_parrilla.DET_PARRID_AGM = detrow.Item("DET_PARRID_AGM").ToString()
                det_parrilla.DET_PARR_FEC = detrow.Item("DET_PARR_FEC").ToString()
                det_parrilla.DET_PARR_HORA_INI = detrow.Item("DET_PARR_HORA_INI").ToString()
                det_parrilla.DET_PARR_HORA_FIN = detrow.Item("DET_PARR_HORA_FIN").ToString()
                det_parrilla.STRDET_PARR_FEC = detrow.Item("STRDET_PARR_FEC").ToString()
                det_parrilla.STRDET_PARR_HORA_INI = detrow.Item("STRDET_PARR_HORA_INI").ToString()
                det_parrilla.STRDET_PARR_HORA_FIN = detrow.Item("STRDET_PARR_HORA_FIN").ToString()
                det_parrilla.DET_PARR_BLOQUE_HORARIO = detrow.Item("DET_PARR_BLOQUE_HORARIO").ToString()
                det_parrilla.DET_PARR_DIA_SEMANA = detrow.Item("DET_PARR_DIA_SEMANA").ToString()
                ' Each matching program row overwrites det_parrilla.Programa, so a detail keeps
                ' only the last program returned for its DET_PARRID.
                For Each prog As DataRow In res.Tables(2).Select("DET_PARRID=" + detrow.Item("DET_PARRID").ToString)
                    Dim prg As New Programa
                    prg.DET_PARRID = detrow.Item("DET_PARRID").ToString()
                    prg.PRG_CODMEGATIME = prog.Item("PRG_CODMEGATIME").ToString().Trim()
                    prg.PRG_GENERO = prog.Item("PRG_GENERO").ToString()
                    prg.PRG_SUBGENERO = prog.Item("PRG_SUBGENERO").ToString()
                    prg.PRG_PADRE = prog.Item("PRG_PADRE").ToString()
                    prg.PRG_IDCANAL = prog.Item("PRG_IDCANAL").ToString()
                    prg.CANAL = prog.Item("CANAL").ToString()
                    prg.PRG_NOMBRE = prog.Item("PRG_NOMBRE").ToString.Trim()
                    prg.PRG_FONDO = prog.Item("PRG_FONDO").ToString()
                    prg.PRG_TITULO = prog.Item("PRG_TITULO").ToString()
                    prg.PRG_COMENTARIOS = prog.Item("PRG_COMENTARIOS").ToString()
                    prg.PRG_LOGO = prog.Item("PRG_LOGO").ToString()
                    det_parrilla.Programa = prg
                Next

                ' Sized to the number of table 3 rows for this detail. With none, the detail
                ' receives an empty array.
                ReDim Preserve clasificaciones(res.Tables(3).Select("DET_PARRID=" + det_parrilla.DET_PARRID.ToString).Length - 1)
                Dim cant_clasif As Integer = 0
                For Each classrow As DataRow In res.Tables(3).Select("DET_PARRID=" + det_parrilla.DET_PARRID.ToString)
                    Dim classi As New CLASIFICACION
                    classi.CLA_ID = classrow.Item("CLA_ID").ToString()
                    classi.DET_PARRID = classrow.Item("DET_PARRID").ToString()
                    classi.CLA_TARIFA = classrow.Item("CLA_TARIFA").ToString()
                    classi.CLA_VALOR_BASE = classrow.Item("CLA_VALOR_BASE").ToString()
                    classi.CLA_ID_CANAL = classrow.Item("CLA_ID_CANAL").ToString()
                    classi.DET_PARRID_CANAL = classrow.Item("DET_PARRID_CANAL").ToString()
                    classi.CLA_CANAL = classrow.Item("CLA_CANAL").ToString()
                    clasificaciones(cant_clasif) = classi
                    cant_clasif = cant_clasif + 1
                Next
                det_parrilla.PRG_CLASIFICACION = clasificaciones
                ' The variable is reset after the array is handed to the detail. The next detail's
                ' ReDim Preserve then starts from Nothing and builds a new array instead of
                ' copying this one.
                clasificaciones = Nothing
                det_parrillas(cant_detalle_parrillas) = det_parrilla
                cant_detalle_parrillas =
                cant_detalle_parrillas + 1
            Next
            pa.Det_parrilla = det_parrillas
            ' Reset for the same reason, so each grid gets its own details array.
            det_parrillas = Nothing
            parrillas(i) = pa
            i =
            i + 1


        Next
        Respuesta.parrillas = parrillas
        Return Respuesta
    End Function

    ''' <summary>
    ''' Changes a grid's state through biztvscc_CambiarEstadoParrillas. It sends the company from
    ''' the query object and the PARRID from the grid, under the TEMA root element.
    ''' </summary>
    <WebMethod()> _
    Public Function CambiarEstadoParrilla(ByVal PARR As PARRILLA, ByVal consul As Consulta) As Resultado
        Dim result As New Resultado
        Param.Limpiar()
        Param.Agregar("COMPANIA", CStr(consul.IDCOMPANIA))
        Param.Agregar("PARRID", CStr(PARR.PARRID))
        Dim res As DataSet = objconn.executeSPDatos("biztvscc_CambiarEstadoParrillas", Param.GeneraDocXML("TEMA"), strconn)
        result.ID = res.Tables(0).Rows(0).Item("IDDB")
        result.DESCRIPCION = res.Tables(0).Rows(0).Item("mensaje")
        result.Estado = res.Tables(0).Rows(0).Item("status")
        Return result
    End Function
End Class
