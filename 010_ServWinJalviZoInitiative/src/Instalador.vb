Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.Configuration
Imports System.Configuration.Install


''' <summary>
''' Registers the service so it starts automatically and runs under the local system account.
''' </summary>
<RunInstallerAttribute(True)> Public Class Instalador
    Inherits System.Configuration.Install.Installer

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer
    Private serviceInstaller1 As ServiceProcess.ServiceInstaller
    Private processInstaller As ServiceProcess.ServiceProcessInstaller

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
        ' Create Instances of the Install objects.
        processInstaller = New ServiceProcess.ServiceProcessInstaller()
        ' Only one service installer is created, so exactly one service is registered.
        serviceInstaller1 = New ServiceProcess.ServiceInstaller()
        ' (You can have any number of service installers in an application.)
        ' Set the privileges
        processInstaller.Account = ServiceProcess.ServiceAccount.LocalSystem
        ' Automatic start means the service starts with Windows without a manual start.
        serviceInstaller1.StartType = ServiceProcess.ServiceStartMode.Automatic
        ' ServiceName must equal those on ServiceBase derived classes.
        serviceInstaller1.ServiceName = "Servicio Windows JalviZoInitiative"
        ' Add Installer objects
        ' The order in which installers are added is important.
        Installers.Add(serviceInstaller1)
        Installers.Add(processInstaller)
    End Sub

    'The installer overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' components is created in InitializeComponent, so it is disposed only when disposing
            ' managed state.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
