Imports System.ServiceProcess
Imports System.ComponentModel
Imports System.Windows.forms
Imports System.threading

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class ServicePhoenixCTI
    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' A Thread object can be started only once, so this instance supports a single OnStart.
    ''' </summary>
    Dim thServidor As New Thread(AddressOf Servidor)
    Public FinalizaThread As Boolean

    Public Sub New()
        MyBase.New()

        'this call is required by the component designer.
        InitializeComponent()

    End Sub

    'the main entry point for the process
    <System.Diagnostics.DebuggerNonUserCode()>
    <MTAThread()>
    Shared Sub Main()
        Dim servicestorun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        servicestorun = New System.ServiceProcess.ServiceBase() {New ServicePhoenixCTI}

        ' Blocks until every service in the array has stopped.
        System.ServiceProcess.ServiceBase.Run(servicestorun)

    End Sub

    'required by the service designer
    Private components As System.ComponentModel.IContainer

    'NOTE: the following procedure is required by the component designer
    'it can be modified using the component designer.
    'do not modifiy it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ServiceName = "DirecTI"

    End Sub

    'clean up any resources being used
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'when the service gets an "on start" message from the service control manager
    'this procedure is invoked.
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Cleared before the thread starts so the loop below runs at least once.
        FinalizaThread = False
        thServidor.Start()

    End Sub

    'when the service gets a stop message from the service control manager,
    'this procedure gets invoked.
    Protected Overrides Sub OnStop()
        ' Only raises the flag; the worker stops after the current objServidor.Servidor() call
        ' returns.
        FinalizaThread = True

    End Sub

    'triggered when the service starts.
    Sub Servidor()
        Dim objlog As clsLog
        Dim objServidor As New clsServidor()

        ' Each return from objServidor.Servidor() calls it again until a stop is requested.
        Do While FinalizaThread = False
            objServidor.Servidor()
        Loop
        objServidor = Nothing

        objlog = New clsLog
        objlog.LogErro(Nothing, "Servidor", IIf(FinalizaThread, "Finalizado pelo Usuário", "Falha, Sistema Finalizado"))

    End Sub
End Class
