Imports Microsoft.VisualBasic
Public Class Elemento
    Public Nombre As String
    Public Valor As String
    ''' <summary>
    ''' Replaced by the constructor's copy, so this initial empty list is only seen if the field is
    ''' reassigned.
    ''' </summary>
    Public ArregloAtrib As New ArrayList
    Public Sub New(ByVal Nombre As String, ByVal Valor As String, ByVal ArregloAtrib As ArrayList)
        Me.Nombre = Nombre
        Me.Valor = Valor
        ' Clone makes a shallow copy, so later Add or Clear calls on the caller's list leave this
        ' element's attribute list unchanged, though the Atributo objects are shared.
        Me.ArregloAtrib = ArregloAtrib.Clone
    End Sub
End Class
