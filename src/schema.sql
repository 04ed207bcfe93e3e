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
CREATE TABLE Funcionario (Empresa SMALLINT NOT NULL, Codigo SMALLINT NOT NULL, Nome VARCHAR(50), PRIMARY KEY (Empresa, Codigo));
-- (end of customers, suppliers, staff and credit)

-- == Fuel: pumps, nozzles, tanks, measurements, deliveries, LMC book, automation ==
-- (end of fuel)

-- == Pump movements and the fiscal printer records ==
-- (end of pump movements and fiscal printer)

-- == Products and stock ==
-- (end of products and stock)

-- == Cash desk: opening, movements, composition, shortages, receipts ==
CREATE TABLE AberturaCaixa (Empresa SMALLINT NOT NULL, [Data da Abertura] DATETIME NOT NULL, [Tipo de Caixa] VARCHAR(20) NOT NULL, Periodo SMALLINT NOT NULL, [Numero da Ilha] SMALLINT NOT NULL, [Codigo do Funcionario] SMALLINT NOT NULL, [Hora da Abertura] DATETIME, [Data do Fechamento] DATETIME, [Hora do Fechamento] DATETIME, [Tipo do Movimento] SMALLINT NOT NULL, [Fechado pelo Nivel] SMALLINT, [Recebido Pelo Financeiro] BIT, [Data da Conferencia] DATETIME, [Conferido pelo Nivel] SMALLINT, PRIMARY KEY (Empresa, [Data da Abertura], [Tipo de Caixa], Periodo, [Numero da Ilha], [Codigo do Funcionario], [Tipo do Movimento]));
CREATE TABLE SuprimentoCaixa (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo SMALLINT NOT NULL, [Numero da Ilha] SMALLINT NOT NULL, [Codigo da Composicao] SMALLINT NOT NULL, Valor MONEY, PRIMARY KEY (Empresa, Data, Periodo, [Numero da Ilha], [Codigo da Composicao]));
CREATE TABLE Movimento_Caixa (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Numero do Movimento] INTEGER NOT NULL, Valor MONEY, [Numero do Documento] VARCHAR(20), [Codigo do Historico] SMALLINT, Complemento VARCHAR(50), [Numero da Conta Debito] VARCHAR(21), [Numero da Conta Credito] VARCHAR(21), [Tipo do Movimento] SMALLINT, [Fluxo de Caixa] BIT, [Codigo do Usuario] SMALLINT, PRIMARY KEY (Empresa, Data, [Numero do Movimento]));
CREATE TABLE MovimentoCaixaPista (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Numero do Movimento] SMALLINT NOT NULL, Valor MONEY, [Numero do Documento] VARCHAR(8), [Codigo do Historico] SMALLINT, Complemento VARCHAR(50), [Numero da Conta Debito] VARCHAR(21), [Numero da Conta Credito] VARCHAR(21), [Tipo do Movimento] SMALLINT, [Codigo do Usuario] SMALLINT, Periodo SMALLINT, [Numero da Ilha] SMALLINT, [Dados Interno] VARCHAR(200), [Codigo do Lancamento Padrao] SMALLINT, [Data da Digitacao] DATETIME, [Hora da Digitacao] DATETIME, [Data da Alteracao] DATETIME, [Hora da Alteracao] DATETIME, PRIMARY KEY (Empresa, Data, [Numero do Movimento]));
CREATE TABLE Composicao_Caixa (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50), Ordem SMALLINT, Configuracao VARCHAR(50), Ativo BIT);
CREATE TABLE GrupoTipoMovimentoCaixa ([Tipo do Movimento] SMALLINT NOT NULL, [Codigo do Grupo] SMALLINT NOT NULL, PRIMARY KEY ([Tipo do Movimento], [Codigo do Grupo]));
CREATE TABLE BaixaFaltaCaixa (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo VARCHAR(2) NOT NULL, [Codigo do Funcionario] SMALLINT NOT NULL, Valor MONEY, Observacao VARCHAR(100), [Numero do Movimento do Caixa] INTEGER, [Tipo de Movimento] VARCHAR(10) NOT NULL, [Vale da Pista] BIT, [Numero do Registro da Baixa] INTEGER, [Numero da Ilha] SMALLINT, Ordem SMALLINT NOT NULL, [Data da Baixa] DATETIME, PRIMARY KEY (Empresa, [Codigo do Funcionario], Data, Periodo, [Tipo de Movimento], Ordem));
CREATE TABLE MovimentoObservacao (Empresa SMALLINT NOT NULL, [Tipo de Observacao] SMALLINT NOT NULL, [Codigo do Produto] INTEGER NOT NULL, Observacao VARCHAR(255), PRIMARY KEY (Empresa, [Tipo de Observacao], [Codigo do Produto]));
CREATE TABLE Movimento_Composicao_Caixa (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo SMALLINT NOT NULL, [Numero da Ilha] SMALLINT NOT NULL, [Tipo do Movimento] SMALLINT NOT NULL, [Codigo do Funcionario] SMALLINT, [Codigo da Composicao] SMALLINT NOT NULL, Valor MONEY, [Numero do Movimento do Caixa] INTEGER, PRIMARY KEY (Empresa, Data, [Numero da Ilha], Periodo, [Tipo do Movimento], [Codigo da Composicao]));
CREATE TABLE Movimento_Despesa_Caixa (Empresa SMALLINT NOT NULL, Registro INTEGER NOT NULL, [Data da Digitacao] DATETIME, [Data do Movimento] DATETIME, Periodo SMALLINT, [Numero da Ilha] SMALLINT, [Tipo do Movimento] SMALLINT, [Codigo do Fornecedor] SMALLINT, Valor MONEY, [Numero do Documento] VARCHAR(20), [Codigo da Conta] SMALLINT, Complemento VARCHAR(50), [Numero da Conta Contabil] VARCHAR(21), [Numero do Movimento do Caixa Credito] INTEGER, [Numero do Movimento do Caixa Debito] INTEGER, PRIMARY KEY (Empresa, Registro));
CREATE TABLE Movimento_Falta_Caixa (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo VARCHAR(2) NOT NULL, [Codigo do Funcionario] SMALLINT NOT NULL, Valor MONEY, Observacao VARCHAR(100), [Numero do Movimento do Caixa] INTEGER, [Tipo de Movimento] VARCHAR(10) NOT NULL, [Vale da Pista] BIT, [Numero do Registro da Baixa] INTEGER, [Numero da Ilha] SMALLINT, Ordem SMALLINT NOT NULL, PRIMARY KEY (Empresa, [Codigo do Funcionario], Data, Periodo, [Tipo de Movimento], Ordem));
CREATE TABLE Integracao_Caixa (Empresa SMALLINT NOT NULL, [Nome da Integracao] VARCHAR(30) NOT NULL, [Conta Debito] VARCHAR(21), [Conta Credito] VARCHAR(21), [Historico Padrao] SMALLINT, PRIMARY KEY (Empresa, [Nome da Integracao]));
CREATE TABLE ComposicaoRecebimento (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Numero SMALLINT NOT NULL, Sequencia SMALLINT NOT NULL, [Tipo do Documento] VARCHAR(20), [Codigo do Recebimento] SMALLINT, [Data Inicial] DATETIME, [Data Final] DATETIME, [Tipo de Data] VARCHAR(1), [Numero do Documento] VARCHAR(20), [Valor Recebido] MONEY, Quantidade MONEY, Observacao VARCHAR(100), [Numero do Movimento Financeiro] INTEGER, [Complemento do Registro] VARCHAR(50), Periodo SMALLINT, [Codigo do Cartao] SMALLINT, [Codigo do Cliente] INTEGER, PRIMARY KEY (Empresa, Data, Numero, Sequencia));
CREATE TABLE MovimentoRecebimento (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo SMALLINT NOT NULL, [Tipo do Recebimento] SMALLINT NOT NULL, [Numero do Movimento] SMALLINT NOT NULL, [Tipo de Data] VARCHAR(1), [Data Inicial] DATETIME, [Data Final] DATETIME, [Numero do Documento] VARCHAR(20), [Valor Recebido] MONEY, Observacao VARCHAR(100), [Numero do Movimento Financeiro] INTEGER, [Codigo do Cartao] SMALLINT, Quantidade MONEY, [Valor Bruto] MONEY, [Valor ADM] MONEY, [Valor Antecipacao] MONEY, [Codigo do Cliente] INTEGER, Juros MONEY, Desconto MONEY, PRIMARY KEY (Empresa, Data, Periodo, [Tipo do Recebimento], [Numero do Movimento]));
CREATE TABLE MovimentoCreditoAntecipado (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Codigo do Cliente] SMALLINT NOT NULL, [Numero do Documento] INTEGER NOT NULL, Valor MONEY, [Indexar ao Produto] INTEGER, [Quantidade Indexada] MONEY, [Quantidade de Documento Fracionado] SMALLINT, [Valor por Documento Fracionado] MONEY, [Numero Inicial do Documento Fracionado] INTEGER, [Numero Final do Documento Fracionado] INTEGER, Observacao VARCHAR(100), PRIMARY KEY (Empresa, Data, [Codigo do Cliente], [Numero do Documento]));
-- (end of cash desk)

-- == Cheques, credit cards and freight letters ==
-- (end of cheques, cards and freight letters)

-- == Finance: accounts, bank accounts, entries, balances, payables, forecasts ==
CREATE TABLE Saldo_Conta (Empresa SMALLINT NOT NULL, [Codigo da Conta] VARCHAR(21) NOT NULL, Data DATETIME NOT NULL, Saldo MONEY, PRIMARY KEY (Empresa, [Codigo da Conta], Data));
CREATE TABLE Contas_Pagar (Empresa SMALLINT NOT NULL, Registro INTEGER NOT NULL, PRIMARY KEY (Empresa, Registro));
CREATE TABLE Baixa_Pagar (Empresa SMALLINT NOT NULL, Registro INTEGER NOT NULL, PRIMARY KEY (Empresa, Registro));
-- (end of finance)

-- == Fuel vouchers, delivery notes, invoices (NF and NFe) and messages ==
-- (end of vouchers, notes, invoices and messages)

-- == Connection, settings and system tables ==
-- (end of connection, settings and system tables)
