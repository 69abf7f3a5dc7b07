Imports Microsoft.VisualBasic

''' <summary>
''' Pair that the Parametros builders turn into one XML element whose tag is Nombre and whose text
''' is Valor.
''' </summary>
Public Class Parametro
    Public Nombre As String
    Public Valor As String
    Public Sub New(ByVal Nombre As String, ByVal Valor As String)
        Me.Nombre = Nombre
        Me.Valor = Valor
    End Sub
End Class
