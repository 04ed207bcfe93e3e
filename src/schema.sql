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
-- cCliente, cClienteNFe (the same table on the central server)
CREATE TABLE Cliente (Codigo INTEGER NOT NULL PRIMARY KEY, [Razao Social] VARCHAR(60), Endereco VARCHAR(60), Bairro VARCHAR(40), Cidade VARCHAR(40), UF VARCHAR(2), CEP VARCHAR(10), Telefone VARCHAR(20), CPF VARCHAR(14), CGC VARCHAR(18), Identidade VARCHAR(20), [Orgao Emissor] VARCHAR(10), [Inscricao Estadual] VARCHAR(20), [Codigo do Vencimento] SMALLINT, [Codigo do Convenio] SMALLINT, Empresa SMALLINT, Inativo BIT, [Imprime Duplicata] BIT, Email VARCHAR(60), [Forma de Pagamento] VARCHAR(20), [Gera Nota de Abastecimento] BIT, [Imprime Dados no ECF] BIT, [Codigo do Grupo de Cliente] SMALLINT, [Nome Conjuge] VARCHAR(60), [CPF Conjuge] VARCHAR(14), [Nome da Mae] VARCHAR(60), [Telefone 2] VARCHAR(20), FAX VARCHAR(20), Celular VARCHAR(20), [Data da Alteracao] DATETIME, [Desconto Especial] BIT);
-- cClienteConveniado
CREATE TABLE Cliente_Conveniado ([Codigo do Convenio] SMALLINT NOT NULL, [Codigo do Conveniado] INTEGER NOT NULL, Nome VARCHAR(60), PRIMARY KEY ([Codigo do Convenio], [Codigo do Conveniado]));
-- cClienteTemporario
CREATE TABLE ClienteTemporario (Empresa INTEGER NOT NULL, Codigo INTEGER NOT NULL, [Razao Social] VARCHAR(60), Endereco VARCHAR(60), Bairro VARCHAR(40), Cidade VARCHAR(40), UF VARCHAR(2), CEP VARCHAR(10), Telefone VARCHAR(20), CNPJ VARCHAR(18), [Inscricao Estadual] VARCHAR(20), CPF VARCHAR(14), Identidade VARCHAR(20), [Orgao Emissor] VARCHAR(10), [Codigo Definitivo] INTEGER, PRIMARY KEY (Empresa, Codigo));
-- cVeiculoCliente
CREATE TABLE VeiculoCliente ([Codigo do Cliente] INTEGER NOT NULL, [Codigo do Veiculo] SMALLINT NOT NULL, Nome VARCHAR(40), Ano SMALLINT, Cor VARCHAR(20), [Placa Letra] VARCHAR(3), [Placa Numero] SMALLINT, PRIMARY KEY ([Codigo do Cliente], [Codigo do Veiculo]));
-- cConvenio
CREATE TABLE Convenio (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50));
-- cFornecedor
CREATE TABLE Fornecedor (Empresa SMALLINT NOT NULL, Codigo SMALLINT NOT NULL, Nome VARCHAR(60), Endereco VARCHAR(60), Bairro VARCHAR(40), Cidade VARCHAR(40), UF VARCHAR(2), CEP VARCHAR(10), Telefone VARCHAR(20), [Telefone 2] VARCHAR(20), Fax VARCHAR(20), Vendedor VARCHAR(40), CGC VARCHAR(18), [Inscricao Estadual] VARCHAR(20), [Codigo da Conta] SMALLINT, [Conta Contabil] VARCHAR(20), [Data da Alteracao] DATETIME, Inativo BIT, PRIMARY KEY (Empresa, Codigo));
-- cFuncionario (cAberturaCaixa reads Nome too)
CREATE TABLE Funcionario (Empresa SMALLINT NOT NULL, Codigo SMALLINT NOT NULL, Nome VARCHAR(60), Endereco VARCHAR(60), Bairro VARCHAR(40), Cidade VARCHAR(40), UF VARCHAR(2), CEP VARCHAR(10), CPF VARCHAR(14), Identidade VARCHAR(20), [Orgao Emissor] VARCHAR(10), Telefone VARCHAR(20), Cargo VARCHAR(30), Situacao VARCHAR(20), [Pessoal Bairro 1] VARCHAR(40), [Pessoal Cidade 1] VARCHAR(40), [Pessoal Endereco 1] VARCHAR(60), [Pessoal Nome 1] VARCHAR(60), [Pessoal Telefone 1] VARCHAR(20), [Pessoal Grau Relacionamento 1] VARCHAR(20), [Pessoal Nome 2] VARCHAR(60), [Pessoal Endereco 2] VARCHAR(60), [Pessoal Bairro 2] VARCHAR(40), [Pessoal Cidade 2] VARCHAR(40), [Pessoal Telefone 2] VARCHAR(20), [Pessoal Grau Relacionamento 2] VARCHAR(20), [Pessoal Nome 3] VARCHAR(60), [Pessoal Endereco 3] VARCHAR(60), [Pessoal Bairro 3] VARCHAR(40), [Pessoal Cidade 3] VARCHAR(40), [Pessoal Telefone 3] VARCHAR(20), [Pessoal Grau Relacionamento 3] VARCHAR(20), PIS VARCHAR(20), [Carteira de Trabalho] VARCHAR(20), [Serie da Carteira de Trabalho] VARCHAR(10), CNH VARCHAR(20), [Titulo de Eleitor] VARCHAR(20), [Numero da Reservista] VARCHAR(20), Sexo VARCHAR(1), [Grau de Instrucao] VARCHAR(30), [Data de Nascimento] DATETIME, [Data de Admissao] DATETIME, [Data de Demissao] DATETIME, [Estado Civil] VARCHAR(20), Dependente SMALLINT, [Salario Base] MONEY, [Adicional de Periculosidade] BIT, [Adicional Noturno] BIT, [Cesta Basica] BIT, [Vale Transporte] BIT, [Seguro de Vida] BIT, Periodo SMALLINT, Senha VARCHAR(20), [Codigo do Usuario] SMALLINT, PRIMARY KEY (Empresa, Codigo));
-- cDependente
CREATE TABLE Dependente (Empresa SMALLINT NOT NULL, [Codigo do Funcionario] SMALLINT NOT NULL, [Codigo do Dependente] SMALLINT NOT NULL, Nome VARCHAR(60), [Data de Nascimento] DATETIME, [Grau de Dependencia] SMALLINT, Invalido BIT, PRIMARY KEY (Empresa, [Codigo do Funcionario], [Codigo do Dependente]));
-- cTabelaProventoDesconto
CREATE TABLE Tabela_Provento_Desconto (Codigo SMALLINT NOT NULL PRIMARY KEY, Nome VARCHAR(50), Percentual MONEY, Valor MONEY, Fracao VARCHAR(10), [Provento ou Desconto] VARCHAR(1), [Base para Calculo] VARCHAR(20), Automatico BIT);
-- cPremiacao
CREATE TABLE Tabela_Premiacao (Empresa SMALLINT NOT NULL, [Mes Ano] DATETIME NOT NULL, [Valor Base] MONEY, [Percentual Base 1] MONEY, [Percentual Comissao 1] MONEY, [Percentual Base 2] MONEY, [Percentual Comissao 2] MONEY, [Percentual Base 3] MONEY, [Percentual Comissao 3] MONEY, PRIMARY KEY (Empresa, [Mes Ano]));
-- CTabelaFolha
CREATE TABLE Tabela_Folha ([Mes Ano] VARCHAR(7) NOT NULL PRIMARY KEY, [Salario Minimo] MONEY, [Cesta Basica] MONEY, [Salario Familia 1] MONEY, [Salario Familia Acima de] MONEY, [Salario Familia 2] MONEY, [Valor Inicial 1] MONEY, [Valor Final 1] MONEY, [Percentual 1] MONEY, [Valor Inicial 2] MONEY, [Valor Final 2] MONEY, [Percentual 2] MONEY, [Valor Inicial 3] MONEY, [Valor Final 3] MONEY, [Percentual 3] MONEY, [Valor Inicial 4] MONEY, [Valor Final 4] MONEY, [Percentual 4] MONEY, [Observacao 1] VARCHAR(60), [Observacao 2] VARCHAR(60), [Observacao 3] VARCHAR(60));
-- cCartaoAbastecimento
CREATE TABLE CartaoAbastecimento (Empresa SMALLINT NOT NULL, [Numero do Cartao] VARCHAR(20) NOT NULL, [Codigo do Funcionario] SMALLINT, Periodo SMALLINT, [Posicao do Registro] VARCHAR(50), PRIMARY KEY (Empresa, [Numero do Cartao]));
-- cCredito (CCREDITO.vb), cCreditoNFe (the same table on the central server)
CREATE TABLE Credito ([Tipo de Pessoa] SMALLINT NOT NULL, Codigo INTEGER NOT NULL, Aprovado BIT, Prazo SMALLINT, [Dias de Atraso] SMALLINT, Limite MONEY, Condicao VARCHAR(60), PRIMARY KEY ([Tipo de Pessoa], Codigo));
-- cMovDescontoPersonalizado
CREATE TABLE Movimento_Desconto_Personalizado ([Codigo do Cliente] INTEGER NOT NULL, [Codigo do Produto] INTEGER NOT NULL, [Percentual a Descontar] MONEY, [Valor a Descontar] MONEY, Desconto BIT, [Preco Fixo] MONEY, [Preco para ECF] MONEY, PRIMARY KEY ([Codigo do Cliente], [Codigo do Produto]));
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
  [Numero da Recepcao] BIGINT, [Numero do Protocolo] BIGINT, [Etapa Concluida] SMALLINT, Data DATETIME, PRIMARY KEY (Empresa, Serie, Numero));
-- cMovimentoNFeSaidaCancelada
CREATE TABLE MovimentoNFeSaidaCancelada (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Serie VARCHAR(3) NOT NULL, Numero INTEGER NOT NULL, [Data do Cancelamento] DATETIME,
  Justificativa VARCHAR(255), [Numero da NFe] VARCHAR(44), [Numero do Lote] INTEGER, [Numero da Recepcao] BIGINT, [Numero do Protocolo] BIGINT, [Etapa Concluida] SMALLINT,
  PRIMARY KEY (Empresa, Data, Serie, Numero));
-- cMovimentoNFeSaidaInutilizada
CREATE TABLE MovimentoNFeSaidaInutilizada (Empresa SMALLINT NOT NULL, Data DATETIME NOT NULL, Serie VARCHAR(3) NOT NULL, Numero INTEGER NOT NULL, [Data da Inutilizacao] DATETIME,
  Justificativa VARCHAR(255), [Numero da NFe] VARCHAR(44), [Numero do Protocolo] BIGINT, [Etapa Concluida] SMALLINT, PRIMARY KEY (Empresa, Data, Serie, Numero));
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
-- Companies (cProduto reads the highest Codigo to create one stock row per company)
CREATE TABLE Empresas (Codigo SMALLINT NOT NULL PRIMARY KEY);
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
