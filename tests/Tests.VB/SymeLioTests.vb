Imports System.Xml
Imports SWI = ServWinJalviZoInitiative.SWInitiative

' SymeLio's SWInitiative on the running host (./start), reached through the Windows service's own
' proxy. Data is written with parameterised statements; spots and orders that a test does not list are
' made in final states, which the Windows service leaves alone.
Public Class SymeLioTests
    ''' <summary>
    ''' Key passed as the first argument to most service calls; the last test shows that an unknown
    ''' key makes the service answer with code -2 instead.
    ''' </summary>
    Private Const Clave As String = "JalviZo"
    ''' <summary>
    ''' Proxy to the service on the running host; every test calls the service only through this
    ''' instance.
    ''' </summary>
    Private ReadOnly ws As New SWI.SWInitiative()
    ''' <summary>
    ''' Used only by Revisa to read the result code out of a returned DataSet.
    ''' </summary>
    Private ReadOnly libreria As New BRARETIX.Libreria()
    ''' <summary>
    ''' The first 12 of the 32 hex digits of a fresh Guid in "N" format. It is appended to every
    ''' code a test writes, so rows from this test never match rows left by other tests or earlier
    ''' runs, and the row filters further down find only this test's data.
    ''' </summary>
    Private ReadOnly u As String = Guid.NewGuid().ToString("N").Substring(0, 12)

    ''' <summary>
    ''' Inserts a spot and returns its new idtema through RETURNING. Gloss and material are derived
    ''' from agMedios: for "D" &amp; u they become "Glosa D" &amp; u and "MAT-D" &amp; u, which
    ''' ListarDetalleOrdenes checks. With the default codigo the spot gets an empty
    ''' tma_cod_megatime.
    ''' </summary>
    Private Shared Function NuevoTema(estado As String, agMedios As String, Optional codigo As String = "") As Integer
        Return Valor("INSERT INTO tema (compania, tma_estado, clt_rut, tma_cod_ag_medios, tma_glosa, tma_duracion, codigo_material, tma_cod_megatime) " &
                     "VALUES (7011, @p0, '11111111-1', @p1, @p2, 30, @p3, @p4) RETURNING idtema", estado, agMedios, "Glosa " & agMedios, "MAT-" & agMedios, codigo)
    End Function

    ''' <summary>
    ''' Inserts an order and returns its ordid; its canal is "C" &amp; nro. Exactly one
    ''' detalle_orden line is always written, whatever cantidad says, so passing 2 leaves the
    ''' declared count above the single stored line.
    ''' </summary>
    Private Shared Function NuevaOrden(estado As String, nro As String, Optional cantidad As Integer = 1, Optional temaLinea As String = "") As Integer
        Dim id As Integer = Valor("INSERT INTO orden (compania, ord_estado, ord_nro, ord_canal, cantidad_detalle) VALUES (7011, @p0, @p1, @p2, @p3) RETURNING ordid", estado, nro, "C" & nro, cantidad)
        ' The line points to a spot only through tma_cod_megatime = temaLinea; with the default it
        ' matches no spot code that NuevoTema writes unless one is given. The returned det_ordid
        ' is not used here.
        Sql("INSERT INTO detalle_orden (ordid, tma_cod_megatime, prg_codmegatime, det_ord_fec, det_ord_horario, det_ord_valor) VALUES (@p0, @p1, 'P1', '2024-03-05', '21:30', 1500) RETURNING det_ordid", id, temaLinea)
        Return id
    End Function

    ''' <summary>
    ''' LoadXml throws XmlException on malformed text, so a service reply that is not well-formed
    ''' fails the test right here.
    ''' </summary>
    Private Shared Function Leer(xml As String) As XmlDocument
        Dim d As New XmlDocument()
        d.LoadXml(xml)
        Return d
    End Function

    ''' <summary>
    ''' Returns the result code as text: "0" on success, or error codes such as "-21" or "-2" that
    ''' tests compare directly. All five extra arguments are passed empty.
    ''' </summary>
    Private Function Revisa(ds As DataSet) As String
        Return libreria.RevisaErrores(ds, "", "", "", "", "")
    End Function

    ''' <summary>
    ''' Names are split on commas with no trimming, so they must be listed without spaces. The
    ''' message names the first missing column.
    ''' </summary>
    Private Shared Sub TieneColumnas(t As DataTable, nombres As String)
        For Each n As String In nombres.Split(","c)
            Assert.True(t.Columns.Contains(n), "falta la columna " & n)
        Next
    End Sub

    <Fact>
    Public Sub ListarAvisosDaLosTemasPendientesEIgnoraLoQueRecibe()
        ' Only the spot in state "1" is expected in the listing; the one in state "5" must be left
        ' out.
        Dim pendiente As Integer = NuevoTema("1", "P" & u)
        Dim rechazado As Integer = NuevoTema("5", "R" & u)
        ' The service sends whatever its shared Parametros still holds from the orders run.
        Dim ds As DataSet = ws.LISTAR_AVISOS(Clave, Parametros("ORDID", "1", "MOTIVO", "<rechazo></rechazo>"))
        Assert.Equal("0", Revisa(ds))
        Dim t As DataTable = ds.Tables(0)
        TieneColumnas(t, "CLT_RUT,CLT_RAZON_SOCIAL,AGNM_RUT,TMA_COD_AG_MEDIOS,COD_AGENMEDIO,NOM_AGENMEDIO,TMA_COD_AG_CREATIVA,NOM_AGENCREATIVA,TMA_DURACION,TMA_GLOSA,TMA_COOPERADO,TMA_OBS,TMA_CALIDAD,TMA_FEC_DESDE,TMA_RUBRO,TMA_MARCA,TMA_CAMPANA,TMA_PRODUCTO,IDTEMA")
        ' Filtering by this test's own idtema ignores whatever other pending spots the database
        ' holds; Assert.Single also catches duplicates.
        Dim filas() As DataRow = t.Select("IDTEMA = " & pendiente)
        Assert.Single(filas)
        Assert.Equal("P" & u, filas(0)("TMA_COD_AG_MEDIOS"))
        ' ToString is used so the check does not depend on the column's data type; 30 is the
        ' duration NuevoTema always writes.
        Assert.Equal("30", filas(0)("TMA_DURACION").ToString())
        Assert.Empty(t.Select("IDTEMA = " & rechazado))
    End Sub

    <Fact>
    Public Sub ActualizaAvisosGuardaEstadoYCodigo()
        Dim id As Integer = NuevoTema("5", "A" & u, "0")
        ' Parameter names and values alternate in the Parametros call; idtema is passed as text.
        ws.ACTUALIZA_AVISOS(Clave, Parametros("COD_MEGATIME", "MT" & u, "ESTADO", "2", "IDTEMA", id.ToString()))
        ' The result is read straight from the table rather than through the service, so the test
        ' checks what was actually stored.
        Dim r As DataRow = Sql("SELECT tma_estado, tma_cod_megatime FROM tema WHERE idtema = @p0", id).Rows(0)
        Assert.Equal("2", r("tma_estado"))
        Assert.Equal("MT" & u, r("tma_cod_megatime"))
    End Sub

    <Fact>
    Public Sub ActualizaRechazoTemaGuardaElMotivoTalCual()
        Dim id As Integer = NuevoTema("5", "RT" & u, "0")
        ' The reason carries the spot id plus a CDATA section holding "&" and "<", which XML would
        ' otherwise escape. Equality at the next check proves the whole string, CDATA wrapper
        ' included, is stored without change.
        Dim motivo As String = "<rechazo><Tema><tma_id>" & id & "</tma_id><cod_rechazo>3</cod_rechazo><mot_rechazo><![CDATA[Duración & calidad <mala>]]></mot_rechazo></Tema></rechazo>"
        ws.ACTUALIZA_RECHAZO_TEMA(Clave, Parametros("tmaID", id.ToString(), "MOTIVO", motivo))
        Assert.Equal(motivo, Valor("SELECT tma_motivo_rechazo FROM tema WHERE idtema = @p0", id))
    End Sub

    <Fact>
    Public Sub ListarOrdenesDaLasPendientesConTodasSusLineas()
        Dim pendiente As Integer = NuevaOrden("1", "LP" & u)
        Dim aceptada As Integer = NuevaOrden("10", "LA" & u)
        ' Declares two lines but gets one, so it is pending yet must not be listed.
        Dim incompleta As Integer = NuevaOrden("1", "LI" & u, 2)
        Dim ds As DataSet = ws.LISTAR_ORDENES(Clave, Parametros())
        Assert.Equal("0", Revisa(ds))
        Dim t As DataTable = ds.Tables(0)
        TieneColumnas(t, "ORD_NRO,ORD_FEC,ANULAREEMPLAZA,MOTIVOANULA,AGNM_RUT,ORD_AGNM_NOMBRE,ORD_AGNM_USR,AGNC_RUT,AGN_NOMBRE,CLT_RUT,CLT_RAZON_SOCIAL,ORD_MEDIO,ORD_CANAL,ORD_EJEC_CANAL,ORD_SOPORTE,ORD_OBSERVACIONES,ORD_CONTRATO,ORD_PERIODO,ORD_PRESUPUESTO,ORD_PRODUCTO,ORD_CAMPANA,ORD_TIPO_PUBLICIDAD,ORD_PARR_ZONA,CANTIDAD_DETALLE,ORD_GRUPO_OBJETIVO,ORDID")
        Dim filas() As DataRow = t.Select("ORDID = " & pendiente)
        Assert.Single(filas)
        Assert.Equal("LP" & u, filas(0)("ORD_NRO"))
        ' Equals the default cantidad of 1, matching the one line NuevaOrden writes.
        Assert.Equal("1", filas(0)("CANTIDAD_DETALLE").ToString())
        Assert.Empty(t.Select("ORDID = " & aceptada))
        Assert.Empty(t.Select("ORDID = " & incompleta))
    End Sub

    <Fact>
    Public Sub ListarDetalleOrdenesDaLasLineasConSuTema()
        ' The spot's code "MD" & u is the same code the order line points to, so the line can be
        ' joined to this spot. Its idtema is not needed.
        NuevoTema("2", "D" & u, "MD" & u)
        Dim orden As Integer = NuevaOrden("10", "D" & u, 1, "MD" & u)
        Dim ds As DataSet = ws.LISTAR_DETALLEORDENES(Clave, Parametros("ORDID", orden.ToString()))
        Assert.Equal("0", Revisa(ds))
        Dim t As DataTable = ds.Tables(0)
        TieneColumnas(t, "DET_ORDID,TMA_COD_MEGATIME,TMA_GLOSA,TMA_DURACION,TMA_COOPERADO,TMA_CALIDAD,PRG_CODMEGATIME,DET_ORD_FEC,DET_ORD_HORARIO,DET_ORD_TARIFA,DET_ORD_VALOR,DET_ORD_UBICACION,DET_PARRID_CANAL,TMA_COD_MATERIAL_INTERNO")
        ' Exactly one row, because NuevaOrden stores a single line for the order.
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(Valor("SELECT det_ordid FROM detalle_orden WHERE ordid = @p0", orden).ToString(), t.Rows(0)("DET_ORDID").ToString())
        Assert.Equal("Glosa D" & u, t.Rows(0)("TMA_GLOSA"))
        Assert.Equal("MAT-D" & u, t.Rows(0)("TMA_COD_MATERIAL_INTERNO"))
    End Sub

    <Fact>
    Public Sub ListarDetalleOrdenesInformaLasLineasQueNoSePuedenEnviar()
        ' A line whose spot has no code: the second result set carries the code (child 0) and the
        ' message (child 1) the service reads from //usuario1.
        Dim orden As Integer = NuevaOrden("10", "E" & u, 1, "SIN" & u)
        ' The line points to "SIN" & u, a code no spot carries, so it cannot be sent.
        Dim ds As DataSet = ws.LISTAR_DETALLEORDENES(Clave, Parametros("ORDID", orden.ToString()))
        Assert.Equal("-21", Revisa(ds))
        ' GetXml serialises every table of the DataSet. The first usuario1 element anywhere in it
        ' holds the code and the message.
        Dim fila As XmlNode = Leer(ds.GetXml()).SelectSingleNode("//usuario1")
        Assert.Equal("-21", fila.ChildNodes(0).InnerText)
        Assert.Contains("SIN" & u, fila.ChildNodes(1).InnerText)
    End Sub

    <Fact>
    Public Sub ActualizaOrdenesGuardaElEstado()
        Dim id As Integer = NuevaOrden("10", "O" & u)
        ws.ACTUALIZA_ORDENES(Clave, Parametros("ORDID", id.ToString(), "NORDEN", "O" & u, "CANAL", "CO" & u, "ESTADO", "22"))
        Dim r As DataRow = Sql("SELECT ord_estado, ord_fec_rechazo FROM orden WHERE ordid = @p0", id).Rows(0)
        Assert.Equal("22", r("ord_estado"))
        ' Setting state "22" must also stamp a rejection date, so the column is only checked for
        ' not being null.
        Assert.False(IsDBNull(r("ord_fec_rechazo")))
    End Sub

    <Fact>
    Public Sub ActualizaRechazoReemplazaElMotivoConUnTextoLargo()
        Dim id As Integer = NuevaOrden("10", "RL" & u)
        ' A first, empty reason makes sure a rejection row already exists, so the second call has
        ' to replace it.
        ws.ACTUALIZA_RECHAZO(Clave, Parametros("ORDID", id.ToString(), "MOTIVO", "<rechazo></rechazo>"))
        Dim largo As String = "<rechazo><enc><ord_nro>RL" & u & "</ord_nro><cod_rechazo>21</cod_rechazo><mot_rechazo>" &
            String.Concat(Enumerable.Repeat("Campaña sin exhibición; ", 400)) & "</mot_rechazo></enc></rechazo>"
        ' Each repeat is 24 characters, so 400 of them give 9,600 before the wrapper. This guards
        ' that the text really is long.
        Assert.True(largo.Length > 9000)
        ws.ACTUALIZA_RECHAZO(Clave, Parametros("ORDID", id.ToString(), "MOTIVO", largo))
        Dim t As DataTable = Sql("SELECT ord_motivo_rechazo FROM orden_rechazo WHERE ordid = @p0", id)
        ' One row means the second call replaced the earlier reason instead of adding another.
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(largo, t.Rows(0)(0))
    End Sub

    <Fact>
    Public Sub DespacharParrillaGuardaLaLineaBuenaYDevuelveElErrorDeLaOtra()
        Dim prg As String = "CT" & u
        Sql("INSERT INTO programa (prg_codmegatime, compania, prg_idcanal, canal) VALUES (@p0, 7011, @p1, 'CT') RETURNING prg_codmegatime", prg, u)
        ' {0} is the channel's line id and {1} the program code; both lines share the same date,
        ' hours and classification.
        Dim linea As String = "<REGISTRODETALLE><DET_PARRID_CANAL>{0}</DET_PARRID_CANAL><PRG_CODMEGATIME>{1}</PRG_CODMEGATIME><DET_PARR_FEC>2024-03-05</DET_PARR_FEC>" &
            "<DET_PARR_HORA_INI>21:00</DET_PARR_HORA_INI><DET_PARR_HORA_FIN>22:00</DET_PARR_HORA_FIN>" &
            "<CLASIFICACION><CLA_ID_CANAL>1</CLA_ID_CANAL><CLA_TARIFA>A</CLA_TARIFA><CLA_VALOR_BASE>1500000</CLA_VALOR_BASE><CLA_CANAL>13</CLA_CANAL></CLASIFICACION></REGISTRODETALLE>"
        Dim respuesta As String = ws.DESPACHAR_PARRILLA("<PARRILLA><COMPANIA>7011</COMPANIA><PARRID_CANAL>G" & u & "</PARRID_CANAL>" &
            "<PARR_FEC_DESDE>2024-03-01</PARR_FEC_DESDE><PARR_FEC_HASTA>2024-03-31</PARR_FEC_HASTA><DETALLE>" &
            String.Format(linea, 1001, prg) & String.Format(linea, 1002, "NO" & u) & "</DETALLE></PARRILLA>")
        Dim d As XmlDocument = Leer(respuesta)
        Assert.Equal("G" & u, d.SelectSingleNode("/MENSAJE/PARRID_CANAL").InnerText)
        Assert.Equal("0", d.SelectSingleNode("/MENSAJE/ERROR/ERRORID").InnerText)
        ' The accepted line is found by IDDETALLE and the rejected one by DET_PARRID_CANAL, the
        ' elements the reply is expected to carry for each outcome.
        Dim buena As XmlNode = d.SelectSingleNode("//REGISTRODETALLE[IDDETALLE='1001']")
        Assert.Equal("0", buena.SelectSingleNode("ERROR/ERRORID").InnerText)
        Dim mala As XmlNode = d.SelectSingleNode("//REGISTRODETALLE[DET_PARRID_CANAL='1002']")
        Assert.NotEqual("0", mala.SelectSingleNode("ERROR/ERRORID").InnerText)
        Assert.Contains("NO" & u, mala.SelectSingleNode("ERROR/GLOSAERROR").InnerText)
        ' The grid is found through the PARRID_AGM the reply returns. The join with clasificacion
        ' shows the classification was stored with its line.
        Dim t As DataTable = Sql("SELECT d.det_parrid, d.det_parrid_canal, c.cla_valor_base FROM det_parrilla d JOIN clasificacion c ON c.det_parrid = d.det_parrid " &
                                 "WHERE d.parrid = @p0", d.SelectSingleNode("/MENSAJE/PARRID_AGM").InnerText)
        ' A single row proves the failing line was not saved alongside the good one.
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(buena.SelectSingleNode("DET_ORDID").InnerText, t.Rows(0)("det_parrid").ToString())
        Assert.Equal("1001", t.Rows(0)("det_parrid_canal").ToString())
        Assert.Equal("1500000", t.Rows(0)("cla_valor_base").ToString())
    End Sub

    <Fact>
    Public Sub DespacharParrillaConLaCabeceraErroneaNoGuardaNada()
        ' The start date is after the end date and the detail is empty, so the header alone must
        ' be rejected.
        Dim respuesta As String = ws.DESPACHAR_PARRILLA("<PARRILLA><COMPANIA>7011</COMPANIA><PARRID_CANAL>X" & u & "</PARRID_CANAL>" &
            "<PARR_FEC_DESDE>2024-03-31</PARR_FEC_DESDE><PARR_FEC_HASTA>2024-03-01</PARR_FEC_HASTA><DETALLE /></PARRILLA>")
        Dim d As XmlDocument = Leer(respuesta)
        Assert.NotEqual("0", d.SelectSingleNode("/MENSAJE/ERROR/ERRORID").InnerText)
        Assert.NotEqual("", d.SelectSingleNode("/MENSAJE/ERROR/GLOSAERROR").InnerText)
        ' count(*) comes back as a 64-bit value, hence CLng and the 0L literal.
        Assert.Equal(0L, CLng(Valor("SELECT count(*) FROM parrilla WHERE parrid_canal = @p0", "X" & u)))
    End Sub

    <Fact>
    Public Sub DespacharCodigoAvisoCodificaElTemaDeLaAgencia()
        ' Starts in state "5" with code "0", so the later checks show the dispatch changed both
        ' values.
        Dim id As Integer = NuevoTema("5", "CA" & u, "0")
        Dim d As XmlDocument = Leer(ws.DESPACHAR_CODIGO_AVISO("<AVISO><COD_AG_MEDIOS>CA" & u & "</COD_AG_MEDIOS><COD_MEGATIME>MC" & u & "</COD_MEGATIME></AVISO>"))
        Assert.Equal("0", d.SelectSingleNode("/MENSAJE/ERROR/ERRORID").InnerText)
        Assert.Equal("MC" & u, d.SelectSingleNode("/MENSAJE/COD_MEGATIME").InnerText)
        Assert.Equal("CA" & u, d.SelectSingleNode("/MENSAJE/COD_AG_MEDIOS").InnerText)
        Dim r As DataRow = Sql("SELECT tma_estado, tma_cod_megatime FROM tema WHERE idtema = @p0", id).Rows(0)
        Assert.Equal("2", r("tma_estado"))
        Assert.Equal("MC" & u, r("tma_cod_megatime"))
        ' A spot the agency never published is an error, not a silent success.
        d = Leer(ws.DESPACHAR_CODIGO_AVISO("<AVISO><COD_AG_MEDIOS>NO" & u & "</COD_AG_MEDIOS><COD_MEGATIME>MC" & u & "</COD_MEGATIME></AVISO>"))
        ' The reply must carry a non-zero ERRORID even though the XML request itself is
        ' well-formed.
        Assert.NotEqual("0", d.SelectSingleNode("/MENSAJE/ERROR/ERRORID").InnerText)
    End Sub

    <Fact>
    Public Sub DespacharProgramaRegistraElProgramaYConservaSuCodigo()
        ' {0} is the program name; PRG_IDCANAL stays the same across both dispatches, so the
        ' second call reaches the same program.
        Dim programa As String = "<PROGRAMA><COMPANIA>7011</COMPANIA><PRG_IDCANAL>P" & u & "</PRG_IDCANAL><CANAL>CT</CANAL><PRG_NOMBRE>{0}</PRG_NOMBRE></PROGRAMA>"
        Dim d As XmlDocument = Leer(ws.DESPACHAR_PROGRAMA(String.Format(programa, "Noticias")))
        Assert.Equal("0", d.SelectSingleNode("/MENSAJE/ERROR/ERRORID").InnerText)
        Assert.Equal("P" & u, d.SelectSingleNode("/MENSAJE/PRG_IDCANAL").InnerText)
        Dim codigo As String = d.SelectSingleNode("/MENSAJE/PRG_CODMEGATIME").InnerText
        Assert.Equal("Noticias", Valor("SELECT prg_nombre FROM programa WHERE prg_codmegatime = @p0", codigo))
        d = Leer(ws.DESPACHAR_PROGRAMA(String.Format(programa, "Noticias Central")))
        ' A second dispatch with the same PRG_IDCANAL must return the same code and update the
        ' name, not create a new program.
        Assert.Equal(codigo, d.SelectSingleNode("/MENSAJE/PRG_CODMEGATIME").InnerText)
        Assert.Equal("Noticias Central", Valor("SELECT prg_nombre FROM programa WHERE prg_codmegatime = @p0", codigo))
    End Sub

    <Fact>
    Public Sub ActualizarOrdenesPublicidadRechazaLaOrdenDelCanal()
        Dim id As Integer = NuevaOrden("10", "AP" & u)
        ' Unlike the other methods, this one takes no key. The order is found by NORDEN, and CANAL
        ' carries a value never used for this order.
        Dim ds As DataSet = ws.ACTUALIZAR_ORDENES_PUBLICIDAD(Parametros("NORDEN", "AP" & u, "CANAL", "CAP" & u, "ESTADO", "5", "MOTIVO", "Sin cupo"))
        ' The first row of the first table carries errorid and the ordid the service matched,
        ' which must be this test's order.
        Dim r As DataRow = ds.Tables(0).Rows(0)
        Assert.Equal("0", r("errorid").ToString())
        Assert.Equal(id.ToString(), r("ordid").ToString())
        Assert.Equal("5", Valor("SELECT ord_estado FROM orden WHERE ordid = @p0", id))
        Assert.Equal("Sin cupo", Valor("SELECT ord_motivo_rechazo FROM orden_rechazo WHERE ordid = @p0", id))
    End Sub

    <Fact>
    Public Sub EjecutarConUnaClaveDesconocidaDevuelveLaTablaError()
        ' The key is made unique with u, so it cannot match any configured key.
        Dim ds As DataSet = ws.LISTAR_ORDENES("NoExiste" & u, Parametros())
        Assert.Equal("-2", ds.Tables("error").Rows(0)("cod_error").ToString())
        ' Revisa reports the same -2 found in the error table.
        Assert.Equal("-2", Revisa(ds))
    End Sub
End Class
