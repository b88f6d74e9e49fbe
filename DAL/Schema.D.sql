DROP TABLE IF EXISTS cartas_porte CASCADE;
CREATE TABLE cartas_porte (
    id uuid PRIMARY KEY DEFAULT gen_random_uuid(),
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

DROP TABLE IF EXISTS cp_pacotes CASCADE;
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

DROP TABLE IF EXISTS cp_estados CASCADE;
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

DROP TABLE IF EXISTS etiquetas CASCADE;
CREATE TABLE etiquetas (
    carta_porte uuid NOT NULL,
    pacote smallint NOT NULL,
    etiqueta text,
    carta_porte_ext text,
    tipo integer,
    PRIMARY KEY (carta_porte, pacote)
);

DROP TABLE IF EXISTS cartas_porte_logs CASCADE;
CREATE TABLE cartas_porte_logs (
    id bigserial PRIMARY KEY,
    carta_porte uuid NOT NULL,
    data timestamp NOT NULL DEFAULT now(),
    operador text,
    descricao text
);

DROP TABLE IF EXISTS avisos_redur CASCADE;
CREATE TABLE avisos_redur (pais text NOT NULL, codigo_postal text NOT NULL, aviso text NOT NULL);
