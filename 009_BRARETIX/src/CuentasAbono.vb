''' <summary>
''' Holds an account code and its description as two string properties, both set through the
''' constructor and freely replaceable afterwards; neither value is checked or transformed on the
''' way in or out.
''' </summary>
Public Class CuentasAbono
    Public Sub New(ByVal cuenta_ As String, ByVal descripcion_ As String)
        _cuenta = cuenta_
        _descripcion = descripcion_
    End Sub

    Private _cuenta As String
    Public Property cuenta() As String
        Get
            Return _cuenta
        End Get
        Set(ByVal Value As String)
            _cuenta = Value
        End Set
    End Property
    Private _descripcion As String
    Public Property descripcion() As String
        Get
            Return _descripcion
        End Get
        Set(ByVal Value As String)
            _descripcion = Value
        End Set
    End Property
End Class
