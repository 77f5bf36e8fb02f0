-- The four procedures the server calls (EXEC ..., rewritten to CALL ...). Each inserts its row
-- and answers the new key as a one-row result, which the caller reads from column 0.
DELIMITER //
CREATE PROCEDURE Sp_GravaChamada(pDevice INT, pHoraEntrada DATETIME, pNumServico VARCHAR(20), pNumAssinante VARCHAR(30),
  pAbandonada CHAR(1), pHoraSaidaEspera DATETIME, pHoraSaida DATETIME, pCodServico INT)
BEGIN
  INSERT INTO cti_chamada (NetworkDevice, HoraEntrada, NumServico, NumAssinante, Abandonada, HoraSaidaEspera, HoraSaida, CodServico)
  VALUES (pDevice, pHoraEntrada, pNumServico, pNumAssinante, pAbandonada, pHoraSaidaEspera, pHoraSaida, pCodServico);
  SELECT LAST_INSERT_ID() AS NumChamada;
END//
CREATE PROCEDURE Sp_GravaAtendimento(pNumChamada INT, pCodGrupo INT, pCodAgente INT, pHoraIni DATETIME, pNumRamal VARCHAR(20),
  pCodAtendimentoOrig INT, pReceptiva CHAR(1))
BEGIN
  INSERT INTO cti_atendimento (NumChamada, CodGrupo, CodAgente, HoraIni, NumRamal, CodAtendimentoOrig, Receptiva)
  VALUES (pNumChamada, pCodGrupo, pCodAgente, pHoraIni, pNumRamal, pCodAtendimentoOrig, pReceptiva);
  SELECT LAST_INSERT_ID() AS CodAtendimento;
END//
CREATE PROCEDURE Sp_GravaChamadaAtiva(pNumAssinanteB VARCHAR(30), pCodAgente INT, pCodGrupo INT, pNumRamal VARCHAR(20),
  pHoraIni DATETIME, pInterna INT)
BEGIN
  INSERT INTO cti_chamada_ativa (NumAssinanteB, CodAgente, CodGrupo, NumRamal, HoraIni, Interna)
  VALUES (pNumAssinanteB, pCodAgente, pCodGrupo, pNumRamal, pHoraIni, pInterna);
  SELECT LAST_INSERT_ID() AS NumChamada;
END//
-- pHoraIni is the client's text, month first (MM/dd/yyyy HH:mm:ss).
CREATE PROCEDURE Sp_GravaGravacaoAudio(pCodGrupo INT, pCodAgente INT, pCodAtendimento INT, pHoraIni VARCHAR(30), pCodMotivo INT,
  pObservacao VARCHAR(255), pCaminho VARCHAR(255), pNomeArquivo VARCHAR(255))
BEGIN
  INSERT INTO cti_grava_atend (CodGrupo, CodAgente, CodAtendimento, HoraIni, CodMotivo, Observacao, Caminho, NomeArquivo)
  VALUES (pCodGrupo, pCodAgente, pCodAtendimento, STR_TO_DATE(pHoraIni, '%m/%d/%Y %H:%i:%s'), pCodMotivo, pObservacao, pCaminho, pNomeArquivo);
  SELECT LAST_INSERT_ID() AS IdGravacao;
END//
DELIMITER ;
