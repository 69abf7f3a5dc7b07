Imports System.Data.SqlClient

' 002's Coneccion against the running database (./start): a query, a procedure with two result
' sets, and a failing procedure.
Public Class ConeccionTests
    Friend Const Conexion As String = "Data Source=127.0.0.1,1433;Initial Catalog=jalvizo;User ID=jalvizo;Password=jalvizo"

    <Fact>
    Public Sub ExecuteQueryDevuelveLasFilasComoDatos()
        Dim ds As DataSet = New NegocioJalvizo.Coneccion().executeQuery(
            "SELECT ord_estado, rss_tipo, rss_accion FROM rss_estado WHERE ord_estado IN ('10', '24') ORDER BY rss_tipo", Conexion)
        Dim t As DataTable = ds.Tables("Datos")
        Assert.Equal(2, t.Rows.Count)
        Assert.Equal("10", t.Rows(0)("ord_estado"))
        Assert.Equal(3, t.Rows(1)("rss_tipo"))
        Assert.Equal("rechazada", t.Rows(1)("rss_accion"))
    End Sub

    <Fact>
    Public Sub ExecuteSPDatosDevuelveDatosYDatos1()
        ' A grid with one line whose programme is not registered: the grid row goes in the first
        ' result set, the line (in error) in the second.
        Dim canal As String = "CT-" & Guid.NewGuid().ToString("N")
        Dim xml As String = "<PARRILLA><COMPANIA>1</COMPANIA><PARRID_CANAL>" & canal & "</PARRID_CANAL>" &
            "<PARR_FEC_DESDE>2024-03-01</PARR_FEC_DESDE><PARR_FEC_HASTA>2024-03-31</PARR_FEC_HASTA>" &
            "<DETALLE><REGISTRODETALLE><DET_PARRID_CANAL>77</DET_PARRID_CANAL><PRG_CODMEGATIME>" & canal &
            "</PRG_CODMEGATIME><DET_PARR_FEC>2024-03-05</DET_PARR_FEC><DET_PARR_HORA_INI>21:00</DET_PARR_HORA_INI>" &
            "<DET_PARR_HORA_FIN>22:00</DET_PARR_HORA_FIN></REGISTRODETALLE></DETALLE></PARRILLA>"
        Dim ds As DataSet = New NegocioJalvizo.Coneccion().executeSPDatos("SpServ_DespacharParrilla", xml, Conexion)
        Assert.Equal(2, ds.Tables.Count)
        Dim grilla As DataRow = ds.Tables("Datos").Rows(0)
        Assert.Equal(canal, grilla("PARRID_CANAL"))
        Assert.Equal("NO", grilla("DetError"))
        Dim linea As DataRow = ds.Tables("Datos1").Rows(0)
        Assert.Equal("77", linea("detID"))
        Assert.Equal("SI", linea("DetError"))
        Assert.Contains(canal, CStr(linea("Glosa")))
    End Sub

    <Fact>
    Public Sub ExecuteSPDatosLanzaSqlExceptionCuandoElProcedimientoFalla()
        ' No ORDID nor ESTADO: the procedure raises its error, which reaches the caller as a
        ' SqlException carrying the procedure's message.
        Dim ex As SqlException = Assert.Throws(Of SqlException)(
            Function() New NegocioJalvizo.Coneccion().executeSPDatos("SpServ_ActualizaEstadoOrdenes", "<?xml version='1.0' encoding='iso-8859-1'?><parametros />", Conexion))
        Assert.Contains("ORDID y ESTADO son obligatorios", ex.Message)
    End Sub
End Class
