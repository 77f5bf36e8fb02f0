' Holds the state of one device as public, mutable fields with no methods, so any code holding an
' instance reads and writes them directly and nothing is checked.
Imports System.Net.Sockets
Imports System.Core
Imports System.Diagnostics.Eventing
#Region "CLASSE DISPOSITIVO"

Public Class clsDispositivo
    ''' <summary>
    ''' ramal and crossref start as Nothing, unlike the strings initialised to an empty string, so
    ''' code must test for Nothing before calling string members on them.
    ''' </summary>
    Public ramal As String
    Public crossref As String
    Public categoria As ReqDeviceCategoryAsnEnum
    Public estado As EstadoRamal
    Public TipoProcesso As ictiTipoProcesso
    Public causa As String = ""
    Public callId As String = ""
    Public origem As String = ""
    Public destino As String = ""
    Public networkInterfaceOrigem As String = ""
    Public networkInterfaceDestino As String = ""
    Public AssinanteExterno As String = ""
    ''' <summary>
    ''' Long and Integer fields without an initialiser start at 0, so 0 cannot be told apart from a
    ''' value that was never set.
    ''' </summary>
    Public CodGrupo As Long
    Public DescrGrupo As String = ""
    Public CodAgente As Long
    Public Apelido As String = ""
    Public CodServico As Long
    ''' <summary>
    ''' NumServico, DescrServico and RamalAtendedor also start as Nothing rather than an empty
    ''' string.
    ''' </summary>
    Public NumServico As String
    Public DescrServico As String
    Public CodGrupoChamadaAtiva As Long
    Public CodAgenteChamadaAtiva As Long
    Public RamalAtendedor As String
    ''' <summary>
    ''' Date fields without an initialiser hold Date.MinValue until assigned.
    ''' </summary>
    Public HoraEntrada As Date
    Public HoraAtendimento As Date
    Public HoraEvento As Date
    Public Tempo As Date
    ''' <summary>
    ''' Boolean flags start as False.
    ''' </summary>
    Public RetencaoAtiva As Boolean
    Public retencao As Boolean
    Public retencaoCallId As String = ""
    Public retencaoDevice As String = ""
    Public ChamadaAtendida As Long
    Public NumChamadaAtiva As Long
    Public NumChamadaReceptiva As Long
    Public CodAtendimento As Long
    Public CodAtendimentoAnterior As Long
    Public Tma As Integer
    Public Tmf As Integer
    Public TOutAt As Integer
    Public ServicoVIP As Boolean
    Public TransferenciaAtendimento As Boolean
    Public TransferidaEnlace As Boolean
    Public Selecionado As Boolean
    Public DesligaFluxo As Boolean
    Public SaidaFila As Boolean
    Public CallBack As Boolean
    Public InvokedId As Integer
    Public CTI As clsDraravo
    ''' <summary>
    ''' Points to another instance of this same class, so instances can be chained; it stays Nothing
    ''' until assigned.
    ''' </summary>
    Public DisaAnexo As clsDispositivo
    Public HoraRing As Date
    Public Carteira As Boolean
    Public deviceType As clsDraravo.DeviceTypeCallazo
    Public URANumChamada As Long

End Class

#End Region
