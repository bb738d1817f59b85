Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ServiceMain

  Inherits System.ServiceProcess.ServiceBase

  Private worker As IOSWorker
  Private workerThread As Thread

  Public Sub New()

    ' This call is required by the Component Designer.
    InitializeComponent()

  End Sub

  Protected Overloads Overrides Sub OnStart(ByVal args() As String)

    worker = New IOSWorker
    worker.ServiceShouldRun = True
    Dim threadStartParms As New ThreadStart(AddressOf worker.StartIOS)
    workerThread = New Thread(threadStartParms)
    ' A foreground thread keeps the process alive until StartIOS returns.
    workerThread.IsBackground = False
    workerThread.Name = "C6IOS Service Main Thread"
    ' OnStart returns straight away, so the service start does not wait on the engine loop.
    workerThread.Start()

  End Sub

  ''' <summary>
  ''' Join waits at most 62 seconds. If the worker has not ended by then, OnStop still returns and
  ''' the thread keeps running.
  ''' </summary>
  Protected Overloads Overrides Sub OnStop()

    If worker Is Nothing OrElse workerThread Is Nothing Then
      ' Nothing to shut down.
      Exit Sub
    End If

    ' Tell the worker to end
    worker.ServiceShouldRun = False

    ' Wait for up to 62 seconds for the worker to end
    workerThread.Join(62000)

    worker = Nothing

  End Sub

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If (disposing AndAlso (Not (components) Is Nothing)) Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  ' The main entry point for the process
  <MTAThread()> _
  <System.Diagnostics.DebuggerNonUserCode()> _
  Public Shared Sub Main()

    ' These switches are checked before ServiceBase.Run, so the executable can be run from a
    ' console to manage the log source and exit without starting the service.
    If My.Application.CommandLineArgs.Contains("/createeventlogsource") Then
      IOSWorker.CreateEventLogSource()
      Exit Sub
    End If

    If My.Application.CommandLineArgs.Contains("/deleteeventlogsource") Then
      IOSWorker.DeleteEventLogSource()
      Exit Sub
    End If

    Dim ServicesToRun() As System.ServiceProcess.ServiceBase

    ServicesToRun = New System.ServiceProcess.ServiceBase() {New ServiceMain}

    System.ServiceProcess.ServiceBase.Run(ServicesToRun)

  End Sub

  'Required by the Component Designer
  Private components As System.ComponentModel.IContainer

  ' NOTE: The following procedure is required by the Component Designer
  ' It can be modified using the Component Designer.  Do not modify it
  ' using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    components = New System.ComponentModel.Container
    Me.ServiceName = "Service1"
  End Sub

End Class
