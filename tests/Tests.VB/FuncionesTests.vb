Imports ServWinJalviZoInitiative

' 010 Funciones (a Friend module, reached through InternalsVisibleTo): the helpers that need no service.
Public Class FuncionesTests
    ' Fields of the order message: CDATA must not be closable and "&" must not reach plain elements.
    <Theory>
    <InlineData("x]]>y", "x  >y")>
    <InlineData("a & ""b""", "a   b")>
    Public Sub ReemplazarRespuesta(ByVal entrada As String, ByVal esperado As String)
        Assert.Equal(esperado, Funciones.reemplazarRespuesta(entrada))
    End Sub

    <Fact>
    Public Sub ReemplazarSoloQuitaAcentos()
        Assert.Equal("<A>Ano (n) & u; Ç.</A>", Funciones.reemplazar("<A>Año (ñ) & ü; Ç.</A>"))
    End Sub
End Class
