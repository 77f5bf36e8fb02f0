' Main Windows Forms window as a designer-generated partial class. It declares its controls and a
' GDI rounded-region import, and holds fields for settings, NAudio capture and WAV writing, byte
' buffers and sockets. Construction builds the controls first, and disposal releases the component
' container before the base form.
Imports System.IO
Imports System.IO.Ports
Imports NAudio
Imports NAudio.Wave
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base form's Dispose run even if disposing the container throws.
        Try
            ' The container is released only on an explicit Dispose call, not during finalization,
            ' and only when it was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses on this form's methods bind to these controls' events.
    ''' </summary>
    Friend WithEvents Hora_data As System.Windows.Forms.Timer
    Friend WithEvents lblRetorno As System.Windows.Forms.Label
    Friend WithEvents btnagenda As System.Windows.Forms.Button
    Friend WithEvents btnkanban As System.Windows.Forms.Button
    Friend WithEvents btnchat As System.Windows.Forms.Button
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents lblPerdas As System.Windows.Forms.Label
    Friend WithEvents lblAgenda As System.Windows.Forms.Label

    ''' <summary>
    ''' The Gdi32 CreateRoundRectRgn call returns a region handle for a rounded rectangle. The last
    ''' two arguments are the width and height of the ellipse that shapes the corners.
    ''' </summary>
    Private Declare Function CreateRoundRectRgn Lib "Gdi32.dll" (ByVal iLeft As Integer, _
        ByVal iTop As Integer, _
        ByVal iRight As Integer, _
        ByVal iBottom As Integer, _
        ByVal iWidth As Integer, _
        ByVal iHeight As Integer) _
    As IntPtr

    Public Parametros As New clsParametros

    Dim lngCodigoGravacao As Long


    Private WaveFile As WaveFileWriter
    Private WaveIn As WaveIn
    Private MemoryStream As MemoryStream
    Dim WEBAgente() As String

    Dim intTempoMaximoReceptivo As Integer
    Dim refreshPowerDialing As Integer
    Dim TempoPowerDialing As String 'Tempo de espera entre o estado de pausa e a mudança para discando (no caso do modo de atendimento PowerDialing)
    Dim intGravacao As Integer
    Dim intBackupEstacao As Integer
    Dim strDiscagem As String
    Dim booAtivarLOG As Boolean
    Dim DescMotivoGravacao As String
    Dim GravaAutAgente As Boolean
    Dim GravaAutServico As Boolean
    Dim strAlertaGravacao As String
    Dim strStepLog As String
    Dim telaCliente As Integer
    Dim ips() As System.Net.IPAddress

    Dim strHoraLogin As String
    Dim TempoPerdas As String
    Dim TempoAgenda As String
    Dim TempoDerruba As String
    Dim TempoGravacao As String

    Dim IPServer As String

    Dim booEspera, booCampanha As Boolean
    ''' <summary>
    ''' VB array bounds are inclusive, so New Byte(1024) gives 1025 elements, indexed 0 to 1024. The
    ''' integration buffer below is the same size.
    ''' </summary>
    Dim buff As Byte() = New Byte(1024) {}
    Dim buffIntegracao As Byte() = New Byte(1024) {}
    Dim colBuff As String

    Dim longTempoEspera As Integer
    Dim colRetorno As New Collection
    Dim colPacotePausa As Collection


    Dim PermissaoTransferencia As Integer = 0 'Permitir que o atendente realize transferência de ligação;
    Dim AtivarPOPUP As Integer = 0 'Permissão para o atendente realizar transferência na integração.
    Dim booSupervisorOK As Boolean

    Private SocketIntegracao As Socket

    ''' <summary>
    ''' InitializeComponent must run first so the controls exist before any other setup touches
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
