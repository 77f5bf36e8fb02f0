''' <summary>
''' Values run on from 0 (RETENCAO is 16); inserting a member shifts every later value.
''' </summary>
Public Enum EstadoRamal
    NORMAL = 0
    INITIATED
    NETWORKREACHED
    ORIGINED
    CONNECTION_CLEARED
    DELIVERED
    QUEUED
    ABANDONO_FILA
    FALHA
    RING
    RING_EXTERNO
    CHAMANDO
    CHAMANDO_EXTERNO
    OCUPADO
    OCUPADO_ENTRANTE
    OCUPADO_SAINTE
    RETENCAO


    'status consulta
    CHAMANDO_CONSULTA
    CHAMANDO_CONSULTA_EXTERNA
    RING_CONSULTA
    RING_CONSULTA_EXTERNA
    OCUPADO_CONSULTA
    OCUPADO_CONSULTA_EXTERNA
    DISTRIBUIDO

    'conferencia
    CONFERENCIA_EXTERNA
    CONFERENCIA_INTERNA

    OGM_FILA
    RECHAMADA

    AGUARDANDO
End Enum

''' <summary>
''' STATION is 8.
''' </summary>
Public Enum ReqDeviceCategoryAsnEnum
    ACD1 = 0
    GROUPACD
    GROUPHUNT
    GROUPPICK
    GROUPOTHER
    NETWORKINTERFACE
    PARK2
    ROUTEINGDEVICE
    STATION
    VOICEUNIT
    OTHER7
    DISA
    VM
    RAMAL_FILA
End Enum

Public Enum ictiTipoProcesso
    ProcessoSupervisor
    ProcessoAgente
End Enum
