Imports ServWinJalviZoInitiative

' 010 Funciones (a Friend module, reached through InternalsVisibleTo): the helpers that need no service.
Public Class FuncionesTests
    Private Shared Function Tabla(ByVal ds As DataSet, ByVal nombre As String, ByVal columnas As String(), ParamArray fila As Object()) As DataTable
        Dim t = ds.Tables.Add(nombre)
        For Each c In columnas
            t.Columns.Add(c)
        Next
        If fila.Length > 0 Then t.Rows.Add(fila)
        Return t
    End Function

    <Fact>
    Public Sub HayErroresDaElCodigoDeLaPrimeraTablaConERRORID()
        Dim ds As New DataSet()
        Tabla(ds, "vacia", {"ERRORID"})
        Tabla(ds, "datos", {"A"}, "x")
        Tabla(ds, "error", {"ERRORID"}, "99")
        Tabla(ds, "otra", {"ERRORID"}, "5")
        Assert.Equal("99", Funciones.HayErrores(ds))
    End Sub

    <Fact>
    Public Sub HayErroresPrefiereCodError()
        Dim ds As New DataSet()
        Tabla(ds, "error", {"ERRORID", "cod_error", "gls_error"}, "1", "-2", "falla")
        Assert.Equal("-2", Funciones.HayErrores(ds))
    End Sub

    <Fact>
    Public Sub HayErroresSinCodigoDaCero()
        Assert.Equal("0", Funciones.HayErrores(Nothing))
        Assert.Equal("0", Funciones.HayErrores(New DataSet()))
        Dim ds As New DataSet()
        Tabla(ds, "datos", {"A"}, "x")
        Tabla(ds, "nula", {"ERRORID"}, DBNull.Value)
        Assert.Equal("0", Funciones.HayErrores(ds))
    End Sub

    <Fact>
    Public Sub LeerXml()
        Dim ds = Funciones.LeerXml("<MENSAJE><ERROR><ERRORID>0</ERRORID><GLOSA>Año ok</GLOSA></ERROR></MENSAJE>")
        Assert.Equal("0", ds.Tables("ERROR").Rows(0)("ERRORID"))
        Assert.Equal("A?o ok", ds.Tables("ERROR").Rows(0)("GLOSA"))
        Assert.Null(Funciones.LeerXml("<MENSAJE><ERROR>"))
    End Sub

    ' Fields of the order message: CDATA must not be closable and "&" must not reach plain elements.
    <Theory>
    <InlineData("Canal (HD)", "Canal  HD ")>
    <InlineData("S.A.", "S A ")>
    <InlineData("x]]>y", "x  >y")>
    <InlineData("a & ""b""", "a   b")>
    <InlineData("Peña Ñuñoa ÁÉÍÓÚ ü", "Pena Nunoa AEIOU u")>
    <InlineData("Ýý ÿ ¿Ç?", "Yy y    ")>
    <InlineData("a_b,c/d", "a_b,c/d")>
    Public Sub ReemplazarRespuesta(ByVal entrada As String, ByVal esperado As String)
        Assert.Equal(esperado, Funciones.reemplazarRespuesta(entrada))
    End Sub

    <Fact>
    Public Sub ReemplazarSoloQuitaAcentos()
        Assert.Equal("<A>Ano (n) & u; Ç.</A>", Funciones.reemplazar("<A>Año (ñ) & ü; Ç.</A>"))
    End Sub
End Class
