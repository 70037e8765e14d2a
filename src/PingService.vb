' Runs as a Windows service that probes a fixed host on a timer and logs failures. Main hands one
' instance to the service control manager, and the constructor points EventLog1 at its own log.
' OnStart enables the timer, and each Elapsed tick asks a new Pinger about PingAddress. Start,
' stop, pause and continue each write one entry.
Imports System.ServiceProcess

Public Class PingService
    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ServiceController1 As System.ServiceProcess.ServiceController
    Friend WithEvents PingTimer As System.Timers.Timer
    Friend WithEvents EventLog1 As System.Diagnostics.EventLog
    ''' <summary>
    ''' Milliseconds between probes; OnStart copies it over the designer's 3600000 ms interval, so
    ''' probes run every 3 seconds.
    ''' </summary>
    Private PingInterval As Integer = 3000
    Private PingAddress As String = "www.pingtarget.example"
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If Not System.Diagnostics.EventLog.SourceExists("PingService") Then
            System.Diagnostics.EventLog.CreateEventSource("PingService", _
                                                          "PingServiceLog")
        End If
        ' These settings replace the designer's Application log and must follow
        ' InitializeComponent, which creates EventLog1.
        EventLog1.Source = "PingService"
        EventLog1.Log = "PingServiceLog"
    End Sub

    'PingService overrides dispose to clean up the component list.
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
    Shared Sub Main(ByVal args() As String)
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New PingService}

        ' Blocks while the service control manager drives the listed services.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.EventLog1 = New System.Diagnostics.EventLog
        Me.PingTimer = New System.Timers.Timer
        Me.ServiceController1 = New System.ServiceProcess.ServiceController
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PingTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'EventLog1
        '
        Me.EventLog1.Log = "Application"
        '
        'PingTimer
        '
        Me.PingTimer.Interval = 3600000
        '
        'PingService
        '
        Me.ServiceName = "PingService"
        Me.CanPauseAndContinue = True
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PingTimer, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    Protected Overrides Sub OnStart(ByVal args() As String)
        EventLog1.WriteEntry("PingService is starting")
        PingTimer.Interval = PingInterval
        PingTimer.Enabled = True
    End Sub

    Protected Overrides Sub OnStop()
        EventLog1.WriteEntry("PingService is stopping")
    End Sub

    Protected Overrides Sub OnPause()
        EventLog1.WriteEntry("PingService is pausing")
    End Sub

    Protected Overrides Sub OnContinue()
        EventLog1.WriteEntry("PingService is continuing")
    End Sub

    Private Sub PingTimer_Elapsed( _
            ByVal sender As System.Object, _
            ByVal e As System.Timers.ElapsedEventArgs) _
            Handles PingTimer.Elapsed

        Dim p As New Pinger()
        ' Pinger returns -1 on any failure and 1 otherwise, so only failures are logged.
        If p.Ping(PingAddress) < 1 Then
            EventLog1.WriteEntry(PingAddress & " does not respond.")
        End If
    End Sub

End Class
