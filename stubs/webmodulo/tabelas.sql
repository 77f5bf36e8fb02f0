-- The web module stand-in's own plain tables (the web application's own data is not in this
-- repository), loaded by scripts/db.sh with the server's: each agent's settings as the desktop's
-- clock asks them (cmd=agente: recording limit, power-dialing refresh, maximum receptive time in
-- seconds, pause by request, station backup), the agents' agenda, and the pause requests kept for
-- supervision. Sample rows for the sample agents (group 1: maria 1, joao 2).
CREATE TABLE web_agente (CodGrupo INT, CodAgente INT, TempoGravacao INT, RefreshPowerDialing INT,
  TempoMaximoReceptivo INT, SolicitarPausa INT, BackupEstacao INT, PRIMARY KEY (CodGrupo, CodAgente));
CREATE TABLE web_agenda (IdAgenda INT AUTO_INCREMENT PRIMARY KEY, CodGrupo INT, CodAgente INT, DataHora DATETIME,
  NumAssinante VARCHAR(30), Descricao VARCHAR(255), Concluido CHAR(1) NOT NULL DEFAULT 'N');
CREATE TABLE web_solicitacao_pausa (IdSolicitacao INT AUTO_INCREMENT PRIMARY KEY, CodGrupo INT, CodAgente INT,
  Apelido VARCHAR(40), CodMotivo INT, DataHora DATETIME);

INSERT INTO web_agente VALUES (1, 1, 30, 0, 60, 0, 0), (1, 2, 30, 0, 60, 0, 0);
INSERT INTO web_agenda (CodGrupo, CodAgente, DataHora, NumAssinante, Descricao) VALUES
  (1, 1, NOW(), '1133334444', 'Retornar a ligacao'), (1, 1, NOW(), '1122223333', 'Confirmar o pedido');
