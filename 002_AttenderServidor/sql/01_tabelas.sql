-- Tables and columns the server's SQL (clsData, clsHardLock) uses, in MariaDB's dialect.
-- MariaDB runs with lower_case_table_names=1: the code names tables in several cases.

CREATE TABLE sac_empresa (cdempresa INT PRIMARY KEY, Nomecli VARCHAR(100), TipLog VARCHAR(20), NomeLog VARCHAR(100),
  NumLog VARCHAR(10), Cidade VARCHAR(60), Estado VARCHAR(2), CEP VARCHAR(10), cpfcgc VARCHAR(20), inscrEst VARCHAR(20),
  EmailCli VARCHAR(100), DDDLocal INT, PathGravAudio VARCHAR(255));
CREATE TABLE sac_modulo (cdsistema INT, cdmodulo INT, nomemodulo VARCHAR(60), PRIMARY KEY (cdsistema, cdmodulo));
CREATE TABLE sac_empresa_modulo (cdempresa INT, CdSistema INT, CdModulo INT, NumLicenca INT NOT NULL DEFAULT 0,
  NumUsuario INT NOT NULL DEFAULT 0, HardLock VARCHAR(40) NOT NULL DEFAULT '', PRIMARY KEY (cdempresa, CdSistema, CdModulo));
CREATE TABLE sac_licenca (CdSistema INT, CdModulo INT, Licenca VARCHAR(255));
CREATE TABLE sac_cliente (CodCliente INT AUTO_INCREMENT PRIMARY KEY, CodServico INT, FoneCli VARCHAR(20), CelularCli VARCHAR(20));

CREATE TABLE cti_servico (CodServico INT PRIMARY KEY, NumServico VARCHAR(20), DescrServico VARCHAR(60), RamalAtendedor VARCHAR(20),
  TempoMedioServico INT NOT NULL DEFAULT 0, TempoMaxFilaEspera INT NOT NULL DEFAULT 0, Distribuicao INT NOT NULL DEFAULT 0,
  idCarteira INT NULL, Ativo CHAR(1) NOT NULL DEFAULT 'A', NumMaxLig INT NULL, IpPABX VARCHAR(40), CodFluxo INT,
  IdGravaAut INT NOT NULL DEFAULT 0);
CREATE TABLE cti_fluxo_rotina (IdFluxoRotina INT PRIMARY KEY, CodFluxo INT, NumSequencia INT, CodRotina INT,
  ValorRoteamento VARCHAR(40), FuncaoVerd INT NULL, FuncaoFalso INT NULL, TempoTransbordo INT NOT NULL DEFAULT 0,
  SinalComparaData VARCHAR(2) NULL, SinalDataIniPeriodo VARCHAR(2) NULL, SinalDataFimPeriodo VARCHAR(2) NULL,
  ComparaData DATETIME NULL, DataIniPeriodo DATETIME NULL, DataFimPeriodo DATETIME NULL,
  ComparaHora DATETIME NULL, HoraIniPeriodo DATETIME NULL, HoraFimPeriodo DATETIME NULL);

CREATE TABLE cti_agentes (CodAgente INT PRIMARY KEY, Apelido VARCHAR(40), Senha VARCHAR(100) NULL, Matricula VARCHAR(20),
  Ativo CHAR(1) NOT NULL DEFAULT 'A');
CREATE TABLE cti_grupo (CodGrupo INT PRIMARY KEY, DescrGrupo VARCHAR(60), Ativo CHAR(1) NOT NULL DEFAULT 'A',
  NumMaxPausa INT NULL, CodSuperv INT NOT NULL DEFAULT 0);
CREATE TABLE cti_grupo_agente (CodGrupo INT, CodAgente INT, Ativo CHAR(1) NOT NULL DEFAULT 'A', IdGravaAut INT NOT NULL DEFAULT 0);
CREATE TABLE cti_grupo_horario (CodGrupo INT, CodSemana INT, HoraIni CHAR(5), HoraFim CHAR(5));
CREATE TABLE cti_autoriz_atend_eventual (CodGrupo INT, CodAgente INT, HoraIni DATETIME, HoraFim DATETIME);
CREATE TABLE cti_ramal (NumRamal VARCHAR(20), DescrRamal VARCHAR(60) NULL);
CREATE TABLE cti_ramal_grupo (NumRamal VARCHAR(20), CodGrupoRamal INT);

CREATE TABLE cti_permissao_grupo_agente (CodPermissao INT, CodGrupo INT, CodAgente INT, IdAcesso INT);
CREATE TABLE cti_permissao_receptivo (IdAcesso INT, CodTipoAcesso INT);
CREATE TABLE cti_permissao_ativo (IdAcesso INT, DiscManual INT, DiscAutomat INT, AutoDial INT, Agendamento INT,
  DiscInterna INT, DiscLocal INT, DiscInterurb INT, DiscInternac INT, OutrosPrefix INT);
CREATE TABLE cti_permissao_espec (IdAcesso INT, CodDDD INT, IdPrefixo INT, TipoPermissao INT);
CREATE TABLE cti_prefix_espec (IdPrefixo INT, NumPrefixo VARCHAR(10));
CREATE TABLE cti_permissao_ddi (IdAcesso INT, CodDDI INT);
CREATE TABLE cti_permissao_ddd (IdAcesso INT, CodDDD INT, NumPrefixo VARCHAR(10));
CREATE TABLE cti_operadora (CodOperadora INT, IdOperadPadrao INT);
CREATE TABLE cti_motivo_pausa_produtiva (CodMotivoPausa INT PRIMARY KEY, DescrMotivoPausa VARCHAR(60));
CREATE TABLE cti_permissao_pausa_produtiva (CodMotivoPausa INT, IdAcesso INT);
CREATE TABLE cti_motivo_gravacao_audio (CodMotivoGrav INT PRIMARY KEY, DescrMotivo VARCHAR(60));
CREATE TABLE cti_permissao_chat (IdAcesso INT, CodGrupo INT, CodAgente INT);
CREATE TABLE cti_permissao_transfer (IdAcesso INT, NumRamal VARCHAR(20));
CREATE TABLE cti_tipo_preferencia (IdTipoNumVip INT, NumVip VARCHAR(20), CodPrefer INT);
CREATE TABLE cti_prioridade_atend (CodServico INT, CodPrefer INT);

CREATE TABLE cti_estado_agente (IdEstado INT AUTO_INCREMENT PRIMARY KEY, CodGrupo INT, CodAgente INT, DataIni DATETIME,
  DataFim DATETIME NULL, CodEstado INT, CodMotivo INT, EstadoRamal INT, Ativo INT, Receptivo INT);
CREATE TABLE cti_chamada (NumChamada INT AUTO_INCREMENT PRIMARY KEY, NetworkDevice INT, HoraEntrada DATETIME,
  NumServico VARCHAR(20), NumAssinante VARCHAR(30), Abandonada CHAR(1), HoraSaidaEspera DATETIME NULL,
  HoraSaida DATETIME NULL, CodServico INT);
CREATE TABLE cti_atendimento (CodAtendimento INT AUTO_INCREMENT PRIMARY KEY, NumChamada INT, CodGrupo INT, CodAgente INT,
  HoraIni DATETIME, HoraFim DATETIME NULL, NumRamal VARCHAR(20), CodAtendimentoOrig INT, Receptiva CHAR(1));
CREATE TABLE cti_chamada_ativa (NumChamada INT AUTO_INCREMENT PRIMARY KEY, NumAssinanteB VARCHAR(30), CodAgente INT,
  CodGrupo INT, NumRamal VARCHAR(20), HoraIni DATETIME, HoraFim DATETIME NULL, Interna INT, Atendida CHAR(1) NOT NULL DEFAULT 'N');
CREATE TABLE cti_grava_atend (IdGravacao INT AUTO_INCREMENT PRIMARY KEY, CodGrupo INT, CodAgente INT, CodAtendimento INT,
  HoraIni DATETIME NULL, CodMotivo INT, Observacao VARCHAR(255), Caminho VARCHAR(255), NomeArquivo VARCHAR(255));
CREATE TABLE cti_ura (NumChamada INT PRIMARY KEY, Xml TEXT, XmlResp TEXT NULL, Hora_Inclusao DATETIME);
