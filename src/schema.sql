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
-- cMovValeAbastecimentoEmitido (cMovValeAbastecimentoRecebido writes it back in IncluirEmitido)
CREATE TABLE Movimento_Vale_Abastecimento_Emitido (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Tipo de Movimento] SMALLINT, Periodo SMALLINT, Numero INTEGER NOT NULL,
  Valor MONEY, [Codigo do Funcionario] INTEGER, [Numero do Movimento do Caixa] INTEGER, [Numero da Ilha] SMALLINT, [Nominal a] VARCHAR(50),
  [Tipo do Documento de Origem] SMALLINT, [Numero do Documento de Origem] VARCHAR(20), [Nome do Emitente da Origem] VARCHAR(50), [Valor do Documento de Origem] MONEY,
  [Veiculo da Origem] VARCHAR(30), [Placa da Origem] VARCHAR(10), [Nome do Motorista da Origem] VARCHAR(50), PRIMARY KEY (Empresa, Numero, Data));
-- cMovValeAbastecimentoRecebido
CREATE TABLE Movimento_Vale_Abastecimento_Recebido (Empresa SMALLINT NOT NULL, Data DATETIME, [Tipo de Movimento] SMALLINT, Periodo SMALLINT, Numero INTEGER NOT NULL,
  Valor MONEY, [Codigo do Funcionario] INTEGER, [Data do Recebimento] DATETIME NOT NULL, [Tipo de Movimento do Recebimento] SMALLINT, [Periodo do Recebimento] SMALLINT,
  [Numero do Movimento do Caixa] INTEGER, [Numero do Movimento do Caixa Recebido] INTEGER, [Numero da Ilha] SMALLINT, [Numero da Ilha do Recebimento] SMALLINT,
  [Tipo do Documento de Origem] SMALLINT, [Numero do Documento de Origem] VARCHAR(20), [Nome do Emitente da Origem] VARCHAR(50), [Valor do Documento de Origem] MONEY,
  [Veiculo da Origem] VARCHAR(30), [Placa da Origem] VARCHAR(10), [Nome do Motorista da Origem] VARCHAR(50), [Nominal a] VARCHAR(50),
  PRIMARY KEY (Empresa, Numero, [Data do Recebimento]));
-- cMovimentoNotaAbastecimento
CREATE TABLE Movimento_Nota_Abastecimento (Empresa SMALLINT NOT NULL, [Codigo do Cliente] INTEGER NOT NULL, [Data do Abastecimento] DATETIME NOT NULL, [Numero da Nota] INTEGER NOT NULL,
  [Codigo do Produto2] INTEGER NOT NULL, Periodo VARCHAR(10) NOT NULL, Quantidade MONEY, [Valor Unitario] MONEY, [Valor Total] MONEY, [Codigo do Conveniado] INTEGER,
  [Tipo do Movimento] VARCHAR(10), [Placa Letra] VARCHAR(3), [Placa Numero] VARCHAR(4), Historico VARCHAR(100), [Numero do Cupom] INTEGER, [Valor Desconto Unitario] MONEY,
  [Numero do Movimento do Caixa] INTEGER, [Baixado Pela Duplicata] BIT, [Numero da Ilha] INTEGER, Origem VARCHAR(20), [Data da Conferencia] DATETIME, Ordem SMALLINT NOT NULL, KM MONEY,
  PRIMARY KEY (Empresa, [Codigo do Cliente], [Data do Abastecimento], [Numero da Nota], Ordem, [Codigo do Produto2], Periodo));
-- cBaixaNotaAbastecimento
CREATE TABLE Baixa_Nota_Abastecimento ([Codigo do Cliente] INTEGER NOT NULL, [Data do Pagamento] DATETIME, [Codigo do Produto2] INTEGER NOT NULL, [Numero da Nota] INTEGER NOT NULL,
  Empresa SMALLINT NOT NULL, Periodo VARCHAR(10) NOT NULL, [Data do Abastecimento] DATETIME NOT NULL, Quantidade MONEY, [Valor Unitario] MONEY, [Valor Total] MONEY,
  [Codigo do Conveniado] INTEGER, [Tipo do Movimento] VARCHAR(10), [Placa Letra] VARCHAR(3), [Placa Numero] VARCHAR(4), Historico VARCHAR(100), [Valor Pago] MONEY,
  [Valor Desconto Unitario] MONEY, [Numero do Movimento do Caixa] INTEGER, [Numero do Movimento do Caixa Baixa] INTEGER, [Baixado Pela Duplicata] BIT, [Numero da Ilha] SMALLINT,
  Origem VARCHAR(20), [Data da Baixa] DATETIME, [Numero do Cupom] INTEGER, [Data da Conferencia] DATETIME, [Numero da Duplicata] INTEGER, Ordem SMALLINT NOT NULL, KM MONEY,
  PRIMARY KEY (Empresa, [Codigo do Cliente], [Data do Abastecimento], [Numero da Nota], Ordem, [Codigo do Produto2], Periodo));
-- cMovimentoDocumentoEmissao
CREATE TABLE MovimentoDocumentoEmissao (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Codigo do Cliente] INTEGER NOT NULL, [Numero do Documento] INTEGER NOT NULL,
  [Numero do Documento de Origem] INTEGER, Valor MONEY, [Valor Fixo] BIT, [Data do Recebimento] DATETIME, [Valor do Recebimento] MONEY,
  [Tipo de Movimento do Recebimento] SMALLINT, [Periodo do Recebimento] SMALLINT, [Numero do Movimento do Caixa] INTEGER,
  PRIMARY KEY (Empresa, Data, [Codigo do Cliente], [Numero do Documento]));
-- cMovimentoNFe
CREATE TABLE MovimentoNFe (Empresa INTEGER NOT NULL, Serie VARCHAR(3) NOT NULL, Numero INTEGER NOT NULL, [Numero da NFe] VARCHAR(44), [Numero do Lote] INTEGER,
  [Numero da Recepcao] INTEGER, [Numero do Protocolo] INTEGER, [Etapa Concluida] SMALLINT, Data DATETIME, PRIMARY KEY (Empresa, Serie, Numero));
-- cMovimentoNFeSaidaCancelada
CREATE TABLE MovimentoNFeSaidaCancelada (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Serie VARCHAR(3) NOT NULL, Numero INTEGER NOT NULL, [Data do Cancelamento] DATETIME,
  Justificativa VARCHAR(255), [Numero da NFe] VARCHAR(44), [Numero do Lote] INTEGER, [Numero da Recepcao] INTEGER, [Numero do Protocolo] INTEGER, [Etapa Concluida] SMALLINT,
  PRIMARY KEY (Empresa, Data, Serie, Numero));
-- cMovimentoNFeSaidaInutilizada
CREATE TABLE MovimentoNFeSaidaInutilizada (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Serie VARCHAR(3) NOT NULL, Numero INTEGER NOT NULL, [Data da Inutilizacao] DATETIME,
  Justificativa VARCHAR(255), [Numero da NFe] VARCHAR(44), [Numero do Protocolo] INTEGER, [Etapa Concluida] SMALLINT, PRIMARY KEY (Empresa, Data, Serie, Numero));
-- cMovimentoNotaFiscalSaidaCabecalho
CREATE TABLE MovimentoNotaFiscalSaidaCabecalho (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Serie VARCHAR(3) NOT NULL, Numero INTEGER NOT NULL, [Data de Emissao] DATETIME,
  [Hora de Saida] DATETIME, [Codigo de Cliente] INTEGER, CFOP VARCHAR(5), Cancelada BIT, SubEstoque SMALLINT, [Forma de Pagamento] VARCHAR(50), [Total de Produto] MONEY,
  Desconto MONEY, Acrescimo MONEY, [Total da Nota] MONEY, [Base de Calculo de ICMS] MONEY, [Valor de ICMS] MONEY, [Base de Calculo de Substituicao] MONEY,
  [Valor de Substituicao] MONEY, [Valor de Frete] MONEY, [Valor de Seguro] MONEY, [Valor de IPI] MONEY, Substituicao MONEY, Outros MONEY,
  [Informacao Complementar 1] VARCHAR(100), [Informacao Complementar 2] VARCHAR(100), [Informacao Complementar 3] VARCHAR(100), [Informacao Complementar 4] VARCHAR(100),
  [Informacao Complementar 5] VARCHAR(100), [Informacao Complementar 6] VARCHAR(100), [Data de Digitacao] DATETIME, [Data de Alteracao] DATETIME, [Codigo de Usuario] SMALLINT,
  Observacao VARCHAR(255), [Codigo de Cliente Temporario] INTEGER, [Codigo do Documento] VARCHAR(2) NOT NULL, [CNPJ CPF] VARCHAR(18),
  PRIMARY KEY (Empresa, Data, [Codigo do Documento], Serie, Numero));
-- cMovimentoNotaFiscalSaidaItem
CREATE TABLE MovimentoNotaFiscalSaidaItem (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Serie VARCHAR(3) NOT NULL, Numero INTEGER NOT NULL, Ordem SMALLINT NOT NULL,
  [Codigo de Produto] INTEGER, [Codigo de Aliquota] SMALLINT, [Preco de Custo] MONEY, [Preco de Venda] MONEY, Quantidade MONEY, Total MONEY, SubEstoque SMALLINT,
  [Tipo de Combustivel] VARCHAR(10), Cancelado BIT, CFOP VARCHAR(5), [Codigo do Documento] VARCHAR(2) NOT NULL,
  PRIMARY KEY (Empresa, Data, [Codigo do Documento], Serie, Numero, Ordem));
-- cMovimentoNFeCupom
CREATE TABLE MovimentoNFeCupom (Empresa INTEGER NOT NULL, [Numero do Cupom] INTEGER NOT NULL, [Codigo da Ecf] SMALLINT NOT NULL, [Cupom Nominal] BIT, [Serie da NF] VARCHAR(3),
  [Numero da NF] INTEGER, [Data do Cupom] DATETIME, [Data da NF] DATETIME, [Codigo do Cliente] INTEGER, [Valor Total] MONEY,
  PRIMARY KEY (Empresa, [Numero do Cupom], [Codigo da Ecf]));
-- cMovimentoNFeXml (Imagem holds the file's bytes: IMAGE is Jet's and SQL Server's long binary)
CREATE TABLE MovimentoNFeXml (Empresa INTEGER NOT NULL, Serie VARCHAR(3) NOT NULL, Numero INTEGER NOT NULL, [Nome do Arquivo] VARCHAR(255), Imagem IMAGE, Data DATETIME,
  PRIMARY KEY (Empresa, Serie, Numero));
-- cEmailRecebido
CREATE TABLE EmailRecebido (Identificador VARCHAR(255) NOT NULL PRIMARY KEY, Remetente VARCHAR(100), Destinatario VARCHAR(100), [Email Remetente] VARCHAR(100),
  [Email Destinatario] VARCHAR(100), Assunto VARCHAR(255), Mensagem TEXT, [Recebido Em] VARCHAR(30), [Postado Em] VARCHAR(30), [IP Remetente] VARCHAR(50),
  [Email Lido] BIT, [Email Processado] BIT);
-- cEmailEnviado
CREATE TABLE EmailEnviado (Empresa SMALLINT NOT NULL, Numero INTEGER NOT NULL, Remetente VARCHAR(100), Destinatario VARCHAR(100), [Email Remetente] VARCHAR(100),
  [Email Destinatario] VARCHAR(100), Assunto VARCHAR(255), Mensagem TEXT, [Criado Em] VARCHAR(30), [Enviado Em] VARCHAR(30), [IP Remetente] VARCHAR(50),
  [Email Enviado] BIT, [Email Concluido] BIT, PRIMARY KEY (Empresa, Numero));
-- cMovimentoMensagem
CREATE TABLE MovimentoMensagem ([Grupo de Empresa] SMALLINT NOT NULL, [Empresa Geral] SMALLINT NOT NULL, [Empresa Local] SMALLINT NOT NULL, [Codigo do Remetente] SMALLINT NOT NULL,
  [Empresa Geral do Destinatario] SMALLINT NOT NULL, [Codigo do Destinatario] SMALLINT NOT NULL, [Codigo de Sequencia Geral] INTEGER NOT NULL,
  [Codigo de Sequencia Local] INTEGER NOT NULL, [Enviar Como] SMALLINT, [Nome do Remetente] VARCHAR(50), [Nome do Destinatario] VARCHAR(50),
  [Email do Remetente] VARCHAR(100), [Email do Destinatario] VARCHAR(100), Assunto VARCHAR(255), Mensagem TEXT, [Tipo de Mensagem] SMALLINT, [Criado Em] DATETIME,
  [IP Computador] VARCHAR(50), [IP Internet] VARCHAR(50), [Enviado Em] DATETIME, [Mensagem Lida] BIT, [Sincronizada com Servidor Em] DATETIME, Status VARCHAR(20),
  PRIMARY KEY ([Grupo de Empresa], [Empresa Geral], [Empresa Local], [Codigo do Remetente], [Empresa Geral do Destinatario], [Codigo do Destinatario],
  [Codigo de Sequencia Geral], [Codigo de Sequencia Local]));
-- (end of vouchers, notes, invoices and messages)

-- == Connection, settings and system tables ==
-- (end of connection, settings and system tables)
