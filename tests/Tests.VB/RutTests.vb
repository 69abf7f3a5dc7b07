' The RUT helpers, written alike in 007's and 009's Libreria: each part's class runs every case.
Public MustInherit Class RutTests
    Protected MustOverride ReadOnly Property Libr As Object

    <Theory>
    <InlineData("12.345.678-5", True)>
    <InlineData("12345678-4", False)>
    <InlineData("6-k", True)>
    <InlineData("7920-0", True)>
    <InlineData("0", False)>
    <InlineData("000-0", False)>
    <InlineData("5", False)>
    Public Sub ValidarRut(ByVal rut As String, ByVal esperado As Boolean)
        Assert.Equal(esperado, Libr.ValidarRut(rut))
    End Sub

    <Theory>
    <InlineData("12345678", "5")>
    <InlineData("6", "K")>
    <InlineData("7920", "0")>
    <InlineData("0", "")>
    <InlineData("12a", "")>
    Public Sub CalculaDVRUT(ByVal cuerpo As String, ByVal dv As String)
        Assert.Equal(dv, Libr.CalculaDVRUT(cuerpo))
    End Sub

    <Fact>
    Public Sub FormatoYPartesDelRut()
        Assert.Equal("12.345.678-5", Libr.FormatearRut("123456785"))
        Assert.Equal("12.345.678-5", Libr.FormatearRut(" 12.345.678-5"))
        Assert.Equal("1-9", Libr.FormatearRut("19"))
        Assert.Equal("123456785", Libr.DesFormatearRut("12.345 .678-5"))
        Assert.Equal("12345678", Libr.ObtRutParteNum("123456785"))
        Assert.Equal("5", Libr.ObtRutParteDV("123456785"))
    End Sub

End Class

Public Class ComunesRutTests
    Inherits RutTests
    Protected Overrides ReadOnly Property Libr As Object = New COMUNES.Libreria()
End Class

Public Class BraretixRutTests
    Inherits RutTests
    Protected Overrides ReadOnly Property Libr As Object = New BRARETIX.Libreria()
End Class
