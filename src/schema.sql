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
-- cPlanoConta
CREATE TABLE Plano_Conta (Empresa SMALLINT NOT NULL, Codigo VARCHAR(20) NOT NULL, Nome VARCHAR(60), [Codigo do Grupo] VARCHAR(20), [Tipo da Conta] VARCHAR(1), [Conta Reduzida] SMALLINT, PRIMARY KEY (Empresa, Codigo));
-- cContas
CREATE TABLE Contas (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
-- cContaBancaria
CREATE TABLE Conta_Bancaria (Empresa SMALLINT NOT NULL, Codigo VARCHAR(20) NOT NULL, Nome VARCHAR(50), Banco SMALLINT, Agencia VARCHAR(20), PRIMARY KEY (Empresa, Codigo));
-- cPortadorFinanceiro
CREATE TABLE PortadorFinanceiro (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50), Empresa SMALLINT, [Numero da Conta Contabil] VARCHAR(20), [Instituicao Financeira] BIT, [Codigo do Banco] SMALLINT, [Numero da Conta Bancaria] VARCHAR(20), [Codigo da Agencia] VARCHAR(20), [Nome da Agencia] VARCHAR(50), [Codigo do Cedente] VARCHAR(20));
-- cLancamentoPadrao
CREATE TABLE LancamentoPadrao (Empresa SMALLINT NOT NULL, Codigo SMALLINT NOT NULL, Nome VARCHAR(50), [Conta de Debito] VARCHAR(20), [Conta de Credito] VARCHAR(20), [Codigo do Programa] SMALLINT, [Informa Numero do Documento] BIT, [Informa Complemento] BIT, [Nome do Plano Debito] BIT, [Nome do Plano Credito] BIT, PRIMARY KEY (Empresa, Codigo));
-- cLancamentoFinanceiro
CREATE TABLE LancamentoFinanceiro (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50), [Conta de Debito] VARCHAR(20), [Conta de Credito] VARCHAR(20), [Codigo do Programa] SMALLINT, [Informa Numero do Documento] BIT, [Informa Complemento] BIT, [Nome do Plano Debito] BIT, [Nome do Plano Credito] BIT, [Historico Padrao] SMALLINT);
-- cMovimentoFinanceiro
CREATE TABLE MovimentoFinanceiro (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Numero do Movimento] SMALLINT NOT NULL, Valor MONEY, [Numero do Documento] VARCHAR(20), [Codigo do Historico] SMALLINT, Complemento VARCHAR(100), [Numero da Conta Debito] VARCHAR(20), [Numero da Conta Credito] VARCHAR(20), [Codigo do Portador] SMALLINT, [Codigo do Usuario] SMALLINT, Periodo SMALLINT, [Dados Interno] VARCHAR(100), [Codigo do Lancamento Financeiro] SMALLINT, [Data da Digitacao] DATETIME, [Hora da Digitacao] DATETIME, [Data da Alteracao] DATETIME, [Hora da Alteracao] DATETIME, PRIMARY KEY (Empresa, Data, [Numero do Movimento]));
-- cSaldoFinanceiro (written by cMovimentoFinanceiro through it)
CREATE TABLE SaldoFinanceiro (Empresa SMALLINT NOT NULL, [Codigo da Conta] VARCHAR(20) NOT NULL, [Codigo do Tipo de Movimento] SMALLINT NOT NULL, Data DATETIME NOT NULL, Saldo MONEY, PRIMARY KEY (Empresa, [Codigo da Conta], [Codigo do Tipo de Movimento], Data));
-- cMovimentoBancario
CREATE TABLE MovimentoBancario (Empresa SMALLINT NOT NULL, [Codigo do Portador] SMALLINT NOT NULL, Data DATETIME NOT NULL, [Numero do Movimento] INTEGER NOT NULL, Valor MONEY, [Debito ou Credito] VARCHAR(1), [Numero do Documento] VARCHAR(20), [Codigo do Historico] SMALLINT, Complemento VARCHAR(100), [Codigo do Portador de Origem] SMALLINT, [Numero Movimento Financeiro] INTEGER, PRIMARY KEY (Empresa, [Codigo do Portador], Data, [Numero do Movimento]));
-- cMovimentoBancario (portador code) and cMovimentoCaixa (account number): daily running balances
CREATE TABLE Saldo_Conta (Empresa SMALLINT NOT NULL, [Codigo da Conta] VARCHAR(20) NOT NULL, Data DATETIME NOT NULL, Saldo MONEY, PRIMARY KEY (Empresa, [Codigo da Conta], Data));
-- cMovimentoContaPagar (also read by cMovimentoDespesaCaixa)
CREATE TABLE Contas_Pagar (empresa SMALLINT NOT NULL, registro INTEGER NOT NULL, codigo_fornecedor SMALLINT, nome_fornecedor VARCHAR(50), data_emissao DATETIME, data_vencimento DATETIME, valor MONEY, numero_documento VARCHAR(20), local_cobranca SMALLINT, codigo_conta SMALLINT, complemento VARCHAR(100), [Data da Digitacao] DATETIME, PRIMARY KEY (empresa, registro));
-- cBaixaPagar (read by cMovimentoContaPagar and cMovimentoDespesaCaixa)
CREATE TABLE Baixa_Pagar (Empresa SMALLINT NOT NULL, Registro INTEGER NOT NULL, Codigo_Fornecedor SMALLINT, Nome_Fornecedor VARCHAR(50), Data_Emissao DATETIME, Data_Vencimento DATETIME, Valor MONEY, Numero_Documento VARCHAR(20), Local_Cobranca SMALLINT, Codigo_Conta SMALLINT, Complemento VARCHAR(100), [Data da Digitacao] DATETIME, Data_Pagamento DATETIME, Valor_Pagamento MONEY, [Numero do Movimento do Caixa] INTEGER, [Numero do Movimento do Caixa Baixa] INTEGER, [Tipo de Baixa] SMALLINT, PRIMARY KEY (Empresa, Registro));
-- cPrevisaoVendaPrazo: several rows a company, fuel and day, told apart by Hora (the clock's second)
CREATE TABLE Previsao_Venda_Prazo (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Tipo de Combustivel] VARCHAR(10) NOT NULL, [Previsao de Venda a Prazo] MONEY, [Media de Venda Diaria a Prazo] MONEY, [Total da Venda] MONEY, [Quantidade de Venda a Prazo] MONEY, Saldo MONEY, Hora DATETIME);
-- (end of finance)

-- == Fuel vouchers, delivery notes, invoices (NF and NFe) and messages ==
-- (end of vouchers, notes, invoices and messages)

-- == Connection, settings and system tables ==
-- (end of connection, settings and system tables)
