DROP TABLE IF EXISTS posicoes_logisticas CASCADE;
CREATE TABLE posicoes_logisticas (posicao_logistica text PRIMARY KEY, descricao text);

DROP SEQUENCE IF EXISTS packinglists_seq CASCADE;
CREATE SEQUENCE packinglists_seq;
DROP TABLE IF EXISTS packinglists CASCADE;
CREATE TABLE packinglists (packinglist text PRIMARY KEY, cliente text NOT NULL, data timestamp NOT NULL DEFAULT now(), barcode text,
    datafinalizado timestamp, dataenvio timestamp);

DROP SEQUENCE IF EXISTS pedidos_expedicao_numero_seq CASCADE;
CREATE SEQUENCE pedidos_expedicao_numero_seq;
DROP TABLE IF EXISTS pedidos_expedicao CASCADE;
CREATE TABLE pedidos_expedicao (pedido_expedicao uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    numero bigint NOT NULL UNIQUE DEFAULT nextval('pedidos_expedicao_numero_seq'), codcliente text NOT NULL, referencia text, observacoes text,
    moradaid uuid, data timestamp NOT NULL DEFAULT now(), estado integer NOT NULL DEFAULT 1, dataenvio timestamp);
DROP TABLE IF EXISTS pedidos_expedicao_linhas CASCADE;
CREATE TABLE pedidos_expedicao_linhas (pedido_expedicao uuid NOT NULL REFERENCES pedidos_expedicao ON DELETE CASCADE, localizador text NOT NULL, ncaixas integer NOT NULL);
DROP TABLE IF EXISTS pedidos_expedicao_estados CASCADE;
CREATE TABLE pedidos_expedicao_estados (id serial PRIMARY KEY, pedido_expedicao uuid NOT NULL REFERENCES pedidos_expedicao ON DELETE CASCADE,
    estado integer NOT NULL, data timestamp NOT NULL DEFAULT now(), operador text, dataenvio timestamp);

DROP TABLE IF EXISTS caixas CASCADE;
CREATE TABLE caixas (caixa uuid PRIMARY KEY DEFAULT gen_random_uuid(), barcode text NOT NULL UNIQUE, cliente text NOT NULL, localizador text,
    packinglist text, pedidocliente text, posicao text REFERENCES posicoes_logisticas ON DELETE SET NULL, data timestamp NOT NULL DEFAULT now(),
    datapicagem timestamp, pedido_expedicao uuid REFERENCES pedidos_expedicao ON DELETE SET NULL, carta_porte text, datasaida timestamp);

DROP TABLE IF EXISTS modelos_logistica CASCADE;
CREATE TABLE modelos_logistica (modelo text PRIMARY KEY, tipo integer NOT NULL, descricao text);
