DROP TABLE IF EXISTS moradas CASCADE;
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

DROP TABLE IF EXISTS tipos_morada CASCADE;
CREATE TABLE tipos_morada (tipo integer PRIMARY KEY, descricao varchar(50));
INSERT INTO tipos_morada VALUES (1, 'Sede'), (2, 'Faturação'), (3, 'Recolha'), (4, 'Entrega');

DROP TABLE IF EXISTS filiais CASCADE;
CREATE TABLE filiais (
    filial varchar(20) PRIMARY KEY,
    nome varchar(100) NOT NULL,
    moradaid uuid REFERENCES moradas,
    centroid uuid REFERENCES moradas
);

DROP TABLE IF EXISTS codigos_postais CASCADE;
CREATE TABLE codigos_postais (
    pais varchar(3),
    codigo_postal varchar(20),
    localidade varchar(100),
    distrito varchar(100),
    PRIMARY KEY (pais, codigo_postal, localidade)
);

DROP TABLE IF EXISTS codigos_postais_internos CASCADE;
CREATE TABLE codigos_postais_internos (
    codigopostal varchar(20),
    localidade varchar(100),
    filial varchar(20),
    rota varchar(20),
    ativo boolean NOT NULL DEFAULT true,
    PRIMARY KEY (codigopostal, localidade)
);

DROP TABLE IF EXISTS enderecos CASCADE;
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

DROP TABLE IF EXISTS rotas CASCADE;
CREATE TABLE rotas (
    rota varchar(20) PRIMARY KEY,
    descricao varchar(100),
    tipo integer NOT NULL,
    filial varchar(20)
);

DROP TABLE IF EXISTS opcoes CASCADE;
CREATE TABLE opcoes (opcao varchar(20) PRIMARY KEY, descricao varchar(100));
INSERT INTO opcoes VALUES ('S', 'Sim'), ('N', 'Não');

DROP TABLE IF EXISTS feriados CASCADE;
CREATE TABLE feriados (data date PRIMARY KEY, descricao varchar(100));
INSERT INTO feriados VALUES ('2025-01-01', 'Ano Novo'), ('2025-04-25', 'Dia da Liberdade'), ('2025-05-01', 'Dia do Trabalhador'),
    ('2025-06-10', 'Dia de Portugal'), ('2025-08-15', 'Assunção de Nossa Senhora'), ('2025-10-05', 'Implantação da República'),
    ('2025-11-01', 'Dia de Todos-os-Santos'), ('2025-12-01', 'Restauração da Independência'), ('2025-12-08', 'Imaculada Conceição'),
    ('2025-12-25', 'Natal');

DROP TABLE IF EXISTS metodos_pagamento CASCADE;
CREATE TABLE metodos_pagamento (metodopagamento varchar(20) PRIMARY KEY, descricao varchar(100));
INSERT INTO metodos_pagamento VALUES ('NUM', 'Numerário'), ('TRF', 'Transferência bancária'), ('MB', 'Multibanco'), ('DD', 'Débito direto');

DROP TABLE IF EXISTS comerciais CASCADE;
CREATE TABLE comerciais (comercial uuid PRIMARY KEY DEFAULT gen_random_uuid(), nome varchar(100) NOT NULL, email varchar(150));

DROP TABLE IF EXISTS contacto_funcoes CASCADE;
CREATE TABLE contacto_funcoes (contactofuncao integer PRIMARY KEY, descricao varchar(100));
INSERT INTO contacto_funcoes VALUES (1, 'Gerência'), (2, 'Contabilidade'), (3, 'Expedição'), (4, 'Comercial');

DROP TABLE IF EXISTS database_fichas CASCADE;
CREATE TABLE database_fichas (filial varchar(20) PRIMARY KEY, servidor varchar(100), basedados varchar(100));

DROP TABLE IF EXISTS logs CASCADE;
CREATE TABLE logs (
    id serial PRIMARY KEY,
    data timestamp NOT NULL DEFAULT now(),
    operador varchar(50),
    descricao text
);
