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
-- cCombustivel
CREATE TABLE Combustivel (Empresa SMALLINT NOT NULL, Codigo VARCHAR(2) NOT NULL, Nome VARCHAR(50), [Quantidade em Estoque] MONEY, [Capacidade de Armazenamento] MONEY, [Preco Medio] MONEY, Ordem SMALLINT, PRIMARY KEY (Empresa, Codigo));
-- cBicoAutomacao
CREATE TABLE BicoAutomacao ([Codigo do Bico] SMALLINT NOT NULL PRIMARY KEY, [Codigo da Automacao] VARCHAR(20));
-- cCapacidadeTanque
CREATE TABLE Capacidade_Tanque ([Capacidade de Armazenamento] MONEY NOT NULL PRIMARY KEY);
-- cConvMedicaoComb
CREATE TABLE Conversao_Medicao_Combustivel (Empresa SMALLINT NOT NULL, Medida SMALLINT NOT NULL, [Medicao Tanque 10] MONEY, [Medicao Tanque 15] MONEY, [Medicao Tanque 20] MONEY, [Medicao Tanque 30] MONEY, PRIMARY KEY (Empresa, Medida));
-- cPrecoCustoCombustivel
CREATE TABLE Preco_Custo_Combustivel (Empresa SMALLINT NOT NULL, [Tipo de Combustivel] VARCHAR(2) NOT NULL, Data DATETIME NOT NULL, Ordem SMALLINT NOT NULL, [Quantidade Inicial] MONEY, [Valor Inicial] MONEY, [Quantidade de Entrada] MONEY, [Valor de Entrada] MONEY, [Quantidade da Venda] MONEY, [Valor da Venda] MONEY, [Quantidade no Preco Anterior] MONEY, PRIMARY KEY (Empresa, [Tipo de Combustivel], Data, Ordem));
-- cMovimentoAbastecimento
CREATE TABLE Movimento_Abastecimento (Empresa SMALLINT NOT NULL, Bico SMALLINT NOT NULL, Data DATETIME NOT NULL, Hora DATETIME NOT NULL, [Tempo de Abastecimento] VARCHAR(10), [Codigo do Produto] SMALLINT, [Valor Unitario] MONEY, Quantidade MONEY, [Valor Total] MONEY, Acerto BIT, [Numero do Cupom] INTEGER, [Codigo da ECF] SMALLINT, [Numero do Abastecimento] VARCHAR(20), Encerrante MONEY, [String da Automacao] VARCHAR(255), [Documento Gerado] VARCHAR(20), [Complemento Documento Gerado] VARCHAR(50), [Valor do Desconto] MONEY, [Encerrante Inicial] MONEY, [Tipo de Combustivel] VARCHAR(2), [Codigo do Funcionario] SMALLINT, Periodo SMALLINT, PRIMARY KEY (Empresa, Bico, Data, Hora));
-- cBaixaAbastecimento
CREATE TABLE BaixaAbastecimento (Empresa SMALLINT NOT NULL, Bico SMALLINT NOT NULL, Data DATETIME NOT NULL, Hora DATETIME NOT NULL, [Tempo de Abastecimento] VARCHAR(10), [Codigo do Produto] SMALLINT, [Valor Unitario] MONEY, Quantidade MONEY, [Valor Total] MONEY, [Numero do Abastecimento] VARCHAR(20), Encerrante VARCHAR(20), [String da Automacao] VARCHAR(255), [Codigo da ECF] SMALLINT, [Numero do Cupom] INTEGER, [Data da Baixa] DATETIME, [Hora da Baixa] DATETIME, [Documento Gerado] VARCHAR(20), [Complemento Documento Gerado] VARCHAR(50), [Valor do Desconto] MONEY, Acerto BIT, [Encerrante Inicial] MONEY, [Tipo de Combustivel] VARCHAR(2), [Codigo do Funcionario] SMALLINT, Periodo SMALLINT, PRIMARY KEY (Empresa, Bico, Data, Hora));
-- cBomba
CREATE TABLE Bomba (Empresa SMALLINT NOT NULL, Codigo SMALLINT NOT NULL, [Tipo de Combustivel] VARCHAR(2), [Preco de Custo] MONEY, [Preco de Venda] MONEY, [Numero do Tanque] VARCHAR(10), [Numero da Ilha] SMALLINT, [Tipo de Preco] VARCHAR(10), [Codigo do Produto] INTEGER, [Numero de Serie] VARCHAR(30), [Codigo Fisico da Bomba] SMALLINT, [Codigo Fisico do Bico] SMALLINT, [Lado Fisico do Bico] SMALLINT, [Ponto de Atendimento da Bomba] SMALLINT, [Lado Fisico do PA] SMALLINT, PRIMARY KEY (Empresa, Codigo));
-- cBombaFisica (its look-ups by product, fuel and price type filter on the last three columns)
CREATE TABLE BombaFisica (Empresa SMALLINT NOT NULL, Codigo SMALLINT NOT NULL, Fabricante VARCHAR(50), Modelo VARCHAR(50), [Numero de Serie] VARCHAR(30), [Leitura Digital] BIT, [Quantidade de Digito da Leitura] SMALLINT, [Numero do Lacre] VARCHAR(30), [Data de Aplicacao do Lacre] DATETIME, [Tipo de Combustivel] VARCHAR(2), [Tipo de Preco] VARCHAR(10), [Codigo do Produto] INTEGER, PRIMARY KEY (Empresa, Codigo));
-- cTanqueCombustivel
CREATE TABLE Tanque_Combustivel (Empresa SMALLINT NOT NULL, [Numero do Tanque] SMALLINT NOT NULL, [Tipo de Combustivel] VARCHAR(2), [Capacidade de Armazenamento] INTEGER, PRIMARY KEY (Empresa, [Numero do Tanque]));
-- cMedicaoCombustivel (NomeTabela)
CREATE TABLE MedicaoCombustivel (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Numero do Tanque] SMALLINT NOT NULL, [Tipo de Combustivel] VARCHAR(2), Quantidade MONEY, [Observacao 1] VARCHAR(50), [Observacao 2] VARCHAR(50), [Observacao 3] VARCHAR(50), [Desconto Dia Anterior] MONEY, [Medida da Regua] MONEY, PRIMARY KEY (Empresa, Data, [Numero do Tanque]));
-- cEntradaCombustivel (NomeTabela; keyed by Ordem, formerly by Item, so no primary key)
CREATE TABLE Entrada_Combustivel (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Tipo de Combustivel] VARCHAR(2) NOT NULL, [Numero da Nota] VARCHAR(10) NOT NULL, [Valor do Litro] MONEY, Quantidade MONEY, [Valor da Entrada] MONEY, [Codigo do Fornecedor] SMALLINT, [Tipo de Transporte] SMALLINT, Item SMALLINT, Modelo VARCHAR(2), Serie VARCHAR(3), [Chave de Acesso] VARCHAR(44), [Numero do Tanque] SMALLINT, [Forma de Pagamento] VARCHAR(10), [Valor do Frete] MONEY, Ordem SMALLINT, CST VARCHAR(3), CFOP VARCHAR(4), [Codigo do Produto] SMALLINT, [Data da Emissao] DATETIME);
-- cLivroLMC
CREATE TABLE LivroLMC (Empresa SMALLINT NOT NULL, [Tipo de Combustivel] VARCHAR(2) NOT NULL, [Tipo de Livro] VARCHAR(10) NOT NULL, [Data Inicial] DATETIME NOT NULL, [Data Final] DATETIME, [Pagina Inicial] SMALLINT, [Pagina Final] SMALLINT, [Numero do Livro] VARCHAR(10), Concluido BIT, PRIMARY KEY (Empresa, [Tipo de Combustivel], [Tipo de Livro], [Data Inicial]));
-- cMovimentoAfericao (NomeTabela: Movimento_Afericao, or Movimento_Afericao_LMC in LMC mode)
CREATE TABLE Movimento_Afericao (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo SMALLINT NOT NULL, [Codigo da Bomba] SMALLINT NOT NULL, Quantidade MONEY, [Preco de Custo] MONEY, [Preco de Venda] MONEY, [Valor Total] MONEY, [Tipo de Combustivel] VARCHAR(2), Transferencia BIT NOT NULL, [Numero do Movimento do Caixa Credito] INTEGER, [Numero do Movimento do Caixa Debito] INTEGER, PRIMARY KEY (Empresa, Data, Periodo, [Codigo da Bomba], Transferencia));
CREATE TABLE Movimento_Afericao_LMC (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo SMALLINT NOT NULL, [Codigo da Bomba] SMALLINT NOT NULL, Quantidade MONEY, [Preco de Custo] MONEY, [Preco de Venda] MONEY, [Valor Total] MONEY, [Tipo de Combustivel] VARCHAR(2), Transferencia BIT NOT NULL, [Numero do Movimento do Caixa Credito] INTEGER, [Numero do Movimento do Caixa Debito] INTEGER, PRIMARY KEY (Empresa, Data, Periodo, [Codigo da Bomba], Transferencia));
-- cMovimentoJustificativa
CREATE TABLE MovimentoJustificativa (Numero INTEGER NOT NULL PRIMARY KEY, Data DATETIME, Hora DATETIME, Operacao VARCHAR(50), [Codigo do Usuario] SMALLINT, [Nome Interno do Programa] VARCHAR(50), Computador VARCHAR(50), Justificativa VARCHAR(255), [Codigo do Funcionario] SMALLINT, [Dados Interno] VARCHAR(255));
-- cSolicitacaoFuncaoAutomacao
CREATE TABLE SolicitacaoFuncaoAutomacao (NSU INTEGER NOT NULL PRIMARY KEY, [Numero de Controle de Solicitacao] INTEGER, [Data da Solicitacao] DATETIME, [Hora da Solicitacao] DATETIME, [Tipo de Operacao] VARCHAR(20), [Codigo da Empresa] INTEGER, [IP Computador AC] VARCHAR(20), [IP Internet AC] VARCHAR(20), [Seguranca do Estabelecimento] VARCHAR(50), [Codigo do Usuario] INTEGER, [Versao AC] VARCHAR(20), [Versao Host] VARCHAR(20), Texto VARCHAR(255), [Hora da Analise] DATETIME, [Hora da Aprovacao] DATETIME, [Hora Cancelamento Host] DATETIME, [Hora da Confirmacao AC] DATETIME, [Hora do Cancelamento AC] DATETIME, Mensagem VARCHAR(255));
-- (end of fuel)

-- == Pump movements and the fiscal printer records ==
-- cMovimentoBomba (NomeTabela)
CREATE TABLE Movimento_Bomba (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Periodo SMALLINT NOT NULL, [Codigo da Bomba] SMALLINT NOT NULL, Abertura MONEY, Encerrante MONEY, [Quantidade da Saida] MONEY, [Preco de Custo] MONEY, [Preco de Venda] MONEY, [Tipo de Combustivel] VARCHAR(2), [Numero do Tanque] SMALLINT, [Numero da Ilha] SMALLINT, SubCaixa SMALLINT NOT NULL, PRIMARY KEY (Empresa, Data, Periodo, SubCaixa, [Codigo da Bomba]));
-- cAliquota
CREATE TABLE Aliquota ([Serie ECF] VARCHAR(20) NOT NULL, Codigo SMALLINT NOT NULL, [Codigo Fiscal] VARCHAR(5), Nome VARCHAR(50), [Aliquota do Imposto] MONEY, PRIMARY KEY ([Serie ECF], Codigo));
-- cEcf
CREATE TABLE Ecf (Empresa SMALLINT NOT NULL, Codigo SMALLINT NOT NULL, [Numero de Serie] VARCHAR(20), Ilha SMALLINT, [IP do Pdv] VARCHAR(20), Modelo VARCHAR(30), PRIMARY KEY (Empresa, Codigo));
-- cAcertoVendaECF
CREATE TABLE AcertoVendaECF (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Tipo de Combustivel] VARCHAR(2) NOT NULL, Operacao VARCHAR(10), [Preco de Venda] MONEY, Quantidade MONEY, [Valor Total] MONEY, Observacao VARCHAR(100), PRIMARY KEY (Empresa, Data, [Tipo de Combustivel]));
-- cMovimentoCupomFiscal
CREATE TABLE Movimento_Cupom_Fiscal (Empresa SMALLINT NOT NULL, [Numero do Cupom] INTEGER NOT NULL, Data DATETIME NOT NULL, [Data do Cupom] DATETIME, Ordem SMALLINT NOT NULL, Hora DATETIME, Periodo VARCHAR(2), [Tipo do Movimento] VARCHAR(10), [Codigo do Cliente] INTEGER, [Codigo do Conveniado] INTEGER, [Codigo do Produto] INTEGER, [Valor Unitario] MONEY, Quantidade MONEY, [Valor Total] MONEY, [Forma de Pagamento] SMALLINT, [Valor Recebido] MONEY, [Numero do Cheque] VARCHAR(20), Telefone VARCHAR(20), [Cupom Cancelado] BIT, [Item Cancelado] BIT, Operador SMALLINT, [Codigo da Aliquota] SMALLINT, [Valor do Desconto] MONEY, Nome VARCHAR(50), [CPF CNPJ] VARCHAR(20), [Tipo de Combustivel] VARCHAR(2), [Codigo da Ecf] SMALLINT NOT NULL, [Codigo do Grupo] SMALLINT, [Tipo do SubEstoque] SMALLINT, [Valor Desconto Embutido] MONEY, PRIMARY KEY (Empresa, [Codigo da Ecf], [Numero do Cupom], Data, Ordem));
-- cMovimentoCupomFiscalItem
CREATE TABLE Movimento_Cupom_Fiscal_Item (Empresa SMALLINT NOT NULL, [Numero do Cupom] INTEGER NOT NULL, Data DATETIME NOT NULL, Ordem SMALLINT NOT NULL, [Codigo do Produto] INTEGER, [Valor Unitario] MONEY, Quantidade MONEY, [Valor Total] MONEY, [Item Cancelado] BIT, [Valor do Desconto] MONEY, [Valor do Acrescimo] MONEY, [Desconto Embutido] BIT, Periodo SMALLINT, [Tipo de Combustivel] VARCHAR(2), [Codigo da Ecf] SMALLINT NOT NULL, [Codigo da Aliquota] SMALLINT, [Codigo do Grupo] SMALLINT, PRIMARY KEY (Empresa, [Codigo da Ecf], Data, [Numero do Cupom], Ordem));
-- cMovimentoMapaResumo
CREATE TABLE Mapa_Resumo (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Numero INTEGER NOT NULL, [ECF Numero] SMALLINT, [Contagem de Operacao Inicial] INTEGER, [Contagem de Operacao Final] INTEGER, [Totalizador Geral Final] MONEY, [Totalizador Geral Inicial] MONEY, [Cancelamento de Item] MONEY, [Valor Contabil] MONEY, Isentas MONEY, [Substituicao Tributaria] MONEY, [ICMS 17] MONEY, [Contador de Reducoes Z] INTEGER, [Observacao 1] VARCHAR(50), [Observacao 2] VARCHAR(50), [ICMS 12] MONEY, [Contagem de Reinicio de Operacao] INTEGER, Desconto MONEY, Acrescimo MONEY, [Nao Incidencia] MONEY, PRIMARY KEY (Empresa, Data, Numero));
-- (end of pump movements and fiscal printer)

-- == Products and stock ==
-- (end of products and stock)

-- == Cash desk: opening, movements, composition, shortages, receipts ==
-- cMovimentoCaixa (added for cMovimentoAfericao, which books its cash entries through it)
CREATE TABLE Movimento_Caixa (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Numero do Movimento] INTEGER NOT NULL, Valor MONEY, [Numero do Documento] VARCHAR(20), [Codigo do Historico] SMALLINT, Complemento VARCHAR(50), [Numero da Conta Debito] VARCHAR(10), [Numero da Conta Credito] VARCHAR(10), [Tipo do Movimento] SMALLINT, [Fluxo de Caixa] BIT, [Codigo do Usuario] SMALLINT, PRIMARY KEY (Empresa, Data, [Numero do Movimento]));
CREATE TABLE Saldo_Conta (Empresa SMALLINT NOT NULL, [Codigo da Conta] VARCHAR(10) NOT NULL, Data DATETIME NOT NULL, Saldo MONEY, PRIMARY KEY (Empresa, [Codigo da Conta], Data));
-- (end of cash desk)

-- == Cheques, credit cards and freight letters ==
-- (end of cheques, cards and freight letters)

-- == Finance: accounts, bank accounts, entries, balances, payables, forecasts ==
-- (end of finance)

-- == Fuel vouchers, delivery notes, invoices (NF and NFe) and messages ==
-- (end of vouchers, notes, invoices and messages)

-- == Connection, settings and system tables ==
-- (end of connection, settings and system tables)
