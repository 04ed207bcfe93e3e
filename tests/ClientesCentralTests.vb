' cClienteNFe and cCreditoNFe on the central server named by ConfiguracaoDiversa, and cCredito
' (CCREDITO.vb) on the local database.
Public Class ClientesCentralTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' Path of the central server's database under PastaSqlServer. ConfiguraCentral creates it, and
    ''' the tests count rows in it with Consulta to show that the NFe classes write there and not to
    ''' the local sgp_data.mdb.
    ''' </summary>
    Private ReadOnly Central As String = Path.Combine(PastaSqlServer, "central.db")

    ''' <summary>
    ''' The field is reached by reflection through the assembly of cCliente. If the type name or the
    ''' field name stopped matching, GetType or GetField would return Nothing, and the constructor
    ''' would throw before any test of the class runs.
    ''' </summary>
    Public Sub New()
        ' gStringConexaoCentral is a global of the library: no test may lean on one run before it.
        GetType(cCliente).Assembly.GetType("CadastroDLL.FuncoesDiversas").GetField("gStringConexaoCentral").SetValue(Nothing, Nothing)
    End Sub

    ' The settings the program keeps for the central server, and the server's database.
    Private Sub ConfiguraCentral()
        ' Each pair is a setting name and its text, saved for company 1 with CampoUtilizado set to
        ' "Texto". The assertion stops the test at once if either setting cannot be saved.
        For Each item As String() In {New String() {"IP do Servidor Central", "servidor.example"}, New String() {"Nome BD Servidor Central", "central"}}
            Dim configuracao As New cConfiguracaoDiversa With {.Empresa = 1, .Nome = item(0), .CampoUtilizado = "Texto", .Texto = item(1)}
            Assert.True(configuracao.Incluir())
        Next
        CriaBanco(Central)
    End Sub

    ''' <summary>
    ''' Every text field gets an empty string instead of being left unset. The caller reads Codigo
    ''' from the returned object, so Incluir is expected to number the record: the first call yields
    ''' 1, the second 2.
    ''' </summary>
    Private Shared Function NovoClienteNFe(ByVal pNome As String) As cClienteNFe
        Dim cliente As New cClienteNFe With {.RazaoSocial = pNome, .Endereco = "Rua B", .Bairro = "", .Cidade = "Londrina", .UF = "PR",
            .CEP = "", .Telefone = "", .CPF = "", .CGC = "12345678000199", .Identidade = "", .OrgaoEmissor = "", .InscricaoEstadual = "",
            .Email = "", .FormaPagamento = "", .NomeConjuge = "", .CPFConjuge = "", .NomeMae = "", .Telefone2 = "", .FAX = "", .Celular = "",
            .Empresa = 1, .DescontoEspecial = True}
        Assert.True(cliente.Incluir())
        Return cliente
    End Function

    <Fact>
    Public Sub ClienteNFe_CadastroNoServidorCentral()
        ConfiguraCentral()
        ' While the central table is still empty, the next code is 1.
        Assert.Equal(1, New cClienteNFe().ProximoCodigo())
        Assert.Equal(1, NovoClienteNFe("Alfa").Codigo)
        Assert.Equal(2, NovoClienteNFe("Beta").Codigo)
        NovoClienteNFe("Gama")
        ' There are three rows in the central Cliente table and none in the local one, so
        ' cClienteNFe writes only to the central server.
        Assert.Equal(3L, Consulta(Central, "SELECT COUNT(*) FROM Cliente"))
        Assert.Equal(0L, Consulta(PastaDados & "sgp_data.mdb", "SELECT COUNT(*) FROM Cliente"))
        Dim cliente As New cClienteNFe()
        ' Codes 1 to 3 are in use, so the next is 3 + 1 = 4.
        Assert.Equal(4, cliente.ProximoCodigo())
        Assert.True(cliente.LocalizarNome("Beta"))
        Assert.Equal(2, cliente.Codigo)
        Assert.True(cliente.DescontoEspecial)
        Assert.False(cliente.LocalizarNome("Delta"))
        ' The first record, Alfa, has no record before it, and the next one is Beta.
        Assert.True(cliente.LocalizarPrimeiro())
        Assert.False(cliente.LocalizarAnterior())
        Assert.True(cliente.LocalizarProximo())
        Assert.Equal("Beta", cliente.RazaoSocial)
        Assert.True(cliente.LocalizarUltimo())
        Assert.False(cliente.LocalizarProximo())
        ' The city is changed on the record loaded by LocalizarUltimo, code 3, and Alterar
        ' receives that code as its argument.
        cliente.Cidade = "Maringa"
        Assert.True(cliente.Alterar(3))
        Assert.True(cliente.LocalizarCodigo(3))
        Assert.Equal("Maringa", cliente.Cidade)
        Assert.True(cliente.Excluir(3))
        Assert.False(cliente.LocalizarCodigo(3))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub CreditoNFe_CadastroNoServidorCentral()
        ConfiguraCentral()
        ' The key is the pair TipoPessoa and Codigo: the same Codigo 10 is stored once as type 1
        ' and once as type 2.
        Dim credito As New cCreditoNFe With {.TipoPessoa = 1, .Codigo = 10, .Aprovado = True, .Prazo = 30, .DiasAtraso = 5, .Limite = 1500.75D, .Condicao = "Boleto"}
        Assert.True(credito.Incluir())
        ' Aprovado, DiasAtraso and Condicao are left unset on this second record.
        credito = New cCreditoNFe With {.TipoPessoa = 2, .Codigo = 10, .Prazo = 15, .Limite = 200D}
        Assert.True(credito.Incluir())
        Assert.Equal(2L, Consulta(Central, "SELECT COUNT(*) FROM Credito"))
        Assert.Equal(0L, Consulta(PastaDados & "sgp_data.mdb", "SELECT COUNT(*) FROM Credito"))
        credito = New cCreditoNFe()
        ' The arguments go as type first, then code.
        Assert.True(credito.LocalizarCodigo(1, 10))
        Assert.Equal(1500.75D, credito.Limite)
        Assert.True(credito.Aprovado)
        Assert.Equal("Boleto", credito.Condicao)
        Assert.False(credito.LocalizarCodigo(1, 99))
        credito.Limite = 2000D
        Assert.True(credito.Alterar(1, 10))
        Assert.True(credito.LocalizarCodigo(1, 10))
        Assert.Equal(2000D, credito.Limite)
        Assert.True(credito.Excluir(2, 10))
        Assert.False(credito.LocalizarCodigo(2, 10))
        ' Deleting a record that is already gone returns False rather than throwing.
        Assert.False(credito.Excluir(2, 10))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Credito_Cadastro()
        ' The apostrophe in Condicao must survive Incluir and come back unchanged from
        ' LocalizarCodigo.
        Dim credito As New cCredito With {.TipoPessoa = 1, .Codigo = 10, .Aprovado = True, .Prazo = 30, .DiasAtraso = 5, .Limite = 1500.75D, .Condicao = "Boleto D'Agua"}
        Assert.True(credito.Incluir())
        credito = New cCredito With {.TipoPessoa = 2, .Codigo = 10, .Prazo = 15, .Limite = 200D}
        Assert.True(credito.Incluir())
        credito = New cCredito()
        Assert.True(credito.LocalizarCodigo(1, 10))
        Assert.Equal(1500.75D, credito.Limite)
        Assert.Equal("Boleto D'Agua", credito.Condicao)
        ' Prazo is a Short, hence the 30S literal.
        Assert.Equal(30S, credito.Prazo)
        Assert.False(credito.LocalizarCodigo(1, 99))
        Assert.True(credito.LocalizarCodigo(2, 10))
        Assert.Equal(200D, credito.Limite)
        credito.Aprovado = True
        Assert.True(credito.Alterar(2, 10))
        Assert.True(credito.LocalizarCodigo(2, 10))
        Assert.True(credito.Aprovado)
        Assert.True(credito.Excluir(2, 10))
        Assert.False(credito.LocalizarCodigo(2, 10))
        ' MontaDS runs the given query into a DataSet whose table is named Credito. Of the two
        ' records, only type 1, code 10 remains.
        Assert.Equal(1, credito.MontaDS("SELECT * FROM Credito").Tables("Credito").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

End Class
