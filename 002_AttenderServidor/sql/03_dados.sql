-- The plainest sample data a start needs. No licence is made: every NumLicenca is 0, so every
-- agent login is refused (10) until a licence is counted. Agents have no password yet: the first
-- login asks for one (code 6).
INSERT INTO sac_empresa VALUES (1, 'Empresa Exemplo', 'Rua', 'das Flores', '100', 'Sao Paulo', 'SP', '01000-000',
  '00.000.000/0001-00', 'ISENTO', 'contato@exemplo.com', 11, '/tmp/gravacoes/');
INSERT INTO sac_modulo VALUES (2, 2, 'Supervisor'), (2, 3, 'Posicao de Atendimento'), (2, 4, 'Power Dialing'), (2, 9, 'Integracao');
INSERT INTO sac_empresa_modulo VALUES (1, 2, 2, 0, 0, ''), (1, 2, 3, 0, 0, ''), (1, 2, 4, 0, 0, ''), (1, 2, 9, 0, 0, '');

INSERT INTO cti_grupo VALUES (1, 'Vendas', 'A', NULL, 0);
INSERT INTO cti_agentes VALUES (1, 'maria', NULL, '1001', 'A'), (2, 'joao', NULL, '1002', 'A');
INSERT INTO cti_grupo_agente VALUES (1, 1, 'A', 0), (1, 2, 'A', 0);
INSERT INTO cti_grupo_horario VALUES (1, 1, '00:00', '23:59'), (1, 2, '00:00', '23:59'), (1, 3, '00:00', '23:59'),
  (1, 4, '00:00', '23:59'), (1, 5, '00:00', '23:59'), (1, 6, '00:00', '23:59'), (1, 7, '00:00', '23:59');
INSERT INTO cti_ramal VALUES ('201', 'Ramal 201'), ('202', 'Ramal 202');

-- one service, answered on routing device 4000, whose flow gives the call to group 1
INSERT INTO cti_servico VALUES (1, '4000', 'Atendimento', '4000', 60, 300, 0, NULL, 'A', NULL, '127.0.0.1', 1, 0);
INSERT INTO cti_fluxo_rotina (IdFluxoRotina, CodFluxo, NumSequencia, CodRotina, ValorRoteamento) VALUES (1, 1, 1, 1, '1');

INSERT INTO cti_motivo_pausa_produtiva VALUES (1, 'Lanche'), (2, 'Treinamento');
INSERT INTO cti_motivo_gravacao_audio VALUES (1, 'Qualidade'), (2, 'Contestacao');
INSERT INTO cti_operadora VALUES (21, 1);

-- permissions of group 1 (agent 0 = every agent of the group):
-- 1 outbound, 2 receptive, 3 productive pause, 6 transfer, 8 chat
INSERT INTO cti_permissao_grupo_agente VALUES (1, 1, 0, 1), (2, 1, 0, 2), (3, 1, 0, 3), (6, 1, 0, 6), (8, 1, 0, 8);
INSERT INTO cti_permissao_ativo VALUES (1, 1, 1, 1, 1, 1, 1, 1, 1, 0);
INSERT INTO cti_permissao_receptivo VALUES (2, 1);
INSERT INTO cti_permissao_pausa_produtiva VALUES (1, 3), (2, 3);
INSERT INTO cti_permissao_transfer VALUES (6, '201'), (6, '202');
INSERT INTO cti_permissao_chat VALUES (8, 1, 0);
