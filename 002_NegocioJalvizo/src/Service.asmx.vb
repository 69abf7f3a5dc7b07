Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web

Imports COMUNES
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Service exposes SOAP web methods that all follow one pattern. Each fills the shared Param list,
''' passes Param.GeneraDocXML under a label to a stored procedure through objconn.executeSPDatos
''' with strconn, and casts the result to a DataSet. Single-result methods read IDDB, mensaje and
''' status from the first row of the first table. Query methods turn every row of that table into an
''' array of objects.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Service
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Param is one parameter list shared by every method of the instance. Each method calls
    ''' Limpiar before adding values, so nothing from an earlier call is sent to the next procedure.
    ''' </summary>
    Dim Param As New COMUNES.Parametros
    Dim objconn As New Coneccion
    ''' <summary>
    ''' The connection string is read once from the BASEINTERMEDIA application setting when the
    ''' instance is created. Every stored procedure call below uses it.
    ''' </summary>
    Dim strconn As String = Configuration.ConfigurationSettings.AppSettings.Get("BASEINTERMEDIA")

    <WebMethod()> _
    Public Function PublicarOrdenes(ByVal orden As orden) As Resultado

        ' RechazoDetalle stays Nothing unless a published detail line comes back with status 1.
        ' That is how the end of the method tells whether a detail override is needed.
        Dim Respuesta As New Resultado
        Dim RechazoDetalle As Resultado = Nothing
        Param.Limpiar()
        Param.Agregar("AGNID", orden.Agencia.AGNID)
        Param.Agregar("ORD_ESTADO", orden.ORD_ESTADO)
        Param.Agregar("ORD_NRO", orden.ORD_NRO)
        Param.Agregar("CLT_RUT", orden.Cliente.CLT_RUT)
        Param.Agregar("AGNM_RUT", orden.AGNM_RUT)
        Param.Agregar("ORD_AGNM_USR", orden.ORD_AGNM_USR)
        Param.Agregar("ORD_AGNM_RESP", orden.ORD_AGNM_RESP)
        Param.Agregar("AGNC_RUT", orden.Agencia.AGN_RUT)
        ' The order date is sent with plain ToString, so its text layout is whatever that value's
        ' ToString produces. This differs from the detail date, which is assembled piece by piece
        ' in PublicarDetalleOrdenes.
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
        Param.Agregar("ORD_TIPO_PUBLICIDAD", orden.ORD_TIPO_PUBLICIDAD)
        Param.Agregar("ORD_GRUPO_OBJETIVO", orden.ORD_GRUPO_OBJETIVO)
        Param.Agregar("COMPANIA", orden.COMPANIA)
        Param.Agregar("CONTROL_ESTADO", orden.CONTROL_ESTADO)
        Param.Agregar("ORD_NRO_AR", orden.ORD_NRO_AR)
        Param.Agregar("MOTIVO_AR", orden.MOTIVO_AR)
        Param.Agregar("EXPLICACION", orden.EXPLICACION)

        ' The order's procedure must run before the detail loop. Each detail call clears and
        ' refills the same Param list, so any order values still waiting in Param would be lost.
        Dim ds As DataSet = CType(objconn.executeSPDatos("biztvscc_publicarOrdenes", Param.GeneraDocXML("ORDEN"), strconn), DataSet)

        ' The ID is taken now because each detail line needs the database ID of the order before
        ' it can be published.
        Respuesta.ID = CInt(ds.Tables(0).Rows(0)("IDDB")).ToString
        Respuesta.Estado = CInt(ds.Tables(0).Rows(0)("status"))

        ' Status 1 is treated as a refusal, as the detail check and the refused-detail handling
        ' below show. Detail lines are therefore sent only when the order itself was not refused.
        If Respuesta.Estado <> "1" Then
            If orden.Detalles.Count > 0 Then
                For i As Integer = 0 To orden.Detalles.Count - 1
                    ' Empty entries in the Detalles collection are skipped instead of being sent
                    ' to the detail procedure.
                    If Not IsNothing(orden.Detalles(i)) Then
                        ' Stamping the order's database ID on the detail is what links the detail
                        ' row to the order in PublicarDetalleOrdenes.
                        orden.Detalles(i).ORDID = Respuesta.ID
                        Dim RespuestaDetalle As Resultado = PublicarDetalleOrdenes(orden.Detalles(i))
                        ' Only the last refused detail is kept, and results of accepted details
                        ' are discarded. For example, with detail statuses 0, 1 and 1, the third
                        ' detail's message and status end up in the response.
                        If RespuestaDetalle.Estado = 1 Then RechazoDetalle = RespuestaDetalle
                    End If
                Next
            End If
        End If



        ' The final ID, message and status are all read again from the order's first result row.
        ' The detail results touched only RechazoDetalle and the ORDID of each detail.
        Respuesta.ID = CLng(ds.Tables(0).Rows(0)("IDDB"))
        Respuesta.DESCRIPCION = CStr(ds.Tables(0).Rows(0)("mensaje"))
        Respuesta.Estado = CInt(ds.Tables(0).Rows(0)("status"))
        ' A refused detail line is reported with the order's ID.
        If Not RechazoDetalle Is Nothing Then
            ' Only the message and status are replaced, so the caller still receives the order's
            ' ID next to the detail's refusal text.
            Respuesta.DESCRIPCION = RechazoDetalle.DESCRIPCION
            Respuesta.Estado = RechazoDetalle.Estado
        End If

        Return Respuesta

    End Function
    ''' <summary>
    ''' This method has no WebMethod attribute, so it is not exposed over SOAP. Here it is called
    ''' only from PublicarOrdenes, which sets ORDID first. It clears Param, so it must not run while
    ''' another method still needs its own Param values.
    ''' </summary>
    Public Function PublicarDetalleOrdenes(ByVal detalle As DetalleOrden) As Resultado
        Dim Respuesta As New Resultado

        Param.Limpiar()
        Param.Agregar("ORDID", detalle.ORDID)
        Param.Agregar("TMA_COD_MEGATIME", detalle.tema.TMA_COD_MEGATIME)
        Param.Agregar("PRG_CODMEGATIME", detalle.programa.PRG_CODMEGATIME)
        Param.Agregar("DET_ORDIDAGM", detalle.DET_ORDIDAGM)
        ' The date is built as year/month/day with no zero padding. A value in month 3, day 5 is
        ' sent as the year followed by /3/5.
        Param.Agregar("DET_ORD_FEC", detalle.DET_ORD_FEC.Year.ToString & "/" & detalle.DET_ORD_FEC.Month.ToString & "/" & detalle.DET_ORD_FEC.Day.ToString)
        ' The time is joined the same way without padding, so 9:05:00 is sent as 9:5:0.
        Param.Agregar("DET_ORD_HORARIO", detalle.DET_ORD_HORARIO.Hour & ":" & detalle.DET_ORD_HORARIO.Minute & ":" & detalle.DET_ORD_HORARIO.Second)
        Param.Agregar("DET_ORD_TARIFA", detalle.DET_ORD_TARIFA)
        Param.Agregar("DET_ORD_VALOR", detalle.DET_ORD_VALOR)
        Param.Agregar("DET_ORD_UBICACION", detalle.DET_ORD_UBICACION)


        Param.Agregar("DET_PARRID_CANAL", detalle.DET_PARRID_CANAL)

        ' Each detail is sent to its own procedure under the DETALLE label. One call is made per
        ' detail line of the order.
        Dim ds As DataSet = CType(objconn.executeSPDatos("biztvscc_publicarDetalleOrdenes", Param.GeneraDocXML("DETALLE"), strconn), DataSet)
        Respuesta.ID = CLng(ds.Tables(0).Rows(0)("IDDB"))
        Respuesta.DESCRIPCION = CStr(ds.Tables(0).Rows(0)("mensaje"))
        Respuesta.Estado = CInt(ds.Tables(0).Rows(0)("status"))
        Return Respuesta
    End Function


    ''' <summary>
    ''' Registers a theme with the biztvscc_RegistrarTemas procedure under the TEMA label. The
    ''' theme's client and agency details are flattened into the same parameter list.
    ''' </summary>
    <WebMethod()> _
    Public Function PublicarTemas(ByVal tema As Tema) As Resultado
        Dim Respuesta As New Resultado
        Param.Limpiar()
        Param.Agregar("TMA_ESTADO", tema.TMA_ESTADO)
        Param.Agregar("CLT_RUT", tema.Cliente.CLT_RUT)
        Param.Agregar("CLT_RAZON_SOCIAL", tema.Cliente.CLT_RAZON_SOCIAL)
        Param.Agregar("TMA_COD_AG_MEDIOS", tema.TMA_COD_AG_MEDIOS)
        Param.Agregar("AGN_RUT", tema.Agencia.AGN_RUT)
        Param.Agregar("TMA_DURACION", tema.TMA_DURACION)
        Param.Agregar("TMA_GLOSA", tema.TMA_GLOSA)
        Param.Agregar("TMA_COOPERADO", tema.TMA_COOPERADO)
        Param.Agregar("TMA_OBS", tema.TMA_OBS)
        Param.Agregar("TMA_CALIDAD", tema.TMA_CALIDAD)
        ' As with the order date, the start date goes through plain ToString rather than a fixed
        ' year/month/day layout.
        Param.Agregar("TMA_FEC_DESDE", tema.TMA_FEC_DESDE.ToString)
        Param.Agregar("TMA_RUBRO", tema.TMA_RUBRO)
        Param.Agregar("TMA_MARCA", tema.TMA_MARCA)
        Param.Agregar("TMA_CAMPANA", tema.TMA_CAMPANA)
        Param.Agregar("TMA_PRODUCTO", tema.TMA_PRODUCTO)
        Param.Agregar("COMPANIA", tema.COMPANIA)
        Param.Agregar("CONTROL_ESTADO", tema.CONTROL_ESTADO)
        Param.Agregar("EQUIVALENCIA", tema.EQUIVALENCIA)

        Dim ds As DataSet = CType(objconn.executeSPDatos("biztvscc_RegistrarTemas", Param.GeneraDocXML("TEMA"), strconn), DataSet)
        ' The response uses the same three columns as every single-result call: IDDB as a Long,
        ' mensaje as text and status as an integer.
        Respuesta.ID = CLng(ds.Tables(0).Rows(0)("IDDB"))
        Respuesta.ID = CLng(ds.Tables(0).Rows(0)("IDDB"))
        Respuesta.DESCRIPCION = CStr(ds.Tables(0).Rows(0)("mensaje"))
        Respuesta.Estado = CInt(ds.Tables(0).Rows(0)("status"))

        Return Respuesta
    End Function

    ''' <summary>
    ''' Returns the order statuses for one company. Each row of the first result table becomes an
    ''' orden that carries only ID, number, status, company, rejection reason and rejection date.
    ''' </summary>
    <WebMethod()> _
    Public Function ConsultarEstadoOrdenes(ByVal consulta As Consulta) As Respuesta_Orden
        Dim Respuesta As New Respuesta_Orden
        Dim ORD() As orden
        Param.Limpiar()
        Param.Agregar("IDCOMPANIA", consulta.IDCOMPANIA)
        Dim ds As DataSet = CType(objconn.executeSPDatos("biztvscc_ConsultarEstadoOrdenes", Param.GeneraDocXML("CONSULTA"), strconn), DataSet)

        Dim nDatos As Integer                                                           'contador elementos array
        Dim i As Integer                                                                'contador de posiciones
        Dim r As DataRow                                                                'representa una fila 
        Dim o As orden                                                              'dato cargado
        'Verifica si el array Datos no tiene valores cargados
        Try
            If ORD Is Nothing Then
                'Lo inicializo con un elemento
                nDatos = 1
            Else
                'Caso contrario, utilizo un elemento nuevo
                nDatos = ORD.Length
            End If
        Catch ex As Exception
            nDatos = 1
        End Try
        ' The array length comes only from the row count of the first table. Whatever was set in
        ' nDatos above is replaced here.
        nDatos = ds.Tables(0).Rows.Count
        ' With zero rows this is ReDim ORD(-1), which gives an empty array rather than Nothing, so
        ' the caller receives an empty Ordenes list.
        ReDim Preserve ORD(nDatos - 1)
        '----------------------------
        i = 0                                                                           'inicializo una contador
        For Each r In ds.Tables(0).Rows                                                                   'para cada elemento del DataTable
            o = New orden                                                                               'crea la instancia del Dato a cargar
            'traspasa los datos de la fila al elemento de la coleccion. 
            o.ORDENID = CType(r.Item("IDDB").ToString, Long)
            o.ORD_NRO = r.Item("ORDEN").ToString
            o.ORD_ESTADO = r.Item("ESTADO").ToString
            o.COMPANIA = CType(r.Item("COMPANIA").ToString, Integer)
            ' The rejection reason and rejection date are carried in EXPLICACION and ORD_FEC. The
            ' orden type has no dedicated fields for them.
            o.EXPLICACION = r.Item("MOTIVO_RECHAZO").ToString
            o.ORD_FEC = r.Item("FECHA_RECHAZO").ToString
            '----------------------------------------------------
            ORD(i) = o                                                                           'Agrego el dato al array
            i = i + 1                                                                           'incremento el indice
        Next
        ' Rows are added in the order the procedure returns them, so the array order follows the
        ' result table.
        Respuesta.Ordenes = ORD
        Return Respuesta
    End Function
    ''' <summary>
    ''' Sends only the company and the order number, which goes under the key IDORDEN. The procedure
    ''' decides the new status from those two values.
    ''' </summary>
    <WebMethod()> _
    Public Function CambiarEstadoOrden(ByVal ORDEN As orden) As Resultado
        Dim Respuesta As New Resultado
        Dim ds As DataSet
        Param.Limpiar()
        Param.Agregar("COMPANIA", ORDEN.COMPANIA)
        Param.Agregar("IDORDEN", ORDEN.ORD_NRO)
        ds = CType(objconn.executeSPDatos("biztvscc_CambiarEstadoOrden", Param.GeneraDocXML("ORDEN"), strconn), DataSet)
        ' A missing, null or non-numeric IDDB leaves the ID at 0 instead of failing. The message
        ' and status below are read without this guard, so an empty result still throws there.
        Try
            Respuesta.ID = CLng(ds.Tables(0).Rows(0)("IDDB"))
        Catch ex As Exception
            Respuesta.ID = 0
        End Try

        Respuesta.DESCRIPCION = CStr(ds.Tables(0).Rows(0)("mensaje"))
        Respuesta.Estado = CInt(ds.Tables(0).Rows(0)("status"))

        Return Respuesta
    End Function

    ''' <summary>
    ''' Mirrors ConsultarEstadoOrdenes for themes. Here the company ID is passed as a string and
    ''' copied onto each returned Tema.
    ''' </summary>
    <WebMethod()> _
    Public Function ConsultarEstadoTemas(ByVal consulta As Consulta) As Respuesta_tema
        Dim Respuesta As New Respuesta_tema
        Dim TMA() As Tema
        Param.Limpiar()
        Param.Agregar("IDCOMPANIA", consulta.IDCOMPANIA.ToString)
        Dim ds As DataSet = CType(objconn.executeSPDatos("biztvscc_ConsultarEstadoTemas", Param.GeneraDocXML("CONSULTA"), strconn), DataSet)

        Dim nDatos As Integer                                                           'contador elementos array
        Dim i As Integer                                                                'contador de posiciones
        Dim r As DataRow                                                                'representa una fila 
        Dim T As Tema       ''dato cargado
        'Verifica si el array Datos no tiene valores cargados
        Try
            If TMA Is Nothing Then
                'Lo inicializo con un elemento
                nDatos = 1
            Else
                'Caso contrario, utilizo un elemento nuevo
                nDatos = TMA.Length
            End If
        Catch ex As Exception
            nDatos = 1
        End Try
        nDatos = ds.Tables(0).Rows.Count
        ' As with orders, zero result rows give an empty Temas array.
        ReDim Preserve TMA(nDatos - 1)
        '----------------------------
        i = 0                                                                           'inicializo una contador
        For Each r In ds.Tables(0).Rows                                                                   'para cada elemento del DataTable
            T = New Tema                                                                               'crea la instancia del Dato a cargar
            'traspasa los datos de la fila al elemento de la coleccion. 
            T.IDTEMA = CType(r.Item("IDTEMA"), Integer)
            T.TMA_COD_MEGATIME = CType(r.Item("CODMEGATIME"), String)
            T.EQUIVALENCIA = CType(r.Item("EQUIVALENCIA"), String)
            ' The rejection reason and date are returned in TMA_GLOSA and TMA_FEC_DESDE. Callers
            ' must read those fields with that meaning in query results.
            T.TMA_GLOSA = r.Item("MOTIVO_RECHAZO").ToString
            T.TMA_FEC_DESDE = r.Item("FECHA_RECHAZO").ToString
            ' The company comes from the query argument, not from the result row, so every theme
            ' returned carries the requested company.
            T.COMPANIA = consulta.IDCOMPANIA
            '----------------------------------------------------
            TMA(i) = T                                                                           'Agrego el dato al array
            i = i + 1                                                                           'incremento el indice
        Next
        Respuesta.Temas = TMA
        Return Respuesta

    End Function

    ''' <summary>
    ''' Only the theme ID is sent. The procedure works out the status change from that ID alone.
    ''' </summary>
    <WebMethod()> _
    Public Function CambiarEstadoTemas(ByVal TEMA As Tema) As Resultado

        Dim Respuesta As New Resultado
        Dim ds As DataSet
        Param.Limpiar()
        Param.Agregar("IDTEMA", TEMA.IDTEMA.ToString)
        ds = CType(objconn.executeSPDatos("biztvscc_CambiarEstadoTemas", Param.GeneraDocXML("TEMA"), strconn), DataSet)
        Respuesta.ID = CLng(ds.Tables(0).Rows(0)("IDDB"))
        Respuesta.DESCRIPCION = CStr(ds.Tables(0).Rows(0)("mensaje"))
        Respuesta.Estado = CInt(ds.Tables(0).Rows(0)("status"))

        Return Respuesta


    End Function

    ''' <summary>
    ''' Registers a client from four values under the CLIENTE label and returns the usual IDDB,
    ''' mensaje and status result.
    ''' </summary>
    <WebMethod()> _
    Public Function RegistrarClientes(ByVal cliente As cliente) As Resultado
        Dim Respuesta As New Resultado
        Param.Limpiar()
        Param.Agregar("CLT_RUT", cliente.CLT_RUT)
        Param.Agregar("CLT_RAZON_SOCIAL", cliente.CLT_RAZON_SOCIAL)
        Param.Agregar("COMPANIA", cliente.COMPANIA)
        Param.Agregar("EQUIVALENCIA", cliente.EQUIVALENCIA)

        Dim ds As DataSet = CType(objconn.executeSPDatos("biztvscc_RegistrarClientes", Param.GeneraDocXML("CLIENTE"), strconn), DataSet)
        Respuesta.ID = CLng(ds.Tables(0).Rows(0)("IDDB"))
        Respuesta.DESCRIPCION = CStr(ds.Tables(0).Rows(0)("mensaje"))
        Respuesta.Estado = CInt(ds.Tables(0).Rows(0)("status"))


        Return Respuesta

    End Function

    ''' <summary>
    ''' Builds a nested result from four tables returned by one procedure call. Table 0 holds the
    ''' grids, table 1 their detail rows keyed by PARRID, table 2 program rows keyed by DET_PARRID,
    ''' and table 3 classification rows keyed by DET_PARRID.
    ''' </summary>
    <WebMethod()> _
    Public Function ConsultarEstadoParrillas(ByVal consulta As Consulta) As Respuesta_Parrilla
        Dim Respuesta As New Respuesta_Parrilla
        Dim PARR() As PARRILLA
        Param.Limpiar()
        Param.Agregar("IDCOMPANIA", consulta.IDCOMPANIA)
        Dim ds As DataSet = CType(objconn.executeSPDatos("biztvscc_ConsultarEstadoParrillas", Param.GeneraDocXML("CONSULTA"), strconn), DataSet)

        Dim nDatos As Integer                                                           'contador elementos array
        Dim i, cant_detalle_parrillas, cant_clasif As Integer                                                                'contador de posiciones
        Dim r, rdet, rMega, rClas As DataRow                                                                'representa una fila 
        Dim p As PARRILLA                                    'dato cargado
        Dim Det_PARR() As DETALLE_PARRILLA
        Dim Det As DETALLE_PARRILLA
        Dim Clas() As CLASIFICACION
        Dim Clasificacion As CLASIFICACION
        Dim Programa As Programa
        'Verifica si el array Datos no tiene valores cargados
        Try
            If PARR Is Nothing Then
                'Lo inicializo con un elemento
                nDatos = 1
            Else
                'Caso contrario, utilizo un elemento nuevo
                nDatos = PARR.Length
            End If
        Catch ex As Exception
            nDatos = 1
        End Try
        nDatos = ds.Tables(0).Rows.Count
        ' Zero grid rows give an empty parrillas array.
        ReDim Preserve PARR(nDatos - 1)
        '----------------------------
        i = 0                                                                           'inicializo una contador
        For Each r In ds.Tables(0).Rows                                                                   'para cada elemento del DataTable
            p = New PARRILLA                                                                               'crea la instancia del Dato a cargar
            'traspasa los datos de la fila al elemento de la coleccion.
            p.PARRID = CType(r.Item("PARRID").ToString, Long)
            p.PARR_ESTADO = r.Item("PARR_ESTADO").ToString
            p.PARRID_CANAL = r.Item("PARRID_CANAL").ToString
            p.PARRID_AGM = r.Item("PARRID_AGM").ToString
            p.PARR_CANAL = r.Item("PARR_CANAL").ToString
            p.PARR_ZONA = r.Item("PARR_ZONA").ToString
            p.PARR_PERIODO = r.Item("PARR_PERIODO").ToString
            p.PARR_FEC_DESDE = r.Item("PARR_FEC_DESDE").ToString
            p.PARR_FEC_HASTA = r.Item("PARR_FEC_HASTA").ToString
            p.PARR_COMENTARIOS = r.Item("PARR_COMENTARIOS").ToString
            p.PARR_CONTACTOS = r.Item("PARR_CONTACTOS").ToString

            '----------------------------------------------------

            '-------- BUCLE PARA DETALLES  PARRILLAS ----------------------------------'
            ReDim Preserve Det_PARR(ds.Tables(1).Select("PARRID=" & p.PARRID.ToString).Length - 1)
            ' The detail counter restarts for each grid, so slots are filled from index 0 up to
            ' the matched count minus one.
            cant_detalle_parrillas = 0
            For Each rdet In ds.Tables(1).Select("PARRID=" & p.PARRID.ToString)
                Det = New DETALLE_PARRILLA
                Det.DET_PARRID = CType(rdet.Item("DET_PARRID").ToString, Integer)
                Det.PARRID = CType(rdet.Item("PARRID").ToString, Integer)
                Det.PRG_CODMEGATIME = rdet.Item("PRG_CODMEGATIME").ToString.Trim
                Det.DET_PARRID_CANAL = rdet.Item("DET_PARRID_CANAL").ToString
                Det.DET_PARRID_AGM = rdet.Item("DET_PARRID_AGM").ToString
                Det.DET_PARR_FEC = rdet.Item("DET_PARR_FEC").ToString
                Det.DET_PARR_HORA_INI = rdet.Item("DET_PARR_HORA_INI").ToString
                Det.DET_PARR_HORA_FIN = rdet.Item("DET_PARR_HORA_FIN").ToString
                Det.DET_PARR_BLOQUE_HORARIO = rdet.Item("DET_PARR_BLOQUE_HORARIO").ToString
                Det.DET_PARR_DIA_SEMANA = rdet.Item("DET_PARR_DIA_SEMANA").ToString
                ' Every matching program row overwrites Det.Programa, so only the last match is
                ' kept. If nothing matches, the detail keeps the empty Programa value of a new
                ' DETALLE_PARRILLA.
                For Each rMega In ds.Tables(2).Select("DET_PARRID=" & rdet.Item("DET_PARRID").ToString)
                    Programa = New Programa
                    Programa.DET_PARRID = CType(rdet.Item("DET_PARRID").ToString, Integer)
                    Programa.PRG_CODMEGATIME = rMega.Item("PRG_CODMEGATIME").ToString.Trim
                    Programa.PRG_GENERO = rMega.Item("PRG_GENERO").ToString
                    Programa.PRG_SUBGENERO = rMega.Item("PRG_SUBGENERO").ToString
                    Programa.PRG_PADRE = rMega.Item("PRG_PADRE").ToString
                    Programa.PRG_IDCANAL = rMega.Item("PRG_IDCANAL").ToString
                    Programa.CANAL = rMega.Item("CANAL").ToString
                    Programa.PRG_NOMBRE = rMega.Item("PRG_NOMBRE").ToString.Trim
                    Programa.PRG_FONDO = rMega.Item("PRG_FONDO").ToString
                    Programa.PRG_TITULO = rMega.Item("PRG_TITULO").ToString
                    Programa.PRG_COMENTARIOS = rMega.Item("PRG_COMENTARIOS").ToString
                    Programa.PRG_LOGO = rMega.Item("PRG_LOGO").ToString
                    Det.Programa = Programa
                Next
                '-------- BUCLE PARA CLASIFICACIONES  ----------------------------------'
                ReDim Preserve Clas(ds.Tables(3).Select("DET_PARRID=" & Det.DET_PARRID.ToString).Length - 1)
                cant_clasif = 0
                For Each rClas In ds.Tables(3).Select("DET_PARRID=" & Det.DET_PARRID.ToString)
                    Clasificacion = New CLASIFICACION
                    Clasificacion.CLA_ID = CType(rClas.Item("CLA_ID").ToString, Integer)
                    Clasificacion.DET_PARRID = CType(rClas.Item("DET_PARRID").ToString, Integer)
                    Clasificacion.CLA_TARIFA = rClas.Item("CLA_TARIFA").ToString
                    ' CLA_VALOR_BASE is converted to Long while the other numeric classification
                    ' fields are Integer. A value too large for the target type throws during
                    ' conversion.
                    Clasificacion.CLA_VALOR_BASE = CType(rClas.Item("CLA_VALOR_BASE").ToString, Long)
                    Clasificacion.CLA_ID_CANAL = CType(rClas.Item("CLA_ID_CANAL").ToString, Integer)
                    Clasificacion.DET_PARRID_CANAL = CType(rClas.Item("DET_PARRID_CANAL").ToString, Integer)
                    Clasificacion.CLA_CANAL = CType(rClas.Item("CLA_CANAL").ToString, Integer)
                    Clas(cant_clasif) = Clasificacion
                    cant_clasif = cant_clasif + 1                                                                           'incremento el indice
                Next
                '-------- FIN  BUCLE PARA CLASIFICACIONES  ----------------------------------'
                Det.PRG_CLASIFICACION = Clas
                ' Clearing Clas makes the next ReDim Preserve start from nothing. No
                ' classification of this detail is then copied into the next detail's array.
                Clas = Nothing

                Det_PARR(cant_detalle_parrillas) = Det
                cant_detalle_parrillas = cant_detalle_parrillas + 1
            Next
            '-------- FIN BUCLE PARA DETALLES  PARRILLAS ----------------------------------'

            p.Det_parrilla = Det_PARR
            ' Clearing Det_PARR does the same for grids, so the next grid's detail array does not
            ' start with entries copied from this one.
            Det_PARR = Nothing



            PARR(i) = p                                                                           'Agrego el dato al array
            i = i + 1                                                                           'incremento el indice
        Next
        Respuesta.parrillas = PARR
        Return Respuesta
    End Function

    ''' <summary>
    ''' The company comes from the separate Consulta argument, and the grid from PARR. The
    ''' parameters are labelled TEMA, the same label CambiarEstadoTemas uses.
    ''' </summary>
    <WebMethod()> _
    Public Function CambiarEstadoParrilla(ByVal PARR As PARRILLA, ByVal consul As Consulta) As Resultado


        Dim Respuesta As New Resultado
        Dim ds As DataSet
        Param.Limpiar()
        Param.Agregar("COMPANIA", consul.IDCOMPANIA)
        Param.Agregar("PARRID", PARR.PARRID)
        ds = CType(objconn.executeSPDatos("biztvscc_CambiarEstadoParrillas", Param.GeneraDocXML("TEMA"), strconn), DataSet)
        ' Reads the same IDDB, mensaje and status columns as the other state-change calls. Here
        ' the IDDB read has no fallback to 0.
        Respuesta.ID = CLng(ds.Tables(0).Rows(0)("IDDB"))
        Respuesta.DESCRIPCION = CStr(ds.Tables(0).Rows(0)("mensaje"))
        Respuesta.Estado = CInt(ds.Tables(0).Rows(0)("status"))

        Return Respuesta


    End Function

End Class
