Imports System.Linq
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml
Imports NegocioJalvizo

' 010's tick as the service runs it: spots and orders published through 002's Service wait as
' pending until the Windows service that ./start runs under mono-service (first tick 40 s after
' the start, then every SegundosMonitorear seconds) sends them to the agencies' replacement
' (stubs/agencias) and stores the answers through SymeLio.
Public Class ServWinTests
    Private Const Compania As Integer = 5010
    Private Const Cliente As String = "11111111-1"
    Private ReadOnly u As String = Guid.NewGuid().ToString("N").Substring(0, 10)
    Private ReadOnly negocio As New Service()

    ' The rows of q (id, state, ...) for the ids given as its parameters once every state is final,
    ' or as they are after two minutes.
    Private Shared Function Esperar(q As String, finales As String(), ParamArray ids As Object()) As DataTable
        Dim limite As Date = Now.AddMinutes(2)
        Do
            Dim t As DataTable = Sql(q, ids)
            If Now > limite OrElse t.Rows.Cast(Of DataRow)().All(Function(r) finales.Contains(r(1).ToString())) Then Return t
            Thread.Sleep(1000)
        Loop
    End Function

    Private Function PublicarTema(rut As String, duracion As Integer) As Integer
        Return negocio.PublicarTemas(New Tema With {.Cliente = New cliente With {.CLT_RUT = rut}, .Agencia = New Agencia With {.AGN_RUT = "76543210-K"},
            .TMA_COD_AG_MEDIOS = "AGM-" & u, .TMA_DURACION = duracion, .TMA_GLOSA = "Aviso " & u, .TMA_FEC_DESDE = "2024-03-01", .COMPANIA = Compania}).ID
    End Function

    Private Shared Function Linea(tema As String, programa As String, Optional tarifa As String = "A") As DetalleOrden
        Return New DetalleOrden With {.tema = New Tema With {.TMA_COD_MEGATIME = tema}, .programa = New Programa With {.PRG_CODMEGATIME = programa},
            .DET_ORD_FEC = New Date(2024, 3, 5), .DET_ORD_HORARIO = New Date(1, 1, 1, 21, 30, 0), .DET_ORD_TARIFA = tarifa, .DET_ORD_VALOR = 1500}
    End Function

    Private Function PublicarOrden(nro As String, rut As String, contrato As String, ParamArray lineas As DetalleOrden()) As Integer
        Return negocio.PublicarOrdenes(New orden With {.ORD_NRO = nro & u, .Cliente = New cliente With {.CLT_RUT = rut, .CLT_RAZON_SOCIAL = "Cliente " & u},
            .Agencia = New Agencia With {.AGNID = 1, .AGN_RUT = "76543210-K"}, .AGNM_RUT = "76543210-K", .ORD_FEC = "2024-03-01", .ORD_CANAL = "Canal " & u,
            .ORD_CONTRATO = contrato, .COMPANIA = Compania, .Detalles = New List(Of DetalleOrden)(lineas)}).ID
    End Function

    <Fact>
    Public Sub UnTicEnviaAvisosYOrdenesYGuardaEstadosYMotivos()
        ' Spots: one the agencies code (2), one they reject for two reasons (5, each reason once).
        ' An order whose lines name spots not coded is not sent: 21, one reason per line.
        Dim s2 As Integer = PublicarTema(Cliente, 30)
        Dim s5 As Integer = PublicarTema("", 0)
        Dim o21 As Integer = PublicarOrden("O21-", Cliente, "", Linea("SIN1-" & u, "P1"), Linea("SIN2-" & u, "P1"))
        Dim temas As DataTable = Esperar("SELECT idtema, tma_estado, tma_cod_megatime, tma_motivo_rechazo FROM tema WHERE idtema IN (@p0, @p1) ORDER BY idtema", {"2", "5"}, s2, s5)
        Assert.Equal("2", temas.Rows(0)("tma_estado"))
        Dim codigo As String = temas.Rows(0)("tma_cod_megatime")
        Assert.NotEqual("0", codigo)
        Assert.NotEqual("", codigo)
        Assert.Equal("5", temas.Rows(1)("tma_estado"))
        Assert.Equal("<rechazo><Tema><tma_id>" & s5 & "</tma_id><cod_rechazo>1</cod_rechazo><mot_rechazo><![CDATA[Aviso sin cliente]]></mot_rechazo></Tema>" &
                     "<Tema><tma_id>" & s5 & "</tma_id><cod_rechazo>4</cod_rechazo><mot_rechazo><![CDATA[Duracion del aviso invalida]]></mot_rechazo></Tema></rechazo>",
                     temas.Rows(1)("tma_motivo_rechazo"))

        ' Orders on the coded spot: accepted (10); no client (21) and a line with no programme (20):
        ' the lowest code, 20; a message the agencies cannot read ("&" in a plain field): their 99,
        ' stored as 23; a message larger than their host takes: technical failure, 25.
        Dim o10 As Integer = PublicarOrden("O10-", Cliente, "", Linea(codigo, "P1"))
        Dim o20 As Integer = PublicarOrden("O20-", "", "", Linea(codigo, ""))
        Dim o23 As Integer = PublicarOrden("O23-", Cliente, "A&B", Linea(codigo, "P1"))
        Dim o25 As Integer = PublicarOrden("O25-", Cliente, "", Enumerable.Range(1, 40).Select(Function(i) Linea(codigo, "P1", New String("x"c, 7000))).ToArray())
        Dim ordenes As DataTable = Esperar("SELECT o.ordid, o.ord_estado, o.ord_nro, (SELECT min(d.det_ordid) FROM detalle_orden d WHERE d.ordid = o.ordid) AS det, " &
            "coalesce((SELECT r.ord_motivo_rechazo FROM orden_rechazo r WHERE r.ordid = o.ordid ORDER BY r.id DESC LIMIT 1), '') AS motivo " &
            "FROM orden o WHERE o.ordid IN (@p0, @p1, @p2, @p3, @p4) ORDER BY o.ordid", {"10", "20", "21", "22", "23", "24", "25"}, o10, o20, o21, o23, o25)
        Dim fila = Function(id As Integer) ordenes.Select("ordid = " & id)(0)

        Assert.Equal("21", fila(o21)("ord_estado"))
        Assert.Equal(2, Regex.Matches(fila(o21)("motivo"), "<detalles><cod_rechazo>21</cod_rechazo>").Count)
        Assert.Equal("10", fila(o10)("ord_estado"))
        Assert.Equal("", fila(o10)("motivo"))
        Assert.Equal("20", fila(o20)("ord_estado"))
        Assert.Equal("<rechazo><enc><ord_nro>O20-" & u & "</ord_nro><cod_rechazo>21</cod_rechazo><mot_rechazo>Orden sin cliente</mot_rechazo></enc>" &
                     "<detalles><detid>" & fila(o20)("det") & "</detid><cod_rechazo>20</cod_rechazo><mot_rechazo>Detalle sin programa</mot_rechazo></detalles></rechazo>",
                     fila(o20)("motivo"))
        Assert.Equal("23", fila(o23)("ord_estado"))
        Assert.StartsWith("<rechazo><enc><ord_nro>O23-" & u & "</ord_nro><cod_rechazo>23</cod_rechazo><mot_rechazo>Mensaje ilegible", fila(o23)("motivo"))
        Assert.Equal("25", fila(o25)("ord_estado"))
        Assert.StartsWith("<rechazo><enc><ord_nro>O25-" & u & "</ord_nro><cod_rechazo>25</cod_rechazo>", fila(o25)("motivo"))
    End Sub

    ' A tick that fails (here an interval setting that is no number) leaves the timer running.
    <Fact>
    Public Sub UnTicQueFallaDejaElTemporizadorEnMarcha()
        Dim servicio As New ServWinJalviZoInitiative.Procesos With {.gSegundosMonitorear = "cinco"}
        Dim temporizador As New System.Timers.Timer(3600000)
        GetType(ServWinJalviZoInitiative.Procesos).GetProperty("Temporizador", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(servicio, temporizador)
        GetType(ServWinJalviZoInitiative.Procesos).GetMethod("Temporizador_Elapsed", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(servicio, {Nothing, Nothing})
        Assert.True(temporizador.Enabled)
        temporizador.Stop()
    End Sub

    ' The state of a rejected order: the lowest of the codes 20-24 in the agencies' answer, 24 when
    ' it holds none of them.
    <Theory>
    <InlineData("24,23,22,21,20", "20")>
    <InlineData("24,23,22,21", "21")>
    <InlineData("24,23,22", "22")>
    <InlineData("24,23", "23")>
    <InlineData("0,7", "24")>
    Public Sub VerificaErrorXML(codigos As String, estado As String)
        Dim doc As New XmlDataDocument()
        doc.LoadXml("<MENSAJE>" & String.Concat(codigos.Split(","c).Select(Function(c) "<ERROR><ERRORID>" & c & "</ERRORID></ERROR>")) & "</MENSAJE>")
        Dim verifica As MethodInfo = GetType(ServWinJalviZoInitiative.Funciones).GetMethod("VerificaErrorXML", BindingFlags.NonPublic Or BindingFlags.Static)
        Assert.Equal(estado, verifica.Invoke(Nothing, {doc}))
    End Sub
End Class
