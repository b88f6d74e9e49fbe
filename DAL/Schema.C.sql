-- Area C: services and their prices (zones, weights and price rows live in area A1's zonas_paises, pesos, zonas_precos, zona_preco_kg)
DROP TABLE IF EXISTS servicos CASCADE;
CREATE TABLE servicos (
    servico text PRIMARY KEY, descricao text, tipo_servico text, ativo boolean NOT NULL DEFAULT true,
    empresa text, empresa_servico text, servicointerno text, contaups text,
    entrega_sabado boolean NOT NULL DEFAULT false, cobranca boolean NOT NULL DEFAULT false, cobrancadinheiro boolean NOT NULL DEFAULT false,
    dac boolean NOT NULL DEFAULT false, seguro boolean NOT NULL DEFAULT false, recolha_entrega boolean NOT NULL DEFAULT false,
    agendamentoentrega boolean NOT NULL DEFAULT false, agendamentorecolha boolean NOT NULL DEFAULT false, forcamedidas boolean NOT NULL DEFAULT false,
    conversao numeric NOT NULL DEFAULT 0, n_volumes_max integer NOT NULL DEFAULT 0,
    peso_max numeric NOT NULL DEFAULT 0, peso_max_cp numeric NOT NULL DEFAULT 0, volumetria_max numeric NOT NULL DEFAULT 0, volumetria_max_cp numeric NOT NULL DEFAULT 0,
    largura_max numeric NOT NULL DEFAULT 0, comprimento_max numeric NOT NULL DEFAULT 0, altura_max numeric NOT NULL DEFAULT 0,
    perimetromax numeric NOT NULL DEFAULT 0, perimetroformulacalculo integer NOT NULL DEFAULT 0);
DROP TABLE IF EXISTS servico_zonas CASCADE;
CREATE TABLE servico_zonas (servicozona bigserial PRIMARY KEY, servico text NOT NULL REFERENCES servicos ON DELETE CASCADE, zona text NOT NULL, tipo text, UNIQUE (servico, zona));
DROP TABLE IF EXISTS servico_pacotes_pesos CASCADE;
CREATE TABLE servico_pacotes_pesos (servicopacote bigserial PRIMARY KEY, servico text NOT NULL REFERENCES servicos ON DELETE CASCADE, pacote text NOT NULL, UNIQUE (servico, pacote));
DROP TABLE IF EXISTS servico_tipos_volume_extra CASCADE;
CREATE TABLE servico_tipos_volume_extra (servico text NOT NULL REFERENCES servicos ON DELETE CASCADE, cliente text NOT NULL DEFAULT '', pacote text NOT NULL, valor numeric NOT NULL DEFAULT 0, PRIMARY KEY (servico, cliente, pacote));
DROP TABLE IF EXISTS modos_faturacao CASCADE;
CREATE TABLE modos_faturacao (codigo text PRIMARY KEY, descricao text);
INSERT INTO modos_faturacao VALUES ('P', 'Por peso total'), ('V', 'Por volume');
DROP TABLE IF EXISTS cliente_servico_precos CASCADE;
CREATE TABLE cliente_servico_precos (cliente text NOT NULL, servico text NOT NULL REFERENCES servicos ON DELETE CASCADE, modofaturacao text, desconto numeric NOT NULL DEFAULT 0, conversao numeric, operador text, PRIMARY KEY (cliente, servico));
DROP TABLE IF EXISTS custos_adicionais CASCADE;
CREATE TABLE custos_adicionais (custoadicional text PRIMARY KEY, descricao text, percentagem boolean NOT NULL DEFAULT false);
INSERT INTO custos_adicionais VALUES ('COD', 'Cobrança', true), ('SEGURO', 'Seguro', true), ('DAC', 'Retorno de documento assinado', false),
    ('PARTICULARES', 'Entrega em particulares', false), ('ENTREGA_SABADO', 'Entrega ao sábado', false), ('SAIDA_SABADO', 'Saída ao sábado', false);
DROP TABLE IF EXISTS servico_custos_adicionais CASCADE;
CREATE TABLE servico_custos_adicionais (servico text NOT NULL REFERENCES servicos ON DELETE CASCADE, cliente text NOT NULL DEFAULT '', custoadicional text NOT NULL REFERENCES custos_adicionais, valor numeric NOT NULL DEFAULT 0, operador text, PRIMARY KEY (servico, cliente, custoadicional));
DROP TABLE IF EXISTS taxas_combustivel CASCADE;
CREATE TABLE taxas_combustivel (data date NOT NULL, servico text NOT NULL, taxa numeric NOT NULL DEFAULT 0, operador text, PRIMARY KEY (data, servico));
DROP TABLE IF EXISTS taxas_combustivel_gasoleo CASCADE;
CREATE TABLE taxas_combustivel_gasoleo (data date PRIMARY KEY, valor numeric NOT NULL DEFAULT 0, operador text);

-- on other areas' tables
ALTER TABLE cartas_porte ADD COLUMN IF NOT EXISTS volumetria numeric DEFAULT 0;
