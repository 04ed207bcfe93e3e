-- CadastroDLL database schema: one CREATE TABLE per table the classes use, column names exactly
-- as the classes' SQL spells them, in types that both Jet and SQLite read.

-- cBaseCadastro and its subclasses (code-and-name tables)
CREATE TABLE Grupo (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE GrupoCliente (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE HistoricoPadrao (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE ProdutoTipo (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE TipoDocumentoValeAbastecimento (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE TipoEnviarMensagem (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE TipoMensagem (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE TipoMovimentoCaixa (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));

-- cBanco
CREATE TABLE Bancos (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
