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
-- cTipoSubEstoque (cProduto reads its highest Codigo)
CREATE TABLE TipoSubEstoque (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
-- (end of simple registers)

-- == Customers, suppliers, staff and credit ==
-- (end of customers, suppliers, staff and credit)

-- == Fuel: pumps, nozzles, tanks, measurements, deliveries, LMC book, automation ==
-- (end of fuel)

-- == Pump movements and the fiscal printer records ==
-- (end of pump movements and fiscal printer)

-- == Products and stock ==
-- cProduto (Estoque and SubEstoque rows are created per company and sub-stock type; cEstoque and
-- cProdutoUnidadeEntrada write Estoque too, the latter without [Quantidade Temporaria])
CREATE TABLE Produto ([Codigo do Grupo] SMALLINT, Codigo INTEGER NOT NULL PRIMARY KEY, Nome VARCHAR(50), Unidade VARCHAR(10),
  [Preco de Venda] MONEY, [Preco de Custo Anterior] MONEY, [Preco de Custo] MONEY, [Margem de Lucro Desejada] MONEY,
  [Preco de Custo Medio] MONEY, [Estoque Minimo] MONEY, [Estoque Maximo] MONEY, [Estoque Fisico] MONEY,
  [Data da Ultima Compra] DATETIME, [Data do Acerto] DATETIME, Comissao BIT, Inativo BIT, [Codigo da Aliquota] SMALLINT,
  [Codigo do SubGrupo] SMALLINT, [Codigo de Barra] VARCHAR(20), [Exclusivo Posto] BIT, [Exclusivo Loja] BIT,
  [Tipo de Combustivel] VARCHAR(20), [Desconto Especial] MONEY, [Percentual da Comissao] MONEY, [Imprime Cupom Fiscal] BIT,
  [Comissao Em Percentual] BIT, [CST ICMS] SMALLINT, [CST IPI] SMALLINT, [CST COFINS] SMALLINT, [CST PIS] SMALLINT,
  [Codigo NCM] VARCHAR(10), [Tipo de Produto] SMALLINT, [Codigo do Servico] SMALLINT, [Data da Alteracao] DATETIME,
  [Codigo ANP] VARCHAR(15), CEST VARCHAR(10));
CREATE TABLE Estoque (Empresa SMALLINT NOT NULL, [Grupo do Produto] SMALLINT, [Codigo do Produto2] INTEGER NOT NULL,
  Quantidade MONEY, [Preco de Venda] MONEY, [Quantidade Temporaria] MONEY DEFAULT 0, PRIMARY KEY (Empresa, [Codigo do Produto2]));
CREATE TABLE SubEstoque (Empresa SMALLINT NOT NULL, [Codigo do Produto] INTEGER NOT NULL, [Codigo do Tipo do SubEstoque] SMALLINT NOT NULL,
  Quantidade MONEY, PRIMARY KEY (Empresa, [Codigo do Produto], [Codigo do Tipo do SubEstoque]));
-- cEstoquePadrao
CREATE TABLE EstoquePadrao (Empresa SMALLINT NOT NULL, [Codigo do Produto] INTEGER NOT NULL, [Codigo do Tipo do SubEstoque] SMALLINT NOT NULL,
  Quantidade MONEY, Observacao VARCHAR(100), PRIMARY KEY (Empresa, [Codigo do Produto], [Codigo do Tipo do SubEstoque]));
-- cProdutoUnidadeEntrada
CREATE TABLE ProdutoUnidadeEntrada (Empresa SMALLINT NOT NULL, [Codigo do Produto] INTEGER NOT NULL, [Codigo de Barra Entrada] INTEGER,
  [Quantidade Entrada] MONEY, [Quantidade Saida] MONEY, PRIMARY KEY (Empresa, [Codigo do Produto]));
-- cTicketCarDePara, cTicketCarProduto
CREATE TABLE TicketCarDePara ([Codigo AC] INTEGER NOT NULL PRIMARY KEY, [Codigo TCS] INTEGER);
CREATE TABLE TicketCarProduto (Codigo INTEGER NOT NULL PRIMARY KEY, Nome VARCHAR(50), [Codigo do Grupo] SMALLINT, [Nome do Grupo] VARCHAR(50));
-- cEntradaProdutoCabecalho
CREATE TABLE EntradaProdutoCabecalho (Empresa SMALLINT NOT NULL, [Data da Entrada] DATETIME NOT NULL, [Numero do Documento] VARCHAR(20) NOT NULL,
  [Codigo do Fornecedor] SMALLINT, [Tipo da Entrada] VARCHAR(2), SubEstoque SMALLINT, [Total do Produto] MONEY, Desconto MONEY,
  Substituicao MONEY, Outros MONEY, [Total da Nota] MONEY, [Data da Digitacao] DATETIME, [Codigo do Usuario] SMALLINT,
  Observacao VARCHAR(255), CFOP VARCHAR(5), Modelo VARCHAR(2), Serie VARCHAR(3), [Chave de Acesso NFe] VARCHAR(44),
  [Forma de Pagamento] VARCHAR(20), [Tipo do Frete] VARCHAR(20), [Valor do Frete] MONEY, [Valor BC ICMS] MONEY, [Aliquota ICMS] MONEY,
  [Valor ICMS] MONEY, [Valor BC ICMS ST] MONEY, [Valor ICMS ST] MONEY, [Incide Pis Cofins] BIT,
  PRIMARY KEY (Empresa, [Data da Entrada], [Numero do Documento]));
-- cEntradaProduto
CREATE TABLE Entrada_Produto (Empresa SMALLINT NOT NULL, [Data da Entrada] DATETIME NOT NULL, [Codigo do Produto] INTEGER NOT NULL,
  [Numero do Documento] VARCHAR(20) NOT NULL, [Tipo da Entrada] VARCHAR(2), [Preco de Custo] MONEY, Quantidade MONEY, [Total do Custo] MONEY,
  [Codigo do Fornecedor] SMALLINT, [Data da Digitacao] DATETIME, Observacao VARCHAR(255), [Codigo do Usuario] SMALLINT,
  [Custo Unitario Bruto] MONEY, SubEstoque SMALLINT, CFOP VARCHAR(5), Modelo VARCHAR(2), Serie VARCHAR(3), Ordem SMALLINT,
  PRIMARY KEY (Empresa, [Data da Entrada], [Codigo do Produto], [Numero do Documento]));
-- cTransferenciaInternaEstoque
CREATE TABLE TransferenciaInternaEstoque (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo SMALLINT NOT NULL,
  [Numero da Ilha] SMALLINT NOT NULL, [Codigo do SubEstoque de Entrada] SMALLINT NOT NULL, [Codigo do Produto] INTEGER NOT NULL,
  [Codigo do Funcionario] SMALLINT NOT NULL, [Codigo do SubEstoque de Saida] SMALLINT, Quantidade MONEY, Transferido BIT,
  PRIMARY KEY (Empresa, Data, Periodo, [Numero da Ilha], [Codigo do SubEstoque de Entrada], [Codigo do Produto], [Codigo do Funcionario]));
-- cMovimentoLocalizacaoProduto
CREATE TABLE MovimentoLocalizacaoProduto (Empresa SMALLINT NOT NULL, [Codigo da Localizacao] SMALLINT NOT NULL, [Codigo do Produto] INTEGER NOT NULL,
  PRIMARY KEY (Empresa, [Codigo da Localizacao], [Codigo do Produto]));
-- cOrdemCompra
CREATE TABLE OrdemCompra (Empresa SMALLINT NOT NULL, Numero INTEGER NOT NULL, Data DATETIME, [Codigo do Fornecedor] SMALLINT,
  [Nome do Fornecedor] VARCHAR(50), [Codigo do Produto] INTEGER, [Nome do Produto] VARCHAR(50), Unidade VARCHAR(10), Quantidade MONEY,
  [Valor da Compra] MONEY, [Valor Unitario] MONEY, [Numero Nota] VARCHAR(20), Embalagem VARCHAR(20), [Valor do Frete Unitario] MONEY,
  [Valor do Frete Total] MONEY, Comprador VARCHAR(50), Observacao VARCHAR(255), [Valor do Cheque] MONEY, [Numero do Cheque] VARCHAR(20),
  [Banco do Cheque] SMALLINT, [Agencia do Cheque] VARCHAR(10), [Conta do Cheque] VARCHAR(20), [Valor em Dinheiro] MONEY,
  [Valor da Duplicata] MONEY, [Numero da Duplicata] VARCHAR(20), [Data do Vencimento 1] DATETIME, [Data do Vencimento 2] DATETIME,
  [Data do Vencimento 3] DATETIME, [Data do Vencimento 4] DATETIME, [Data do Vencimento 5] DATETIME, [Data do Vencimento 6] DATETIME,
  [Dias de Atrazo] SMALLINT, Juros MONEY, Taxas MONEY, [Observacao Liberacao Pagamento] VARCHAR(255), PRIMARY KEY (Empresa, Numero));
-- cMovimentoLubrificante
CREATE TABLE Movimento_Lubrificante (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo VARCHAR(2) NOT NULL,
  [Codigo do Funcionario] SMALLINT NOT NULL, [Codigo do Produto2] INTEGER NOT NULL, Quantidade MONEY, [Valor Custo] MONEY,
  [Valor Venda] MONEY, [Valor Total] MONEY, [Ordem da Digitacao] SMALLINT, [Numero da Ilha] SMALLINT NOT NULL,
  [Codigo do Tipo do SubEstoque] SMALLINT NOT NULL, [Tipo do Movimento] SMALLINT NOT NULL,
  PRIMARY KEY (Empresa, Data, Periodo, [Numero da Ilha], [Tipo do Movimento], [Codigo do Tipo do SubEstoque], [Codigo do Produto2], [Codigo do Funcionario]));
-- cMovimentoVendaConveniencia
CREATE TABLE Movimento_Venda_Conveniencia (Empresa SMALLINT NOT NULL, [Numero do Cupom] INTEGER NOT NULL, Data DATETIME NOT NULL,
  [Data do Cupom] DATETIME, Ordem SMALLINT NOT NULL, Hora DATETIME, Periodo VARCHAR(2), [Tipo do Movimento] VARCHAR(2),
  [Codigo do Produto] INTEGER, [Valor Unitario] MONEY, Quantidade MONEY, [Valor Total] MONEY, [Forma de Pagamento] SMALLINT,
  [Valor Recebido] MONEY, [Cupom Cancelado] BIT, [Item Cancelado] BIT, Operador SMALLINT, [Codigo da Aliquota] SMALLINT,
  [Valor do Desconto] MONEY, [Numero da Justificativa] INTEGER, [Codigo do Cliente] INTEGER, [Codigo do Grupo] SMALLINT,
  [Origem da Venda] VARCHAR(10) NOT NULL, Ilha SMALLINT NOT NULL, [Preco de Custo] MONEY,
  PRIMARY KEY (Empresa, [Numero do Cupom], Data, Ilha, [Origem da Venda], Ordem));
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
-- Companies (cProduto reads the highest Codigo to create one stock row per company)
CREATE TABLE Empresas (Codigo SMALLINT NOT NULL PRIMARY KEY);
-- (end of connection, settings and system tables)
