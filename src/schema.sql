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
CREATE TABLE Movimento_Caixa (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Numero do Movimento] INTEGER NOT NULL, Valor MONEY, [Numero do Documento] VARCHAR(20), [Codigo do Historico] SMALLINT, Complemento VARCHAR(50), [Numero da Conta Debito] VARCHAR(20), [Numero da Conta Credito] VARCHAR(20), [Tipo do Movimento] SMALLINT, [Fluxo de Caixa] BIT, [Codigo do Usuario] SMALLINT, PRIMARY KEY (Empresa, Data, [Numero do Movimento]));
CREATE TABLE Saldo_Conta (Empresa SMALLINT NOT NULL, [Codigo da Conta] VARCHAR(20) NOT NULL, Data DATETIME NOT NULL, Saldo MONEY, PRIMARY KEY (Empresa, [Codigo da Conta], Data));
-- (end of cash desk)

-- == Cheques, credit cards and freight letters ==
CREATE TABLE Movimento_Cheque (Empresa SMALLINT NOT NULL, [Data de Emissao] DATETIME NOT NULL, [Numero da Conta] VARCHAR(20) NOT NULL, [Numero do Cheque] VARCHAR(20) NOT NULL, Periodo VARCHAR(10), [Tipo do Movimento] VARCHAR(10), Valor MONEY, [Data do Vencimento] DATETIME, Emitente VARCHAR(50), [Ordem da Digitacao] SMALLINT, [Codigo de Barra 1] VARCHAR(20), [Codigo de Barra 2] VARCHAR(20), [Codigo de Barra 3] VARCHAR(20), [Banco Agencia] VARCHAR(20), Telefone VARCHAR(20), [Numero do Movimento do Caixa] INTEGER, [Codigo do Vendedor] SMALLINT, [CPF CNPJ] VARCHAR(20), [Numero da Ilha] SMALLINT, [Data da Custodia] DATETIME, PRIMARY KEY (Empresa, [Data de Emissao], [Numero da Conta], [Numero do Cheque]));
CREATE TABLE Baixa_Cheque (Empresa SMALLINT NOT NULL, [Data de Emissao] DATETIME NOT NULL, [Numero da Conta] VARCHAR(20) NOT NULL, [Numero do Cheque] VARCHAR(20) NOT NULL, Periodo VARCHAR(10), [Tipo do Movimento] VARCHAR(10), Agencia VARCHAR(20), Valor MONEY, [Data do Vencimento] DATETIME, Emitente VARCHAR(50), [Ordem da Digitacao] SMALLINT, [Codigo de Barra 1] VARCHAR(20), [Codigo de Barra 2] VARCHAR(20), [Codigo de Barra 3] VARCHAR(20), [Banco Agencia] VARCHAR(20), Telefone VARCHAR(20), [Numero do Movimento do Caixa] INTEGER, [Codigo do Vendedor] SMALLINT, [CPF CNPJ] VARCHAR(20), [Numero da Ilha] SMALLINT, [Data da Custodia] DATETIME, [Data do Pagamento] DATETIME, [Periodo do Pagamento] SMALLINT, PRIMARY KEY (Empresa, [Data de Emissao], [Numero da Conta], [Numero do Cheque]));
CREATE TABLE Movimento_Cheque_Avista (Empresa SMALLINT NOT NULL, [Data de Emissao] DATETIME NOT NULL, Periodo VARCHAR(10) NOT NULL, [Tipo do Movimento] VARCHAR(10) NOT NULL, Valor MONEY, [Ordem da Digitacao] SMALLINT NOT NULL, [Codigo de Barra 1] VARCHAR(20), [Codigo de Barra 2] VARCHAR(20), [Codigo de Barra 3] VARCHAR(20), PRIMARY KEY (Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], [Ordem da Digitacao]));
CREATE TABLE Movimento_Cheque_Devolvido (Empresa SMALLINT NOT NULL, [Data de Digitacao] DATETIME, [Data de Emissao] DATETIME NOT NULL, [Codigo do Banco] SMALLINT, [Numero da Conta] VARCHAR(20) NOT NULL, [Numero do Cheque] VARCHAR(20) NOT NULL, Periodo VARCHAR(10), [Tipo do Movimento] VARCHAR(10), Valor MONEY, [Data do Vencimento] DATETIME, Emitente VARCHAR(50), [Ordem da Digitacao] SMALLINT, [Codigo de Barra 1] VARCHAR(20), [Codigo de Barra 2] VARCHAR(20), [Codigo de Barra 3] VARCHAR(20), [Banco Agencia] VARCHAR(20), [Data da Devolucao] DATETIME, [Motivo da Devolucao] VARCHAR(50), Situacao SMALLINT, [CNPJ CPF] VARCHAR(20), PRIMARY KEY (Empresa, [Data de Emissao], [Numero da Conta], [Numero do Cheque]));
CREATE TABLE Baixa_Cheque_Devolvido (Empresa SMALLINT NOT NULL, [Data de Digitacao] DATETIME, [Data de Emissao] DATETIME NOT NULL, [Codigo do Banco] SMALLINT, [Numero da Conta] VARCHAR(20) NOT NULL, [Numero do Cheque] VARCHAR(20) NOT NULL, Periodo VARCHAR(10), [Tipo do Movimento] VARCHAR(10), Valor MONEY, [Data do Vencimento] DATETIME, Emitente VARCHAR(50), [Ordem da Digitacao] SMALLINT, [Codigo de Barra 1] VARCHAR(20), [Codigo de Barra 2] VARCHAR(20), [Codigo de Barra 3] VARCHAR(20), [Banco Agencia] VARCHAR(20), [Data da Devolucao] DATETIME, [Motivo da Devolucao] VARCHAR(50), [Recebido Por] VARCHAR(50), [Data do Pagamento] DATETIME, [Valor Pago] MONEY, Situacao SMALLINT, PRIMARY KEY (Empresa, [Data de Emissao], [Numero da Conta], [Numero do Cheque]));
CREATE TABLE Cartao_Credito (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50), [Taxa de Custo] MONEY, [Dias de Prazo] SMALLINT);
CREATE TABLE TaxaAdmCartaoCredito (Empresa SMALLINT NOT NULL, Codigo SMALLINT NOT NULL, [Taxa de Custo] MONEY, PRIMARY KEY (Empresa, Codigo));
CREATE TABLE Movimento_Cartao_Credito (Empresa SMALLINT NOT NULL, [Data de Emissao] DATETIME NOT NULL, Periodo VARCHAR(10) NOT NULL, [Tipo do Movimento] VARCHAR(10), [Numero do Lancamento] SMALLINT NOT NULL, [Codigo do Cartao] SMALLINT, [Data do Vencimento] DATETIME, Valor MONEY, [Numero do Cartao] SMALLINT, Nome VARCHAR(50), [Numero do Movimento do Caixa] INTEGER, [Taxa Administrativa] MONEY, [Numero da Ilha] SMALLINT, Autorizacao VARCHAR(20), NSU VARCHAR(20), PRIMARY KEY (Empresa, [Data de Emissao], Periodo, [Numero do Lancamento]));
CREATE TABLE Baixa_Cartao_Credito (Empresa SMALLINT NOT NULL, [Data de Emissao] DATETIME NOT NULL, Periodo VARCHAR(10) NOT NULL, [Tipo do Movimento] VARCHAR(10), [Numero do Lancamento] SMALLINT NOT NULL, [Codigo do Cartao] SMALLINT, [Data do Vencimento] DATETIME, Valor MONEY, [Numero do Cartao] SMALLINT, Nome VARCHAR(50), [Data da Baixa] DATETIME, [Taxa Administrativa] MONEY, [Valor Administrativo] MONEY, [Numero do Movimento do Caixa] INTEGER, [Numero do Movimento do Caixa Baixa] INTEGER, [Numero da Ilha] SMALLINT, Autorizacao VARCHAR(20), NSU VARCHAR(20), PRIMARY KEY (Empresa, [Data de Emissao], Periodo, [Numero do Lancamento]));
CREATE TABLE MovimentoCartaFrete (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo SMALLINT NOT NULL, [Tipo do Movimento] SMALLINT NOT NULL, Numero INTEGER NOT NULL, [Codigo do Cliente] INTEGER, Nome VARCHAR(50), Veiculo VARCHAR(20), [Valor da Carta] MONEY, [Valor do Abastecimento] MONEY, [Troco em Dinheiro Pista] MONEY, [Troco em Dinheiro Escritorio] MONEY, [Troco em Cheque] MONEY, [Numero da Conta do Cheque] VARCHAR(20), [Numero do Movimento do Caixa Inicial] INTEGER, [Numero do Movimento do Caixa Final] INTEGER, PRIMARY KEY (Empresa, Data, Periodo, [Tipo do Movimento], Numero));
-- (end of cheques, cards and freight letters)

-- == Finance: accounts, bank accounts, entries, balances, payables, forecasts ==
-- (end of finance)

-- == Fuel vouchers, delivery notes, invoices (NF and NFe) and messages ==
-- (end of vouchers, notes, invoices and messages)

-- == Connection, settings and system tables ==
-- (end of connection, settings and system tables)
