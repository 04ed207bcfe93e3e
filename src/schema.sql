-- CadastroDLL database schema: one CREATE TABLE per table the classes use, column names exactly
-- as the classes' SQL spells them, in types that both Jet and SQLite read.

-- cBaseCadastro and its subclasses (code-and-name tables)
CREATE TABLE Grupo (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50), [CST de Entrada] VARCHAR(3), [CFOP de Entrada] VARCHAR(5),
    [CST de Saida] VARCHAR(3), [CFOP de Saida] VARCHAR(5), [CST COFINS Entrada] VARCHAR(2), [Aliquota COFINS] MONEY,
    [CST PIS Entrada] VARCHAR(2), [Aliquota PIS] MONEY, [CST COFINS Saida] VARCHAR(2), [CST PIS Saida] VARCHAR(2));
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
CREATE TABLE Sub_Grupo (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE Historico (Empresa SMALLINT NOT NULL, Codigo SMALLINT NOT NULL, Natureza VARCHAR(1), Nome VARCHAR(50),
    PRIMARY KEY (Empresa, Codigo));
CREATE TABLE Tipo_Documentos (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE Tipo_Movimento (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE TipoRecebimento (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE TipoSubEstoque (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE Situacao_Cheque_Devolvido (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE Grau_Dependencia (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE CidadeIBGE (Codigo VARCHAR(7) NOT NULL PRIMARY KEY, Nome VARCHAR(60), UF VARCHAR(2));
CREATE TABLE ListaServico (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50), Descricao VARCHAR(255));
CREATE TABLE Local_Cobrancas (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE LocalizacaoProduto (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
CREATE TABLE Vencimento (Codigo SMALLINT NOT NULL PRIMARY KEY, [Dia 1 Inicial] SMALLINT, [Dia 1 Final] SMALLINT,
    [Dia 1 Vencimento] SMALLINT, [Dia 2 Inicial] SMALLINT, [Dia 2 Final] SMALLINT, [Dia 2 Vencimento] SMALLINT,
    [Dia 3 Inicial] SMALLINT, [Dia 3 Final] SMALLINT, [Dia 3 Vencimento] SMALLINT);
CREATE TABLE Mala_Direta (Codigo SMALLINT NOT NULL PRIMARY KEY, [Nome Razao Social] VARCHAR(60), Endereco VARCHAR(60),
    Bairro VARCHAR(40), Cidade VARCHAR(40), [Unidade Federativa] VARCHAR(2), CEP VARCHAR(9), [Telefone 1] VARCHAR(15),
    [Data de Nascimento] DATETIME, [CPF CNPJ] VARCHAR(18), [Telefone 2] VARCHAR(15), Fax VARCHAR(15),
    [Pessoa para Contato] VARCHAR(40), Email VARCHAR(60));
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
CREATE TABLE IntegracaoNuvem (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, [Nome da Tabela] VARCHAR(50) NOT NULL,
    [Chave de Acesso] VARCHAR(100) NOT NULL, [Tipo de Operacao] VARCHAR(1) NOT NULL, [Integrado Em] DATETIME,
    PRIMARY KEY (Empresa, Data, [Nome da Tabela], [Chave de Acesso], [Tipo de Operacao]));
CREATE TABLE VersaoBancoDados (Versao VARCHAR(20) NOT NULL, Ordem SMALLINT NOT NULL, [String de Comando] VARCHAR(255),
    Descricao VARCHAR(255), Atualizado BIT, PRIMARY KEY (Versao, Ordem));
CREATE TABLE Setup (Codigo SMALLINT NOT NULL PRIMARY KEY, [Tipo de Formulario] SMALLINT);
CREATE TABLE Configuracao (Empresa SMALLINT NOT NULL PRIMARY KEY, [Quantidade de Periodos] SMALLINT, [Quantidade de Bico] SMALLINT,
    [Pular Bomba] SMALLINT, [Custo por Duplicata] MONEY, [Valor Superior] MONEY, [Valor Esquerda] MONEY,
    [Extenso 1 Superior] MONEY, [Extenso 1 Esquerda] MONEY, [Extenso 2 Superior] MONEY, [Extenso 2 Esquerda] MONEY,
    [Favorecido Superior] MONEY, [Favorecido Esquerda] MONEY, [Cidade Superior] MONEY, [Cidade Esquerda] MONEY,
    [Dia Superior] MONEY, [Dia Esquerda] MONEY, [Mes Superior] MONEY, [Mes Esquerda] MONEY, [Ano Superior] MONEY,
    [Ano Esquerda] MONEY, [Outras Configuracoes] VARCHAR(255), [Mensagem Cobranca] VARCHAR(255), [Quantidade de Ilha] SMALLINT,
    [Programacao Antiga] BIT, [Hora Fechamento 1] DATETIME, [Hora Fechamento 2] DATETIME, [Hora Fechamento 3] DATETIME,
    [Hora Fechamento 4] DATETIME, [Hora Fechamento 5] DATETIME, [Hora Fechamento 6] DATETIME, [Hora Fechamento 7] DATETIME,
    [Hora Fechamento 8] DATETIME, [Imprimir Reducao Z] BIT, [Quantidade de Vias TEF] SMALLINT,
    [Controle de Solicitacao TEF] INTEGER, [Integra Movimento de Bomba no Caixa] BIT, [Altera Abertura Bomba] BIT,
    [Altera Preco no Movimento de Bomba] BIT, [ECF Baixa Estoque] BIT, [Nomeclatura do Caixa] VARCHAR(20),
    [Alteracao no Caixa Pelo Responsavel] BIT, [Altera Preco Produto Pela Venda] BIT, [Inverte Encerrante na Planilha] BIT,
    [Identifica Funcionario a Cada Cupom] BIT, [Relacao Notas no Caixa] BIT, [Bloqueia Venda Pelo Estoque] BIT,
    [Bloqueia Venda Pelo SubEstoque] BIT, [Numero da Duplicata] INTEGER);
CREATE TABLE ConfiguracaoCheque (Empresa SMALLINT NOT NULL, [Tipo de Cheque] SMALLINT NOT NULL, [Valor Superior] MONEY,
    [Valor Esquerda] MONEY, [Extenso 1 Superior] MONEY, [Extenso 1 Esquerda] MONEY, [Extenso 2 Superior] MONEY,
    [Extenso 2 Esquerda] MONEY, [Favorecido Superior] MONEY, [Favorecido Esquerda] MONEY, [Cidade Superior] MONEY,
    [Cidade Esquerda] MONEY, [Dia Superior] MONEY, [Dia Esquerda] MONEY, [Mes Superior] MONEY, [Mes Esquerda] MONEY,
    [Ano Superior] MONEY, [Ano Esquerda] MONEY, PRIMARY KEY (Empresa, [Tipo de Cheque]));
CREATE TABLE ConfiguracaoDiversa (Empresa SMALLINT NOT NULL, Nome VARCHAR(50) NOT NULL, [Campo Utilizado] VARCHAR(20),
    [Quantidade de Casa Decimal] SMALLINT, [Quantidade de Caracter] SMALLINT, Data DATETIME, Hora DATETIME, Codigo INTEGER,
    Valor MONEY, Verdadeiro BIT, Texto VARCHAR(255), PRIMARY KEY (Empresa, Nome));
CREATE TABLE Dados (Codigo SMALLINT NOT NULL PRIMARY KEY, Empresa SMALLINT, [Conta Bancaria] VARCHAR(20), [Empresa 2] SMALLINT);
CREATE TABLE Liberacao_Digitacao (Empresa SMALLINT NOT NULL, [Data Inicial] DATETIME, [Data Final] DATETIME,
    [Periodo Inicial] VARCHAR(10), [Periodo Final] VARCHAR(10), [Tipo do Movimento] SMALLINT NOT NULL,
    PRIMARY KEY (Empresa, [Tipo do Movimento]));
CREATE TABLE Auditoria ([Codigo do Usuario] SMALLINT NOT NULL, Data DATETIME NOT NULL, Hora DATETIME NOT NULL,
    Sequencia SMALLINT NOT NULL, [Nome Interno do Programa] VARCHAR(50) NOT NULL, Operacao SMALLINT NOT NULL,
    Computador VARCHAR(50), Observacao VARCHAR(80),
    PRIMARY KEY ([Codigo do Usuario], Data, Hora, Sequencia, [Nome Interno do Programa], Operacao));
CREATE TABLE Usuario (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50), [Hora de Entrada] DATETIME,
    [Hora de Saida] DATETIME, Situacao VARCHAR(1), Senha VARCHAR(20), [Tipo de Acesso] SMALLINT,
    [Data da Alteracao da Senha] DATETIME);
CREATE TABLE Configuracao_Pesquisa (Programa VARCHAR(50) NOT NULL PRIMARY KEY, Campo VARCHAR(50), Operador VARCHAR(20),
    Condicao VARCHAR(100));
CREATE TABLE Programa (Tipo VARCHAR(20), [Nome Interno] VARCHAR(50), [Nome para Menu] VARCHAR(60),
    [Nome no Disco] VARCHAR(50) NOT NULL PRIMARY KEY, Configuravel VARCHAR(1), Observacao VARCHAR(255), Codigo SMALLINT);
CREATE TABLE Menu (Usuario SMALLINT NOT NULL, Tipo VARCHAR(20) NOT NULL, Menu VARCHAR(60) NOT NULL, Disco VARCHAR(50),
    Interno VARCHAR(50), PRIMARY KEY (Usuario, Tipo, Menu));
-- (end of connection, settings and system tables)
