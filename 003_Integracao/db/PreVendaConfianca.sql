-- Schema of the point-of-sale database PreVendaConfianca as Integracao uses it: only the tables and
-- columns that the program's SQL reads or writes, for SQLite.
-- Types: INTEGER PRIMARY KEY AUTOINCREMENT for identities, INT/BIGINT, DECIMAL(18,2) for money,
-- DECIMAL(18,3) for quantities, DATETIME (stored as 'yyyy-mm-dd hh:mm:ss' text), and text
-- columns with COLLATE NOCASE (SQL Server's case-insensitive collation; the SQL Server
-- stand-in in stubs/sqlserver also makes it ignore trailing blanks). NOT NULL defaults stand
-- where the program reads a value with no NULL guard.

CREATE TABLE vmx_pedido (
    cod_loja INT,
    cod_funcionario_liberador INT,
    cod_pedido INT,
    cod_loja_saida_mercadoria INT,
    codigo_cliente INT,
    situacao INT,
    presente INT,
    forma_geracao_pedido INT,
    cod_vendedor INT,
    data_pedido DATETIME,
    data_cadastro DATETIME,
    data_ultima_alteracao DATETIME,
    entrega CHAR(1) COLLATE NOCASE,
    termo_encomenda VARCHAR(50) COLLATE NOCASE,
    nome_cliente VARCHAR(100) COLLATE NOCASE,
    cnpj VARCHAR(18) COLLATE NOCASE,
    inscricao_estadual VARCHAR(20) COLLATE NOCASE,
    controle VARCHAR(3) COLLATE NOCASE,
    PgtoOnLine CHAR(1) COLLATE NOCASE,
    valor_desconto DECIMAL(18,2),
    taxa_entrega DECIMAL(18,2),
    IdEntrega INT
);

CREATE TABLE vmx_pedido_item (
    cod_loja INT,
    cod_pedido INT,
    cod_pedido_item INT,
    cod_mercadoria VARCHAR(17) COLLATE NOCASE,
    cod_vendedor INT,
    cod_departamento INT,
    cod_tributacao INT,
    grupo_garantia_extendida INT,
    vigencia_garantia INT,
    tipo_assistencia_tecnica INT,
    garantia_fabricante INT,
    valor_garantia DECIMAL(18,2),
    quantidade DECIMAL(18,3),
    preco_unitario DECIMAL(18,2),
    valor_desconto DECIMAL(18,2),
    aliquota_tributacao DECIMAL(18,2),
    data_cadastro DATETIME,
    data_ultima_alteracao DATETIME,
    controle VARCHAR(3) COLLATE NOCASE,
    IdEntrega INT,
    IdMoventra INT,
    OrigemDaVenda CHAR(1) COLLATE NOCASE
);

CREATE TABLE TERMIN1 (
    IdTermin1 INTEGER PRIMARY KEY AUTOINCREMENT,
    MESA INT
);

