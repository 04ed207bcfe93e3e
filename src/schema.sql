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

-- == Simple registers (cGrupo, cSubGrupo, cHistorico, cTipoDocumento ...) ==
-- (end of simple registers)

-- == Customers, suppliers, staff and credit ==
-- (end of customers, suppliers, staff and credit)

-- == Fuel: pumps, nozzles, tanks, measurements, deliveries, LMC book, automation ==
-- (end of fuel)

-- == Pump movements and the fiscal printer records ==
-- (end of pump movements and fiscal printer)

-- == Products and stock ==
-- (end of products and stock)

-- == Cash desk: opening, movements, composition, shortages, receipts ==
-- (end of cash desk)

-- == Cheques, credit cards and freight letters ==
-- (end of cheques, cards and freight letters)

-- == Finance: accounts, bank accounts, entries, balances, payables, forecasts ==
-- (end of finance)

-- == Fuel vouchers, delivery notes, invoices (NF and NFe) and messages ==
-- (end of vouchers, notes, invoices and messages)

-- == Connection, settings and system tables ==
-- (end of connection, settings and system tables)
