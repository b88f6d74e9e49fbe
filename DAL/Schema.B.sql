-- Area B: users and clients, entities, meetings, carrier accounts, terms and alerts.
DROP TABLE IF EXISTS entidades CASCADE;
CREATE TABLE entidades (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), codigo text UNIQUE, nome text, nif text, tipo integer, particular boolean,
    filial text, comercial uuid, areanegocio text, situacao text, metodoentrada text, enviofaturaautomaticaemails text,
    envialiaagencia text, envialiacodigocliente text, upsconta text, upsuser text, upspass text, upspagamentoportes integer NOT NULL DEFAULT 0,
    upspagamentoportesconta text, upspagamentodespesasalfandegarias integer NOT NULL DEFAULT 0, upspagamentodespesasalfandegariasconta text,
    data timestamp NOT NULL DEFAULT now(), operador text);
DROP TABLE IF EXISTS utilizadores CASCADE;
CREATE TABLE utilizadores (username text PRIMARY KEY, password text, nome text, morada text, codigo_postal text, localidade text, pais text,
    telefone text, contacto text, email text, filial text, cargo text, entidade uuid REFERENCES entidades ON DELETE SET NULL, particular boolean,
    conta_faturacao text, faturacaoconsolidada boolean NOT NULL DEFAULT false, contasuspensa boolean NOT NULL DEFAULT false, motivosuspensao text,
    acessonegadoce boolean NOT NULL DEFAULT false, converterinterno boolean NOT NULL DEFAULT false, notas text, horalimiterecolha timestamp,
    desconto_taxa_combustivel numeric NOT NULL DEFAULT 0, desconto_contra_reembolso_nacional numeric NOT NULL DEFAULT 0,
    desconto_contra_reembolso_internacional numeric NOT NULL DEFAULT 0, desconto_seguro_nacional numeric NOT NULL DEFAULT 0,
    desconto_seguro_internacional numeric NOT NULL DEFAULT 0, seguronacionaldata timestamp, segurointernacionaldata timestamp,
    emailquantumview text, emailsvalidacaopackinglist text, logisticamodeloemailvalidacaopackinglist text, agenciaenvialia text,
    codigoclienteenvialia text, talnonixconta text, cttexpressoconta text, cttexpressocentro text, ups_conta text, ups_user text, ups_pass text,
    contaterceiros text, pagamentoportes integer NOT NULL DEFAULT 0, pagamentodespesasalfandegarias integer NOT NULL DEFAULT 0,
    pagamentodespesasalfandegariasconta text, ficha_validada timestamp, operador text, data_alteracao timestamp);
DROP TABLE IF EXISTS utilizadores_logins CASCADE;
CREATE TABLE utilizadores_logins (utilizador text NOT NULL, aplicacao text, versao text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS clientes_servicos CASCADE;
CREATE TABLE clientes_servicos (utilizador text REFERENCES utilizadores ON DELETE CASCADE, entidade uuid REFERENCES entidades ON DELETE CASCADE, servico text, empresa text);
DROP TABLE IF EXISTS contas_terceiros CASCADE;
CREATE TABLE contas_terceiros (utilizador text NOT NULL REFERENCES utilizadores ON DELETE CASCADE, conta text, codigopostal text, pais text);
DROP TABLE IF EXISTS dias_recolha CASCADE;
CREATE TABLE dias_recolha (utilizador text REFERENCES utilizadores ON DELETE CASCADE, entidade uuid REFERENCES entidades ON DELETE CASCADE, dia integer NOT NULL,
    datainicial timestamp, datafinal timestamp, datainicial2 timestamp, datafinal2 timestamp);
DROP TABLE IF EXISTS permissoes_sistema CASCADE;
CREATE TABLE permissoes_sistema (permissao integer PRIMARY KEY, descricao text);
INSERT INTO permissoes_sistema VALUES (1, 'Administração'), (2, 'Faturação'), (3, 'Operações'), (4, 'Clientes');
DROP TABLE IF EXISTS utilizadores_permissoes CASCADE;
CREATE TABLE utilizadores_permissoes (utilizador text NOT NULL REFERENCES utilizadores ON DELETE CASCADE, permissao integer NOT NULL REFERENCES permissoes_sistema, PRIMARY KEY (utilizador, permissao));
DROP TABLE IF EXISTS termos CASCADE;
CREATE TABLE termos (id serial PRIMARY KEY, tipo text NOT NULL, versao text NOT NULL, texto text, ativo boolean NOT NULL DEFAULT true, data timestamp NOT NULL DEFAULT now());
INSERT INTO termos (tipo, versao, texto) VALUES ('Termo', 'T1', 'Termos e condições gerais de transporte.'), ('Alerta', 'A1', 'Alteração dos horários de recolha.');
DROP TABLE IF EXISTS termos_aceites CASCADE;
CREATE TABLE termos_aceites (cliente text NOT NULL, termo integer NOT NULL REFERENCES termos ON DELETE CASCADE, data timestamp NOT NULL DEFAULT now(), PRIMARY KEY (cliente, termo));
DROP TABLE IF EXISTS respostas_inquerito CASCADE;
CREATE TABLE respostas_inquerito (cliente text NOT NULL, resposta text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS avisos_area_extendida CASCADE;
CREATE TABLE avisos_area_extendida (pais text NOT NULL, codigo_postal text NOT NULL, localidade text, aviso text NOT NULL);
INSERT INTO avisos_area_extendida VALUES ('PT', '9970-999', NULL, 'Código postal em área extendida: acresce taxa de entrega.');
DROP TABLE IF EXISTS entidades_moradas CASCADE;
CREATE TABLE entidades_moradas (entidade uuid NOT NULL REFERENCES entidades ON DELETE CASCADE, tipo text NOT NULL, descricao text, nome text, contacto text,
    morada1 text, morada2 text, codigopostal text, cidade text, estado text, pais text, telefone text, email text, PRIMARY KEY (entidade, tipo));
DROP TABLE IF EXISTS entidades_anexos CASCADE;
CREATE TABLE entidades_anexos (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), entidade uuid NOT NULL REFERENCES entidades ON DELETE CASCADE, nome text, caminho text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS entidades_pedidos_conversao CASCADE;
CREATE TABLE entidades_pedidos_conversao (entidade uuid NOT NULL REFERENCES entidades ON DELETE CASCADE, operador text, data timestamp NOT NULL DEFAULT now(),
    convertido timestamp, operador_conversao text);
DROP TABLE IF EXISTS listas_entidades CASCADE;
CREATE TABLE listas_entidades (lista text NOT NULL, valor text NOT NULL, PRIMARY KEY (lista, valor));
INSERT INTO listas_entidades VALUES ('AreaNegocio', 'Comércio'), ('AreaNegocio', 'Indústria'), ('AreaNegocio', 'Serviços'),
    ('Situacao', 'Ativo'), ('Situacao', 'Inativo'), ('Situacao', 'Em negociação'),
    ('MetodoEntrada', 'Site'), ('MetodoEntrada', 'Telefone'), ('MetodoEntrada', 'Recomendação'),
    ('TipoReuniao', 'Apresentação'), ('TipoReuniao', 'Acompanhamento'), ('MetodoReuniao', 'Presencial'), ('MetodoReuniao', 'Telefone'), ('MetodoReuniao', 'Vídeo');
DROP TABLE IF EXISTS reunioes CASCADE;
CREATE TABLE reunioes (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), entidade uuid NOT NULL REFERENCES entidades ON DELETE CASCADE, comercial uuid NOT NULL,
    data timestamp NOT NULL, tipo text, metodo text, notas text);
DROP TABLE IF EXISTS contas_envialia CASCADE;
CREATE TABLE contas_envialia (agencia text NOT NULL, codigocliente text NOT NULL, nome text, PRIMARY KEY (agencia, codigocliente));
INSERT INTO contas_envialia VALUES ('2800', '000123', 'Conta geral Enviália');
DROP TABLE IF EXISTS contas_talnonix CASCADE;
CREATE TABLE contas_talnonix (conta text PRIMARY KEY, nome text);
INSERT INTO contas_talnonix VALUES ('TN001', 'Conta geral TalnoNix');
DROP TABLE IF EXISTS contas_cttexpresso CASCADE;
CREATE TABLE contas_cttexpresso (conta text PRIMARY KEY, authenticationid uuid, clientid text, contractid text, userid integer);
INSERT INTO contas_cttexpresso VALUES ('CTT001', 'b3f1c1de-6a3e-4c55-9a55-0b1f2b0c9a01', 'CLI001', 'CON001', 101);
DROP TABLE IF EXISTS centros_cttexpresso CASCADE;
CREATE TABLE centros_cttexpresso (centro text PRIMARY KEY, nome text, contacto text, morada1 text, morada2 text, codigopostal text, cidade text, estado text, pais text, telefone text, email text);
INSERT INTO centros_cttexpresso VALUES ('CTTLIS', 'Centro CTT Expresso Lisboa', NULL, 'Rua do Centro 1', NULL, '1000-001', 'Lisboa', NULL, 'PT', '210000000', 'lisboa@ctt.example');
