-- The tables the DAL uses (PostgreSQL). Column names are the entity properties in lower case.
-- Reference data: countries, companies, statuses, series, package types, zones and prices
CREATE TABLE paises (pais text PRIMARY KEY, nome text, ue boolean NOT NULL DEFAULT false);
CREATE TABLE empresas (empresa text PRIMARY KEY, nome text, ativo boolean NOT NULL DEFAULT true);
CREATE TABLE estados (estado text PRIMARY KEY, descricao text, pda boolean NOT NULL DEFAULT false, interno boolean NOT NULL DEFAULT false, tipoincidencia integer);
CREATE TABLE series (serie text PRIMARY KEY, descricao text, numero integer NOT NULL DEFAULT 0);
CREATE TABLE tipos_pacote (pacote text PRIMARY KEY, descricao text);
CREATE TABLE configuracao (propriedade text PRIMARY KEY, valor text);

CREATE TABLE paises_estados (pais text NOT NULL, estado text NOT NULL, nome text, PRIMARY KEY (pais, estado));
INSERT INTO paises_estados VALUES ('US', 'CA', 'California'), ('US', 'NY', 'New York'), ('US', 'TX', 'Texas'), ('CA', 'ON', 'Ontario'), ('CA', 'QC', 'Quebec');
CREATE TABLE tipos_zona (tipo text PRIMARY KEY, descricao text);
INSERT INTO tipos_zona VALUES ('N', 'Nacional'), ('I', 'Internacional');
CREATE TABLE zonas (zona text PRIMARY KEY, descricao text, tipo text);
CREATE TABLE zonas_paises (servico text NOT NULL, pais text NOT NULL, cliente text NOT NULL DEFAULT '', zona text, PRIMARY KEY (servico, pais, cliente));
CREATE TABLE zonas_precos (servico text NOT NULL, zona text NOT NULL, cliente text NOT NULL DEFAULT '', pacote text NOT NULL, peso numeric NOT NULL, preco numeric NOT NULL DEFAULT 0, PRIMARY KEY (servico, zona, cliente, pacote, peso));
CREATE TABLE zona_preco_kg (servico text NOT NULL, zona text NOT NULL, cliente text NOT NULL DEFAULT '', pacote text NOT NULL, preco numeric NOT NULL DEFAULT 0, PRIMARY KEY (servico, zona, cliente, pacote));
CREATE TABLE zona_clientes (id serial PRIMARY KEY, servico text, zona text, cliente text);
CREATE TABLE pesos (servico text NOT NULL, pacote text NOT NULL, peso numeric NOT NULL, descricao text, PRIMARY KEY (servico, pacote, peso));
CREATE TABLE tipo_servico (tipo text PRIMARY KEY, descricao text);
CREATE TABLE tipos_destinatario (tipodestinatario text PRIMARY KEY, descricao text);
CREATE TABLE servico_pacotes (servico text NOT NULL, pacotes text NOT NULL, predefinido boolean NOT NULL DEFAULT false, PRIMARY KEY (servico, pacotes));
CREATE TABLE regras_iva (codigo text PRIMARY KEY, descricao text, taxa numeric NOT NULL DEFAULT 0);
CREATE TABLE registo_clientes (id text PRIMARY KEY DEFAULT gen_random_uuid()::text, nome text, email text, telefone text, nif text, data timestamp DEFAULT now());
CREATE TABLE mencad (pais text NOT NULL, codigo_postal text NOT NULL, localidade text, PRIMARY KEY (pais, codigo_postal));
CREATE TABLE empresa_servicos (empresa text NOT NULL, servico text NOT NULL, descricao text, seguimento boolean NOT NULL DEFAULT false, PRIMARY KEY (empresa, servico));
CREATE TABLE cargos (cargo text PRIMARY KEY, descricao text);

CREATE TABLE moradas (
    morada uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    tipo integer,
    nome varchar(100),
    contacto varchar(100),
    morada1 varchar(150),
    morada2 varchar(150),
    codigopostal varchar(20),
    cidade varchar(100),
    estado varchar(10),
    pais varchar(3),
    telefone varchar(30),
    email varchar(150)
);

CREATE TABLE tipos_morada (tipo integer PRIMARY KEY, descricao varchar(50));
INSERT INTO tipos_morada VALUES (1, 'Sede'), (2, 'Faturação'), (3, 'Recolha'), (4, 'Entrega');

CREATE TABLE filiais (
    filial varchar(20) PRIMARY KEY,
    nome varchar(100) NOT NULL,
    moradaid uuid REFERENCES moradas,
    centroid uuid REFERENCES moradas
);

CREATE TABLE codigos_postais (
    pais varchar(3),
    codigo_postal varchar(20),
    localidade varchar(100),
    distrito varchar(100),
    PRIMARY KEY (pais, codigo_postal, localidade)
);

CREATE TABLE codigos_postais_internos (
    codigopostal varchar(20),
    localidade varchar(100),
    filial varchar(20),
    rota varchar(20),
    ativo boolean NOT NULL DEFAULT true,
    PRIMARY KEY (codigopostal, localidade)
);

CREATE TABLE enderecos (
    id_endereco uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    codigo varchar(50),
    cliente varchar(50) NOT NULL,
    nome varchar(100),
    morada1 varchar(150),
    morada2 varchar(150),
    codigopostal varchar(20),
    cidade varchar(100),
    usa_estado varchar(10),
    pais varchar(3),
    telefone varchar(30),
    email varchar(150)
);

CREATE TABLE rotas (
    rota varchar(20) PRIMARY KEY,
    descricao varchar(100),
    tipo integer NOT NULL,
    filial varchar(20)
);

CREATE TABLE opcoes (opcao varchar(20) PRIMARY KEY, descricao varchar(100));
INSERT INTO opcoes VALUES ('S', 'Sim'), ('N', 'Não');

CREATE TABLE feriados (data date PRIMARY KEY, descricao varchar(100));
INSERT INTO feriados VALUES ('2025-01-01', 'Ano Novo'), ('2025-04-25', 'Dia da Liberdade'), ('2025-05-01', 'Dia do Trabalhador'),
    ('2025-06-10', 'Dia de Portugal'), ('2025-08-15', 'Assunção de Nossa Senhora'), ('2025-10-05', 'Implantação da República'),
    ('2025-11-01', 'Dia de Todos-os-Santos'), ('2025-12-01', 'Restauração da Independência'), ('2025-12-08', 'Imaculada Conceição'),
    ('2025-12-25', 'Natal');

CREATE TABLE metodos_pagamento (metodopagamento varchar(20) PRIMARY KEY, descricao varchar(100));
INSERT INTO metodos_pagamento VALUES ('NUM', 'Numerário'), ('TRF', 'Transferência bancária'), ('MB', 'Multibanco'), ('DD', 'Débito direto');

CREATE TABLE comerciais (comercial uuid PRIMARY KEY DEFAULT gen_random_uuid(), nome varchar(100) NOT NULL, email varchar(150));

CREATE TABLE contacto_funcoes (contactofuncao integer PRIMARY KEY, descricao varchar(100));
INSERT INTO contacto_funcoes VALUES (1, 'Gerência'), (2, 'Contabilidade'), (3, 'Expedição'), (4, 'Comercial');

CREATE TABLE database_fichas (filial varchar(20) PRIMARY KEY, servidor varchar(100), basedados varchar(100));

CREATE TABLE logs (
    id serial PRIMARY KEY,
    data timestamp NOT NULL DEFAULT now(),
    operador varchar(50),
    descricao text
);

-- Users and clients, entities, meetings, carrier accounts, terms and alerts
CREATE TABLE entidades (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), codigo text UNIQUE, nome text, nif text, tipo integer, particular boolean,
    filial text, comercial uuid, areanegocio text, situacao text, metodoentrada text, enviofaturaautomaticaemails text,
    envialiaagencia text, envialiacodigocliente text, upsconta text, upsuser text, upspass text, upspagamentoportes integer NOT NULL DEFAULT 0,
    upspagamentoportesconta text, upspagamentodespesasalfandegarias integer NOT NULL DEFAULT 0, upspagamentodespesasalfandegariasconta text,
    data timestamp NOT NULL DEFAULT now(), operador text);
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
CREATE TABLE utilizadores_logins (utilizador text NOT NULL, aplicacao text, versao text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE clientes_servicos (utilizador text REFERENCES utilizadores ON DELETE CASCADE, entidade uuid REFERENCES entidades ON DELETE CASCADE, servico text, empresa text);
CREATE TABLE contas_terceiros (utilizador text NOT NULL REFERENCES utilizadores ON DELETE CASCADE, conta text, codigopostal text, pais text);
CREATE TABLE dias_recolha (utilizador text REFERENCES utilizadores ON DELETE CASCADE, entidade uuid REFERENCES entidades ON DELETE CASCADE, dia integer NOT NULL,
    datainicial timestamp, datafinal timestamp, datainicial2 timestamp, datafinal2 timestamp);
CREATE TABLE permissoes_sistema (permissao integer PRIMARY KEY, descricao text);
INSERT INTO permissoes_sistema VALUES (1, 'Administração'), (2, 'Faturação'), (3, 'Operações'), (4, 'Clientes');
CREATE TABLE utilizadores_permissoes (utilizador text NOT NULL REFERENCES utilizadores ON DELETE CASCADE, permissao integer NOT NULL REFERENCES permissoes_sistema, PRIMARY KEY (utilizador, permissao));
CREATE TABLE termos (id serial PRIMARY KEY, tipo text NOT NULL, versao text NOT NULL, texto text, ativo boolean NOT NULL DEFAULT true, data timestamp NOT NULL DEFAULT now());
INSERT INTO termos (tipo, versao, texto) VALUES ('Termo', 'T1', 'Termos e condições gerais de transporte.'), ('Alerta', 'A1', 'Alteração dos horários de recolha.');
CREATE TABLE termos_aceites (cliente text NOT NULL, termo integer NOT NULL REFERENCES termos ON DELETE CASCADE, data timestamp NOT NULL DEFAULT now(), PRIMARY KEY (cliente, termo));
CREATE TABLE respostas_inquerito (cliente text NOT NULL, resposta text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE avisos_area_extendida (pais text NOT NULL, codigo_postal text NOT NULL, localidade text, aviso text NOT NULL);
INSERT INTO avisos_area_extendida VALUES ('PT', '9970-999', NULL, 'Código postal em área extendida: acresce taxa de entrega.');
CREATE TABLE entidades_moradas (entidade uuid NOT NULL REFERENCES entidades ON DELETE CASCADE, tipo text NOT NULL, descricao text, nome text, contacto text,
    morada1 text, morada2 text, codigopostal text, cidade text, estado text, pais text, telefone text, email text, PRIMARY KEY (entidade, tipo));
CREATE TABLE entidades_anexos (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), entidade uuid NOT NULL REFERENCES entidades ON DELETE CASCADE, nome text, caminho text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE entidades_pedidos_conversao (entidade uuid NOT NULL REFERENCES entidades ON DELETE CASCADE, operador text, data timestamp NOT NULL DEFAULT now(),
    convertido timestamp, operador_conversao text);
CREATE TABLE listas_entidades (lista text NOT NULL, valor text NOT NULL, PRIMARY KEY (lista, valor));
INSERT INTO listas_entidades VALUES ('AreaNegocio', 'Comércio'), ('AreaNegocio', 'Indústria'), ('AreaNegocio', 'Serviços'),
    ('Situacao', 'Ativo'), ('Situacao', 'Inativo'), ('Situacao', 'Em negociação'),
    ('MetodoEntrada', 'Site'), ('MetodoEntrada', 'Telefone'), ('MetodoEntrada', 'Recomendação'),
    ('TipoReuniao', 'Apresentação'), ('TipoReuniao', 'Acompanhamento'), ('MetodoReuniao', 'Presencial'), ('MetodoReuniao', 'Telefone'), ('MetodoReuniao', 'Vídeo');
CREATE TABLE reunioes (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), entidade uuid NOT NULL REFERENCES entidades ON DELETE CASCADE, comercial uuid NOT NULL,
    data timestamp NOT NULL, tipo text, metodo text, notas text);
CREATE TABLE contas_envialia (agencia text NOT NULL, codigocliente text NOT NULL, nome text, PRIMARY KEY (agencia, codigocliente));
INSERT INTO contas_envialia VALUES ('2800', '000123', 'Conta geral Enviália');
CREATE TABLE contas_talnonix (conta text PRIMARY KEY, nome text);
INSERT INTO contas_talnonix VALUES ('TN001', 'Conta geral TalnoNix');
CREATE TABLE contas_cttexpresso (conta text PRIMARY KEY, authenticationid uuid, clientid text, contractid text, userid integer);
INSERT INTO contas_cttexpresso VALUES ('CTT001', 'b3f1c1de-6a3e-4c55-9a55-0b1f2b0c9a01', 'CLI001', 'CON001', 101);
CREATE TABLE centros_cttexpresso (centro text PRIMARY KEY, nome text, contacto text, morada1 text, morada2 text, codigopostal text, cidade text, estado text, pais text, telefone text, email text);
INSERT INTO centros_cttexpresso VALUES ('CTTLIS', 'Centro CTT Expresso Lisboa', NULL, 'Rua do Centro 1', NULL, '1000-001', 'Lisboa', NULL, 'PT', '210000000', 'lisboa@ctt.example');

-- Services and client price tables
CREATE TABLE servicos (
    servico text PRIMARY KEY, descricao text, ativo boolean NOT NULL DEFAULT true,
    empresa text, empresa_servico text, servicointerno text, contaups text,
    entrega_sabado boolean DEFAULT false, cobranca boolean DEFAULT false, cobrancadinheiro boolean DEFAULT false,
    dac boolean DEFAULT false, seguro boolean DEFAULT false, recolha_entrega boolean DEFAULT false,
    agendamentoentrega boolean DEFAULT false, agendamentorecolha boolean DEFAULT false, forcamedidas boolean DEFAULT false,
    conversao numeric DEFAULT 0, n_volumes_max integer DEFAULT 0,
    peso_max numeric DEFAULT 0, peso_max_cp numeric DEFAULT 0, volumetria_max numeric DEFAULT 0, volumetria_max_cp numeric DEFAULT 0,
    largura_max numeric DEFAULT 0, comprimento_max numeric DEFAULT 0, altura_max numeric DEFAULT 0,
    perimetromax numeric DEFAULT 0, perimetroformulacalculo integer DEFAULT 0);
CREATE TABLE servico_zonas (servicozona bigserial PRIMARY KEY, servico text NOT NULL REFERENCES servicos ON DELETE CASCADE, zona text NOT NULL, tipo text, UNIQUE (servico, zona));
CREATE TABLE servico_pacotes_pesos (servicopacote bigserial PRIMARY KEY, servico text NOT NULL REFERENCES servicos ON DELETE CASCADE, pacote text NOT NULL, UNIQUE (servico, pacote));
CREATE TABLE servico_tipos_volume_extra (servico text NOT NULL REFERENCES servicos ON DELETE CASCADE, cliente text NOT NULL DEFAULT '', pacote text NOT NULL, valor numeric NOT NULL DEFAULT 0, PRIMARY KEY (servico, cliente, pacote));
CREATE TABLE modos_faturacao (codigo text PRIMARY KEY, descricao text);
INSERT INTO modos_faturacao VALUES ('P', 'Por peso total'), ('V', 'Por volume');
CREATE TABLE cliente_servico_precos (cliente text NOT NULL, servico text NOT NULL REFERENCES servicos ON DELETE CASCADE, modofaturacao text, desconto numeric NOT NULL DEFAULT 0, conversao numeric, operador text, PRIMARY KEY (cliente, servico));
CREATE TABLE custos_adicionais (custoadicional text PRIMARY KEY, descricao text, percentagem boolean DEFAULT false);
INSERT INTO custos_adicionais VALUES ('COD', 'Cobrança', true), ('SEGURO', 'Seguro', true), ('DAC', 'Retorno de documento assinado', false),
    ('PARTICULARES', 'Entrega em particulares', false), ('ENTREGA_SABADO', 'Entrega ao sábado', false), ('SAIDA_SABADO', 'Saída ao sábado', false);
CREATE TABLE servico_custos_adicionais (servico text NOT NULL REFERENCES servicos ON DELETE CASCADE, cliente text NOT NULL DEFAULT '', custoadicional text NOT NULL REFERENCES custos_adicionais, valor numeric NOT NULL DEFAULT 0, operador text, PRIMARY KEY (servico, cliente, custoadicional));
CREATE TABLE taxas_combustivel (data date NOT NULL, servico text NOT NULL, taxa numeric NOT NULL DEFAULT 0, operador text, PRIMARY KEY (data, servico));
CREATE TABLE taxas_combustivel_gasoleo (data date PRIMARY KEY, valor numeric NOT NULL DEFAULT 0, operador text);

CREATE TABLE cartas_porte (
    id uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    volumetria numeric DEFAULT 0,
    data_notificacao timestamp,
    carta_porte integer NOT NULL,
    serie text NOT NULL,
    cartaporte text,
    data timestamp NOT NULL DEFAULT now(),
    estado text,
    cliente text,
    utilizador text,
    servico text,
    servicofaturacao text,
    servico_ext text,
    empresa_externa text,
    num_carta_porte_ext text,
    tipo text,
    tipo_destinatario text,
    tipo_pacote text,
    total_kgs numeric(12,3) DEFAULT 0,
    total_pacotes integer DEFAULT 0,
    nomeremetente text, de text, morada1remetente text, morada2remetente text, codigopostalremetente text,
    cidaderemetente text, paisremetente text, usa_estadoremetente text, telefoneremetente text, emailremetente text,
    nomedestinatario text, para text, morada1destinatario text, morada2destinatario text, codigopostaldestinatario text,
    cidadedestinatario text, paisdestinatario text, usa_estadodestinatario text, telefonedestinatario text, emaildestinatario text,
    emailquantumview text,
    filialdestino text,
    referenciacliente text,
    seguro boolean DEFAULT false,
    valor_mercadoria numeric(12,2) DEFAULT 0,
    contra_reembolso boolean DEFAULT false,
    valor numeric(12,2) DEFAULT 0,
    cobrancadinheiro boolean DEFAULT false,
    pedido_documento boolean DEFAULT false,
    pedido_documento_observacoes text,
    entregasabado boolean DEFAULT false,
    recolha_entrega boolean DEFAULT false,
    recolha_pacotes integer DEFAULT 0,
    recolha_exportada boolean DEFAULT false,
    n_recolha text,
    cartaporterecolha boolean DEFAULT false,
    data_recolha timestamp, datarecolhafinal timestamp, datarecolhainicial2 timestamp, datarecolhafinal2 timestamp,
    dataentregainicial timestamp, dataentregafinal timestamp,
    accesspointid text,
    accesspointmoradaid uuid,
    pagamentoportes integer DEFAULT 0,
    contaterceiros text, contaterceiroscodigopostal text, contaterceirospais text,
    pagamentodespesasalfandegarias integer DEFAULT 0,
    pagamentodespesasalfandegariasconta text, pagamentodespesasalfandegariascodigopostal text, pagamentodespesasalfandegariaspais text,
    talnonixaccountcode text,
    agenciaenvialia text,
    codigoclienteenvialia text,
    cttexpressoauthenticationid uuid,
    cttexpressoclientid text,
    cttexpressocontractid text,
    cttexpressouserid integer,
    fecho_dia timestamp,
    operador_fecho text,
    pedido_anulacao timestamp,
    UNIQUE (serie, carta_porte)
);
CREATE INDEX ON cartas_porte (cartaporte);

CREATE TABLE cp_pacotes (
    carta_porte integer NOT NULL,
    serie text NOT NULL,
    id_pacote smallint NOT NULL,
    descricao text,
    tipo_pacote text,
    peso numeric(12,3) DEFAULT 0,
    pesov numeric(14,4) DEFAULT 0,
    altura numeric(12,3) DEFAULT 0,
    largura numeric(12,3) DEFAULT 0,
    comprimento numeric(12,3) DEFAULT 0,
    barcode text,
    PRIMARY KEY (serie, carta_porte, id_pacote)
);

CREATE TABLE cp_estados (
    id bigserial PRIMARY KEY,
    carta_porte integer NOT NULL,
    serie text NOT NULL,
    estado text NOT NULL,
    data timestamp NOT NULL DEFAULT now(),
    observacoes text,
    operador text,
    notificado boolean NOT NULL DEFAULT false
);
CREATE INDEX ON cp_estados (serie, carta_porte);

CREATE TABLE etiquetas (
    carta_porte uuid NOT NULL,
    pacote smallint NOT NULL,
    etiqueta text,
    carta_porte_ext text,
    tipo integer,
    PRIMARY KEY (carta_porte, pacote)
);

CREATE TABLE cartas_porte_logs (
    id bigserial PRIMARY KEY,
    carta_porte uuid NOT NULL,
    data timestamp NOT NULL DEFAULT now(),
    operador text,
    descricao text
);

CREATE TABLE avisos_redur (pais text NOT NULL, codigo_postal text NOT NULL, aviso text NOT NULL);

CREATE TABLE cp_envios (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), tipo text NOT NULL, data timestamp NOT NULL DEFAULT now());
CREATE TABLE cp_cods (id uuid PRIMARY KEY, assinado boolean NOT NULL DEFAULT false, observacoes text, envio uuid, email uuid, data timestamp NOT NULL DEFAULT now());
CREATE TABLE cp_dacs (id uuid PRIMARY KEY, assinado boolean NOT NULL DEFAULT false, url text, observacoes text, envio uuid, data timestamp NOT NULL DEFAULT now());
CREATE TABLE cp_faturacao (id uuid PRIMARY KEY, faturada timestamp, precomanual boolean NOT NULL DEFAULT false, valor numeric(12,2), valorfornecedor numeric(12,2), valortaxacombustivel numeric(12,2), operador text);
CREATE TABLE cp_extras (cartaporte uuid NOT NULL, extra text NOT NULL, descricao text, valor numeric(12,2) NOT NULL, operador text, data timestamp NOT NULL DEFAULT now(), PRIMARY KEY (cartaporte, extra));
CREATE TABLE cp_seguimentos (id uuid PRIMARY KEY, observacoes text, erro_faturacao boolean NOT NULL DEFAULT false, acompanhamentomanual boolean NOT NULL DEFAULT false,
    erro_verificado boolean NOT NULL DEFAULT false, operador text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE alertas_faturacao (alerta smallint PRIMARY KEY, descricao text NOT NULL, aprovacaoadministracao boolean NOT NULL DEFAULT false);
INSERT INTO alertas_faturacao VALUES (1, 'Preço a rever', false), (2, 'Anulação depois de faturada', true);
CREATE TABLE cp_alertas_faturacao (id serial PRIMARY KEY, cartaporte uuid NOT NULL, alerta smallint NOT NULL REFERENCES alertas_faturacao, observacoes text, operador text,
    data timestamp NOT NULL DEFAULT now(), tratado boolean NOT NULL DEFAULT false, operadortratamento text, datatratamento timestamp, operadoraprovacao text, dataaprovacao timestamp);
CREATE TABLE contas_ups (conta text NOT NULL, codigopostal text NOT NULL, pais text NOT NULL, PRIMARY KEY (conta, codigopostal, pais));
CREATE TABLE cp_auditorias_volume (id serial PRIMARY KEY, cartaporte text, barcode text, peso numeric(12,3), altura numeric(12,3), largura numeric(12,3), comprimento numeric(12,3),
    operador text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE cp_seguros (id uuid PRIMARY KEY, data timestamp NOT NULL DEFAULT now());
CREATE TABLE cp_entregas (id serial PRIMARY KEY, cartaporte uuid NOT NULL, estafeta text, data timestamp NOT NULL DEFAULT now(), estado text, assinatura text, observacoes text);
CREATE TABLE cp_pods (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), cartaporte uuid NOT NULL, empresa text, estafeta text, assinatura text, url text, imagem bytea,
    digital boolean NOT NULL DEFAULT false, data timestamp NOT NULL DEFAULT now());
CREATE TABLE cp_picagens (id serial PRIMARY KEY, cartaporte uuid NOT NULL, barcode text, operador text, data timestamp NOT NULL DEFAULT now());

-- Pickups, scans, sessions, routing, proofs, tasks, vehicles, complaints, requests
CREATE TABLE moradas_operacoes (morada uuid PRIMARY KEY DEFAULT gen_random_uuid(), nome text, contacto text, morada1 text, morada2 text,
    codigopostal text, cidade text, estado text, pais text, telefone text, email text);
CREATE SEQUENCE recolhas_numero_seq;
CREATE TABLE recolhas (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), numero text UNIQUE NOT NULL DEFAULT 'R' || lpad(nextval('recolhas_numero_seq')::text, 8, '0'),
    filial text, empresa text, cliente text, tipo integer NOT NULL DEFAULT 0, estado integer NOT NULL DEFAULT 0, datarecolhapedida timestamp,
    morada_recolha uuid, morada_entrega uuid, ncaixasmarcadas integer NOT NULL DEFAULT 0, servicomarcado text, recolhaext text, rota text, estafeta text,
    lida boolean NOT NULL DEFAULT false, dataleitura timestamp, datarecolha timestamp, caixasrecolhidas integer NOT NULL DEFAULT 0, observacoes text,
    operador text, data timestamp NOT NULL DEFAULT now());
CREATE INDEX ON recolhas (cliente);
CREATE TABLE recolhas_volumes (id bigserial PRIMARY KEY, recolha uuid NOT NULL REFERENCES recolhas ON DELETE CASCADE, tipo text, descricao text,
    peso numeric(12,3) NOT NULL DEFAULT 0, volumes smallint NOT NULL DEFAULT 0);
CREATE TABLE recolhas_tipos_volume (tipo text PRIMARY KEY, descricao text);
INSERT INTO recolhas_tipos_volume VALUES ('CX', 'Caixa'), ('EN', 'Envelope'), ('PL', 'Palete');
CREATE TABLE recolhas_historico (id bigserial PRIMARY KEY, recolha uuid NOT NULL REFERENCES recolhas ON DELETE CASCADE, data timestamp NOT NULL DEFAULT now(),
    operador text, estado integer, estafeta text, filial text, motivo text);
CREATE TABLE rotas_estafetas (rota text PRIMARY KEY, estafeta text NOT NULL, operador text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE sessoes_picagem (sessao text PRIMARY KEY DEFAULT gen_random_uuid()::text, empresa text, filial text, data timestamp NOT NULL DEFAULT now(),
    operador text, fechada boolean NOT NULL DEFAULT false, datafecho timestamp);
CREATE TABLE picagens (picagem bigserial PRIMARY KEY, sessao text, barcode text, cartaporte text, data timestamp NOT NULL DEFAULT now(), operador text);
CREATE INDEX ON picagens (barcode);
CREATE INDEX ON picagens (sessao);
CREATE TABLE sessoes_picagem_caixas (id bigserial PRIMARY KEY, sessao text NOT NULL, caixa text, operador text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE sessoes_picagem_erros (id bigserial PRIMARY KEY, sessao text NOT NULL, barcode text, erro text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE transporta_tracking (id bigserial PRIMARY KEY, cartaporte text, estado text, descricao text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE transporta_routing (codigopostal text PRIMARY KEY, rota text, agencia text, dataatualizacao timestamp NOT NULL DEFAULT now());
CREATE TABLE envialia_agencias (agencia text PRIMARY KEY, nome text, dataatualizacao timestamp NOT NULL DEFAULT now());
CREATE TABLE envialia_codigos_postais_agencias (codigopostal text PRIMARY KEY, agencia text, dataatualizacao timestamp NOT NULL DEFAULT now());
CREATE TABLE talnonix_pods (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), cartaporte text, data timestamp NOT NULL DEFAULT now(), recetor text);
CREATE TABLE talnonix_dacs (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), cartaporte text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE transtalk_tipos (tipo text PRIMARY KEY, descricao text);
INSERT INTO transtalk_tipos VALUES ('FinalizarFaturacao', 'Finalizar faturação'), ('SMS', 'Envio de SMS');
CREATE TABLE talk_schedules (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), tipo text, descricao text, parametros text, intervalo integer NOT NULL DEFAULT 0,
    proximaexecucao timestamp NOT NULL DEFAULT now(), ativo boolean NOT NULL DEFAULT true, operador text);
CREATE TABLE tasks (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), tipo text, descricao text, parametros text, estado integer NOT NULL DEFAULT 0,
    schedule uuid, dataagendada timestamp NOT NULL DEFAULT now(), datainicio timestamp, datafim timestamp, resultado text,
    arquivada boolean NOT NULL DEFAULT false, operador text);
CREATE TABLE viaturas (matricula text PRIMARY KEY, marca text, modelo text, filial text, operacional boolean NOT NULL DEFAULT true);
CREATE TABLE viaturas_tipos_manutencao (tipo text PRIMARY KEY);
INSERT INTO viaturas_tipos_manutencao VALUES ('Inspeção'), ('Pneus'), ('Revisão');
CREATE TABLE postos_abastecimento (posto serial PRIMARY KEY, nome text);
CREATE TABLE abastecimentos (abastecimento bigserial PRIMARY KEY, viatura text NOT NULL, operador text NOT NULL, posto integer, kms integer,
    litros numeric(10,2), valor numeric(10,2), litrosadblue numeric(10,2) NOT NULL DEFAULT 0, valoradblue numeric(10,2) NOT NULL DEFAULT 0,
    data timestamp NOT NULL DEFAULT now());
CREATE TABLE uso_viaturas (registo bigserial PRIMARY KEY, viatura text NOT NULL, operador text NOT NULL, kms integer, data timestamp NOT NULL DEFAULT now());
CREATE TABLE tipos_reclamacao (tipo smallint PRIMARY KEY, descricao text);
INSERT INTO tipos_reclamacao VALUES (1, 'Atraso na entrega'), (2, 'Mercadoria danificada'), (3, 'Extravio');
CREATE SEQUENCE reclamacoes_numero_seq;
CREATE TABLE reclamacoes (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), numero text UNIQUE NOT NULL DEFAULT 'RC' || lpad(nextval('reclamacoes_numero_seq')::text, 7, '0'),
    cartaporte text, tipoid text, tipoembalagemid text, descricao text, aberta boolean NOT NULL DEFAULT true, data timestamp NOT NULL DEFAULT now(),
    datafecho timestamp, observacoesfecho text, operador text);
CREATE INDEX ON reclamacoes (cartaporte);
CREATE TABLE reclamacoes_anexos (anexo uuid PRIMARY KEY DEFAULT gen_random_uuid(), reclamacao uuid NOT NULL REFERENCES reclamacoes ON DELETE CASCADE,
    numero text, nome text, caminho text, operador text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE pedidos_carta_porte (pedido bigserial PRIMARY KEY, cartaporte text, cliente text, servico text, morada_remetente uuid, morada_destinatario uuid,
    cod numeric(12,2) NOT NULL DEFAULT 0, pesototal numeric(12,3) NOT NULL DEFAULT 0, ncaixas smallint NOT NULL DEFAULT 0, altura numeric(10,2) NOT NULL DEFAULT 0,
    descricaovolumes text, tipopacote text, referencia text, dac boolean NOT NULL DEFAULT false, observacoes text, erro text, data timestamp NOT NULL DEFAULT now());
CREATE TABLE pedidos_exportacao (pedido bigserial PRIMARY KEY, modelo integer, empresa text, operador text, data timestamp NOT NULL DEFAULT now(),
    dataenvio timestamp, erro text);
CREATE TABLE pedidos_exportacao_cartas (pedido bigint NOT NULL REFERENCES pedidos_exportacao ON DELETE CASCADE, cartaporte text NOT NULL, PRIMARY KEY (pedido, cartaporte));

CREATE TABLE posicoes_logisticas (posicao_logistica text PRIMARY KEY, descricao text);

CREATE SEQUENCE packinglists_seq;
CREATE TABLE packinglists (packinglist text PRIMARY KEY, cliente text NOT NULL, data timestamp NOT NULL DEFAULT now(), barcode text,
    datafinalizado timestamp, dataenvio timestamp);

CREATE SEQUENCE pedidos_expedicao_numero_seq;
CREATE TABLE pedidos_expedicao (pedido_expedicao uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    numero bigint NOT NULL UNIQUE DEFAULT nextval('pedidos_expedicao_numero_seq'), codcliente text NOT NULL, referencia text, observacoes text,
    moradaid uuid, data timestamp NOT NULL DEFAULT now(), estado integer NOT NULL DEFAULT 1, dataenvio timestamp);
CREATE TABLE pedidos_expedicao_linhas (pedido_expedicao uuid NOT NULL REFERENCES pedidos_expedicao ON DELETE CASCADE, localizador text NOT NULL, ncaixas integer NOT NULL);
CREATE TABLE pedidos_expedicao_estados (id serial PRIMARY KEY, pedido_expedicao uuid NOT NULL REFERENCES pedidos_expedicao ON DELETE CASCADE,
    estado integer NOT NULL, data timestamp NOT NULL DEFAULT now(), operador text, dataenvio timestamp);

CREATE TABLE caixas (caixa uuid PRIMARY KEY DEFAULT gen_random_uuid(), barcode text NOT NULL UNIQUE, cliente text NOT NULL, localizador text,
    packinglist text, pedidocliente text, posicao text REFERENCES posicoes_logisticas ON DELETE SET NULL, data timestamp NOT NULL DEFAULT now(),
    datapicagem timestamp, pedido_expedicao uuid REFERENCES pedidos_expedicao ON DELETE SET NULL, carta_porte text, datasaida timestamp);

CREATE TABLE modelos_logistica (modelo text PRIMARY KEY, tipo integer NOT NULL, descricao text);

