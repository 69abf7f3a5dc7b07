Imports System.Globalization
Imports System.Threading

''' <summary>Sets the thread culture for one test (the way the site's pages run: es-CL) and restores it.</summary>
Friend Class Cultura
    Implements IDisposable
    Private ReadOnly anterior As CultureInfo = Thread.CurrentThread.CurrentCulture
    Public Sub New(Optional ByVal nombre As String = "es-CL")
        Thread.CurrentThread.CurrentCulture = New CultureInfo(nombre)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = anterior
    End Sub
End Class
