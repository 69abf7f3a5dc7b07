Imports System.ServiceProcess
Imports System.Configuration
Imports System.Timers

Public Class Procesos
    Inherits System.ServiceProcess.ServiceBase

    Private WithEvents Temporizador As System.Timers.Timer
    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer
    Dim objLog As Log = New Log

    ''' <summary>
    ''' Read once when the service is created, so a changed interval needs a restart.
    ''' </summary>
    Public gSegundosMonitorear As String = ConfigurationSettings.AppSettings.Get("SegundosMonitorear")

    Public Sub New()
        MyBase.New()

        'This call is required by the Designer.
        InitializeComponent()

    End Sub

    'The service overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Procesos}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.ServiceName = "Procesos"
    End Sub

    'Inicio del servicio
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' The first tick always comes after 40 seconds; the configured interval replaces it on
        ' that tick.
        Temporizador = New System.Timers.Timer(40000)
        Temporizador.Start()
    End Sub

    Protected Overrides Sub OnStop()
        Temporizador.Stop()
    End Sub

    Private Sub Temporizador_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Temporizador.Elapsed
        Try
            ' Stops the timer while the extractions run so the next tick cannot overlap them.
            Temporizador.Enabled = False
            ' Seconds become milliseconds by appending "000", so "30" gives 30000.
            If CLng(gSegundosMonitorear) & "000" <> Temporizador.Interval Then
                Temporizador.Interval = CLng(gSegundosMonitorear & "000")
            End If
            ' Notices are extracted before orders, one after the other.
            Funciones.GenerarExtraccionAvisos()
            Funciones.GenerarExtraccionOrdenes()
        Catch ex As Exception
            ' Two "|"-separated fields and two values, so MarcaLog writes one line for each.
            objLog.MarcaLog("Error General|Error Stack", ex.Message & "|" & ex.StackTrace)
        Finally
            Temporizador.Enabled = True
        End Try
    End Sub

End Class
