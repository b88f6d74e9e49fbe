DROP TABLE IF EXISTS cp_envios CASCADE;
CREATE TABLE cp_envios (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), tipo text NOT NULL, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS cp_cods CASCADE;
CREATE TABLE cp_cods (id uuid PRIMARY KEY, assinado boolean NOT NULL DEFAULT false, observacoes text, envio uuid, email uuid, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS cp_dacs CASCADE;
CREATE TABLE cp_dacs (id uuid PRIMARY KEY, assinado boolean NOT NULL DEFAULT false, url text, observacoes text, envio uuid, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS cp_faturacao CASCADE;
CREATE TABLE cp_faturacao (id uuid PRIMARY KEY, faturada timestamp, precomanual boolean NOT NULL DEFAULT false, valor numeric(12,2), valorfornecedor numeric(12,2), valortaxacombustivel numeric(12,2), operador text);
DROP TABLE IF EXISTS cp_extras CASCADE;
CREATE TABLE cp_extras (cartaporte uuid NOT NULL, extra text NOT NULL, descricao text, valor numeric(12,2) NOT NULL, operador text, data timestamp NOT NULL DEFAULT now(), PRIMARY KEY (cartaporte, extra));
DROP TABLE IF EXISTS cp_seguimentos CASCADE;
CREATE TABLE cp_seguimentos (id uuid PRIMARY KEY, observacoes text, erro_faturacao boolean NOT NULL DEFAULT false, acompanhamentomanual boolean NOT NULL DEFAULT false,
    erro_verificado boolean NOT NULL DEFAULT false, operador text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS alertas_faturacao CASCADE;
CREATE TABLE alertas_faturacao (alerta smallint PRIMARY KEY, descricao text NOT NULL, aprovacaoadministracao boolean NOT NULL DEFAULT false);
INSERT INTO alertas_faturacao VALUES (1, 'Preço a rever', false), (2, 'Anulação depois de faturada', true);
DROP TABLE IF EXISTS cp_alertas_faturacao CASCADE;
CREATE TABLE cp_alertas_faturacao (id serial PRIMARY KEY, cartaporte uuid NOT NULL, alerta smallint NOT NULL REFERENCES alertas_faturacao, observacoes text, operador text,
    data timestamp NOT NULL DEFAULT now(), tratado boolean NOT NULL DEFAULT false, operadortratamento text, datatratamento timestamp, operadoraprovacao text, dataaprovacao timestamp);
DROP TABLE IF EXISTS contas_ups CASCADE;
CREATE TABLE contas_ups (conta text NOT NULL, codigopostal text NOT NULL, pais text NOT NULL, PRIMARY KEY (conta, codigopostal, pais));
DROP TABLE IF EXISTS cp_auditorias_volume CASCADE;
CREATE TABLE cp_auditorias_volume (id serial PRIMARY KEY, cartaporte text, barcode text, peso numeric(12,3), altura numeric(12,3), largura numeric(12,3), comprimento numeric(12,3),
    operador text, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS cp_seguros CASCADE;
CREATE TABLE cp_seguros (id uuid PRIMARY KEY, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS cp_entregas CASCADE;
CREATE TABLE cp_entregas (id serial PRIMARY KEY, cartaporte uuid NOT NULL, estafeta text, data timestamp NOT NULL DEFAULT now(), estado text, assinatura text, observacoes text);
DROP TABLE IF EXISTS cp_pods CASCADE;
CREATE TABLE cp_pods (id uuid PRIMARY KEY DEFAULT gen_random_uuid(), cartaporte uuid NOT NULL, empresa text, estafeta text, assinatura text, url text, imagem bytea,
    digital boolean NOT NULL DEFAULT false, data timestamp NOT NULL DEFAULT now());
DROP TABLE IF EXISTS cp_picagens CASCADE;
CREATE TABLE cp_picagens (id serial PRIMARY KEY, cartaporte uuid NOT NULL, barcode text, operador text, data timestamp NOT NULL DEFAULT now());

-- on other areas' tables
ALTER TABLE cartas_porte ADD COLUMN IF NOT EXISTS data_notificacao timestamp;
