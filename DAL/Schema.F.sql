-- Area F: pickups, scans, sessions, routing, proofs, tasks, vehicles, complaints, requests
DROP TABLE IF EXISTS moradas_operacoes CASCADE;
CREATE TABLE moradas_operacoes (morada uuid PRIMARY KEY DEFAULT gen_random_uuid(), nome text, contacto text, morada1 text, morada2 text,
    codigopostal text, cidade text, estado text, pais text, telefone text, email text);
DROP SEQUENCE IF EXISTS recolhas_numero_seq CASCADE;
CREATE SEQUENCE recolhas_numero_seq;
DROP TABLE IF EXISTS recolhas CASCADE;
CREATE TABLE recolhas (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), numero text UNIQUE NOT NULL DEFAULT 'R' || lpad(nextval('recolhas_numero_seq')::text, 8, '0'),
    filial text, empresa text, cliente text, tipo integer NOT NULL DEFAULT 0, estado integer NOT NULL DEFAULT 0, datarecolhapedida timestamp,
    morada_recolha uuid, morada_entrega uuid, ncaixasmarcadas integer NOT NULL DEFAULT 0, servicomarcado text, recolhaext text, rota text, estafeta text,
    lida boolean NOT NULL DEFAULT false, dataleitura timestamp, datarecolha timestamp, caixasrecolhidas integer NOT NULL DEFAULT 0, observacoes text,
    operador text, data timestamp NOT NULL DEFAULT now());
CREATE INDEX ON recolhas (cliente);
DROP TABLE IF EXISTS recolhas_volumes CASCADE;
CREATE TABLE recolhas_volumes (id bigserial PRIMARY KEY, recolha uuid NOT NULL REFERENCES recolhas ON DELETE CASCADE, tipo text, descricao text,
    peso numeric(12,3) NOT NULL DEFAULT 0, volumes smallint NOT NULL DEFAULT 0);
DROP TABLE IF EXISTS recolhas_tipos_volume CASCADE;
CREATE TABLE recolhas_tipos_volume (tipo text PRIMARY KEY, descricao text);
INSERT INTO recolhas_tipos_volume VALUES ('CX', 'Caixa'), ('EN', 'Envelope'), ('PL', 'Palete');
DROP TABLE IF EXISTS recolhas_historico CASCADE;
CREATE TABLE recolhas_historico (id bigserial PRIMARY KEY, recolha uuid NOT NULL REFERENCES recolhas ON DELETE CASCADE, data timestamp NOT NULL DEFAULT now(),
    operador text, estado integer, estafeta text, filial text, motivo text);
DROP TABLE IF EXISTS rotas_estafetas CASCADE;
CREATE TABLE rotas_estafetas (rota text PRIMARY KEY, estafeta text NOT NULL, operador text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS sessoes_picagem CASCADE;
CREATE TABLE sessoes_picagem (sessao text PRIMARY KEY DEFAULT gen_random_uuid()::text, empresa text, filial text, data timestamp NOT NULL DEFAULT now(),
    operador text, fechada boolean NOT NULL DEFAULT false, datafecho timestamp);
DROP TABLE IF EXISTS picagens CASCADE;
CREATE TABLE picagens (picagem bigserial PRIMARY KEY, sessao text, barcode text, cartaporte text, data timestamp NOT NULL DEFAULT now(), operador text);
CREATE INDEX ON picagens (barcode);
CREATE INDEX ON picagens (sessao);
DROP TABLE IF EXISTS sessoes_picagem_caixas CASCADE;
CREATE TABLE sessoes_picagem_caixas (id bigserial PRIMARY KEY, sessao text NOT NULL, caixa text, operador text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS sessoes_picagem_erros CASCADE;
CREATE TABLE sessoes_picagem_erros (id bigserial PRIMARY KEY, sessao text NOT NULL, barcode text, erro text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS transporta_tracking CASCADE;
CREATE TABLE transporta_tracking (id bigserial PRIMARY KEY, cartaporte text, estado text, descricao text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS transporta_routing CASCADE;
CREATE TABLE transporta_routing (codigopostal text PRIMARY KEY, rota text, agencia text, dataatualizacao timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS envialia_agencias CASCADE;
CREATE TABLE envialia_agencias (agencia text PRIMARY KEY, nome text, dataatualizacao timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS envialia_codigos_postais_agencias CASCADE;
CREATE TABLE envialia_codigos_postais_agencias (codigopostal text PRIMARY KEY, agencia text, dataatualizacao timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS talnonix_pods CASCADE;
CREATE TABLE talnonix_pods (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), cartaporte text, data timestamp NOT NULL DEFAULT now(), recetor text);
DROP TABLE IF EXISTS talnonix_dacs CASCADE;
CREATE TABLE talnonix_dacs (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), cartaporte text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS transtalk_tipos CASCADE;
CREATE TABLE transtalk_tipos (tipo text PRIMARY KEY, descricao text);
INSERT INTO transtalk_tipos VALUES ('FinalizarFaturacao', 'Finalizar faturação'), ('SMS', 'Envio de SMS');
DROP TABLE IF EXISTS talk_schedules CASCADE;
CREATE TABLE talk_schedules (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), tipo text, descricao text, parametros text, intervalo integer NOT NULL DEFAULT 0,
    proximaexecucao timestamp NOT NULL DEFAULT now(), ativo boolean NOT NULL DEFAULT true, operador text);
DROP TABLE IF EXISTS tasks CASCADE;
CREATE TABLE tasks (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), tipo text, descricao text, parametros text, estado integer NOT NULL DEFAULT 0,
    schedule uuid, dataagendada timestamp NOT NULL DEFAULT now(), datainicio timestamp, datafim timestamp, resultado text,
    arquivada boolean NOT NULL DEFAULT false, operador text);
DROP TABLE IF EXISTS viaturas CASCADE;
CREATE TABLE viaturas (matricula text PRIMARY KEY, marca text, modelo text, filial text, operacional boolean NOT NULL DEFAULT true);
DROP TABLE IF EXISTS viaturas_tipos_manutencao CASCADE;
CREATE TABLE viaturas_tipos_manutencao (tipo text PRIMARY KEY);
INSERT INTO viaturas_tipos_manutencao VALUES ('Inspeção'), ('Pneus'), ('Revisão');
DROP TABLE IF EXISTS postos_abastecimento CASCADE;
CREATE TABLE postos_abastecimento (posto serial PRIMARY KEY, nome text);
DROP TABLE IF EXISTS abastecimentos CASCADE;
CREATE TABLE abastecimentos (abastecimento bigserial PRIMARY KEY, viatura text NOT NULL, operador text NOT NULL, posto integer, kms integer,
    litros numeric(10,2), valor numeric(10,2), litrosadblue numeric(10,2) NOT NULL DEFAULT 0, valoradblue numeric(10,2) NOT NULL DEFAULT 0,
    data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS uso_viaturas CASCADE;
CREATE TABLE uso_viaturas (registo bigserial PRIMARY KEY, viatura text NOT NULL, operador text NOT NULL, kms integer, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS tipos_reclamacao CASCADE;
CREATE TABLE tipos_reclamacao (tipo smallint PRIMARY KEY, descricao text);
INSERT INTO tipos_reclamacao VALUES (1, 'Atraso na entrega'), (2, 'Mercadoria danificada'), (3, 'Extravio');
DROP SEQUENCE IF EXISTS reclamacoes_numero_seq CASCADE;
CREATE SEQUENCE reclamacoes_numero_seq;
DROP TABLE IF EXISTS reclamacoes CASCADE;
CREATE TABLE reclamacoes (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), numero text UNIQUE NOT NULL DEFAULT 'RC' || lpad(nextval('reclamacoes_numero_seq')::text, 7, '0'),
    cartaporte text, tipoid text, tipoembalagemid text, descricao text, aberta boolean NOT NULL DEFAULT true, data timestamp NOT NULL DEFAULT now(),
    datafecho timestamp, observacoesfecho text, operador text);
CREATE INDEX ON reclamacoes (cartaporte);
DROP TABLE IF EXISTS reclamacoes_anexos CASCADE;
CREATE TABLE reclamacoes_anexos (anexo uuid PRIMARY KEY DEFAULT gen_random_uuid(), reclamacao uuid NOT NULL REFERENCES reclamacoes ON DELETE CASCADE,
    numero text, nome text, caminho text, operador text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS pedidos_carta_porte CASCADE;
CREATE TABLE pedidos_carta_porte (pedido bigserial PRIMARY KEY, cartaporte text, cliente text, servico text, morada_remetente uuid, morada_destinatario uuid,
    cod numeric(12,2) NOT NULL DEFAULT 0, pesototal numeric(12,3) NOT NULL DEFAULT 0, ncaixas smallint NOT NULL DEFAULT 0, altura numeric(10,2) NOT NULL DEFAULT 0,
    descricaovolumes text, tipopacote text, referencia text, dac boolean NOT NULL DEFAULT false, observacoes text, erro text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS pedidos_exportacao CASCADE;
CREATE TABLE pedidos_exportacao (pedido bigserial PRIMARY KEY, modelo integer, empresa text, operador text, data timestamp NOT NULL DEFAULT now(),
    dataenvio timestamp, erro text);
DROP TABLE IF EXISTS pedidos_exportacao_cartas CASCADE;
CREATE TABLE pedidos_exportacao_cartas (pedido bigint NOT NULL REFERENCES pedidos_exportacao ON DELETE CASCADE, cartaporte text NOT NULL, PRIMARY KEY (pedido, cartaporte));
