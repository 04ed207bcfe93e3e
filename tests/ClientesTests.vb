' Customers: cCliente, cClienteConveniado, cClienteTemporario, cVeiculoCliente, cConvenio and
' cMovDescontoPersonalizado.
Public Class ClientesTests
    Inherits BaseDeTeste

    ' What went wrong without a throw: message boxes and lines of the SGP_RN log.
    Private Function Falhas() As String
        ' The messages are joined with " | ", and the full text of each .LOG file in PastaDados is
        ' appended. The tests compare the result with an empty string, so any message or log line
        ' fails them and appears in the assertion output.
        Dim texto As String = String.Join(" | ", Mensagens)
        For Each arquivo As String In Directory.GetFiles(PastaDados, "*.LOG")
            texto &= File.ReadAllText(arquivo)
        Next
        Return texto
    End Function

    Private Shared Function NovoCliente(ByVal pCodigo As Integer, ByVal pNome As String) As cCliente
        ' Only some fields are filled, as on a short form: the rest go as empty text.
        Dim cliente As New cCliente With {.Codigo = pCodigo, .RazaoSocial = pNome, .Cidade = "Curitiba", .UF = "PR", .Empresa = 1,
            .ImprimeDuplicata = True, .DataAlteracao = New Date(2024, 3, 5, 14, 30, 0)}
        ' The caller chooses the code, so codes outside the normal numbering, such as 50001, can
        ' be inserted directly.
        Assert.True(cliente.Incluir())
        Return cliente
    End Function

    <Fact>
    Public Sub Cliente_CadastroCompleto()
        NovoCliente(10, "Posto Alfa")
        ' The apostrophe in the name must be stored and then matched by LocalizarNome.
        NovoCliente(20, "D'Avila Transportes")
        NovoCliente(30, "Gama")
        Dim cliente As New cCliente()
        Assert.True(cliente.LocalizarNome("D'Avila Transportes"))
        Assert.Equal(20, cliente.Codigo)
        Assert.True(cliente.ImprimeDuplicata)
        Assert.Equal(New Date(2024, 3, 5, 14, 30, 0), cliente.DataAlteracao)
        Assert.Equal("", cliente.NomeConjuge)
        ' Records follow code order: 10, 20, 30.
        Assert.True(cliente.LocalizarPrimeiro())
        Assert.Equal(10, cliente.Codigo)
        Assert.False(cliente.LocalizarAnterior())
        Assert.True(cliente.LocalizarProximo())
        Assert.Equal(20, cliente.Codigo)
        Assert.True(cliente.LocalizarUltimo())
        Assert.Equal(30, cliente.Codigo)
        Assert.False(cliente.LocalizarProximo())
        ' Both changes are made on code 30, loaded by LocalizarUltimo, and saved under that code.
        cliente.Inativo = True : cliente.RazaoSocial = "Gama Ltda"
        Assert.True(cliente.Alterar(30))
        Assert.True(cliente.LocalizarCodigo(30))
        Assert.True(cliente.Inativo)
        Assert.Equal("Gama Ltda", cliente.RazaoSocial)
        ' The highest code in use is 30, so the next is 31.
        Assert.Equal(31, cliente.ProximoCodigo())
        NovoCliente(50001, "Acima da faixa")   ' codes from 50000 up are left out of the numbering
        ' Code 50001 now exists, yet the next code is still 31.
        Assert.Equal(31, cliente.ProximoCodigo())
        Assert.True(cliente.Excluir(50001))
        Assert.True(cliente.Excluir(30))
        Assert.False(cliente.LocalizarCodigo(30))
        Assert.Equal(2, cliente.MontaDS("SELECT * FROM Cliente").Tables("Cliente").Rows.Count)
        ' After 50001 and 30 are removed, codes 10 and 20 remain, so the next is 20 + 1 = 21.
        Assert.Equal(21, cliente.ProximoCodigo())
        ' Failures are checked before the last deletion, so whatever that call reports does not
        ' fail the test.
        Assert.Equal("", Falhas())
        ' Deleting a code that is already gone returns False.
        Assert.False(cliente.Excluir(30))
    End Sub

    <Fact>
    Public Sub ClienteConveniado_CadastroEProximoCodigo()
        Dim conveniado As New cClienteConveniado()
        ' One object is reused, and each Incluir writes whatever its properties hold at that
        ' moment. The key is CodigoConvenio plus CodigoConveniado.
        For Each item As Object() In {New Object() {1S, 5, "Joao"}, New Object() {1S, 7, "Maria"}, New Object() {2S, 1, "Ana"}}
            conveniado.CodigoConvenio = item(0) : conveniado.CodigoConveniado = item(1) : conveniado.Nome = item(2)
            Assert.True(conveniado.Incluir())
        Next
        ' CodigoConvenio 1 uses codes 5 and 7, so the next is 7 + 1 = 8, not the gap at 6.
        ' CodigoConvenio 3 has none, so numbering starts at 1.
        Assert.Equal(8, conveniado.LocalizarProximoCodigo(1))
        Assert.Equal(1, conveniado.LocalizarProximoCodigo(3))
        Assert.True(conveniado.LocalizarNome(1, "Maria"))
        Assert.Equal(7, conveniado.CodigoConveniado)
        Assert.False(conveniado.LocalizarNome(2, "Maria"))
        ' Navigation runs over the whole table, not over one CodigoConvenio. From Joao, two steps
        ' reach Ana, of CodigoConvenio 2.
        Assert.True(conveniado.LocalizarPrimeiro())
        Assert.Equal("Joao", conveniado.Nome)
        Assert.False(conveniado.LocalizarAnterior())
        Assert.True(conveniado.LocalizarProximo())
        Assert.True(conveniado.LocalizarProximo())
        Assert.Equal("Ana", conveniado.Nome)
        Assert.False(conveniado.LocalizarProximo())
        Assert.True(conveniado.LocalizarAnterior())
        Assert.Equal("Maria", conveniado.Nome)
        ' The last record is Ana, with CodigoConvenio 2.
        Assert.True(conveniado.LocalizarUltimo())
        Assert.Equal(2S, conveniado.CodigoConvenio)
        conveniado.Nome = "Ana Paula"
        Assert.True(conveniado.Alterar(2, 1))
        Assert.True(conveniado.LocalizarCodigo(2, 1))
        Assert.Equal("Ana Paula", conveniado.Nome)
        ' The arguments go as CodigoConvenio, then CodigoConveniado.
        Assert.True(conveniado.Excluir(1, 5))
        Assert.False(conveniado.LocalizarCodigo(1, 5))
        Assert.Equal(2, conveniado.MontaDS("SELECT * FROM Cliente_Conveniado").Tables(0).Rows.Count)
        conveniado = New cClienteConveniado With {.CodigoConvenio = 3, .CodigoConveniado = 1}   ' no name: stored as NULL
        Assert.True(conveniado.Incluir())
        Assert.True(conveniado.LocalizarCodigo(3, 1))
        ' The NULL name comes back as Nothing, not as an empty string.
        Assert.Null(conveniado.Nome)
        Assert.Equal("", Falhas())
    End Sub

    <Fact>
    Public Sub ClienteTemporario_CadastroEProximoCodigoPorEmpresa()
        Dim temporario As New cClienteTemporario()
        ' Empresa and Codigo are Integer here, and the key is company plus code.
        For Each item As Object() In {New Object() {1, 1, "Alfa"}, New Object() {1, 2, "Beta"}, New Object() {2, 1, "Gama"}}
            temporario = New cClienteTemporario With {.Empresa = item(0), .Codigo = item(1), .RazaoSocial = item(2), .Endereco = "", .Bairro = "",
                .Cidade = "", .UF = "", .CEP = "", .Telefone = "", .CNPJ = "", .InscricaoEstadual = "", .CPF = "", .Identidade = "", .OrgaoEmissor = ""}
            Assert.True(temporario.Incluir())
        Next
        ' ProximoCodigo takes no argument and uses the object's Empresa. Company 1 has codes 1 and
        ' 2, giving 3, and company 5 has none, giving 1.
        temporario.Empresa = 1
        Assert.Equal(3, temporario.ProximoCodigo())
        temporario.Empresa = 5
        Assert.Equal(1, temporario.ProximoCodigo())
        Assert.True(temporario.LocalizarNome(1, "Beta"))
        Assert.Equal(2, temporario.Codigo)
        Assert.False(temporario.LocalizarNome(2, "Beta"))
        ' Navigation stays within company 1. Beta, code 2, is its last record, and Gama of company
        ' 2 is not reached.
        Assert.True(temporario.LocalizarUltimo(1))
        Assert.False(temporario.LocalizarProximo())
        Assert.True(temporario.LocalizarAnterior())
        Assert.Equal("Alfa", temporario.RazaoSocial)
        Assert.False(temporario.LocalizarAnterior())
        ' Setting Empresa to 2 moves navigation to company 2, whose first record is Gama.
        temporario.Empresa = 2
        Assert.True(temporario.LocalizarPrimeiro())
        Assert.Equal("Gama", temporario.RazaoSocial)
        ' made definitive as customer 40000 (cCliente numbers up to 50000)
        temporario.CodigoDefinitivo = 40000
        Assert.True(temporario.Alterar(2, 1))
        Assert.True(temporario.LocalizarCodigo(2, 1))
        Assert.Equal(40000, temporario.CodigoDefinitivo)
        Assert.True(temporario.Excluir(2, 1))
        ' The first call removed the record, so the second returns False. The two rows of company
        ' 1 remain.
        Assert.False(temporario.Excluir(2, 1))
        Assert.Equal(2, temporario.MontaDS("SELECT * FROM ClienteTemporario").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub VeiculoCliente_CadastroEProximoCodigo()
        Dim veiculo As New cVeiculoCliente()
        ' The key is client code plus vehicle code. Client 10 has vehicles 1 and 2, and client 20
        ' has vehicle 1.
        For Each item As Object() In {New Object() {10, 1S, "Caminhao"}, New Object() {10, 2S, "Carreta"}, New Object() {20, 1S, "Van"}}
            veiculo = New cVeiculoCliente With {.CodigoCliente = item(0), .CodigoVeiculo = item(1), .Nome = item(2), .Ano = 2020, .Cor = "Branco",
                .PlacaLetra = "ABC", .PlacaNumero = 1234}
            Assert.True(veiculo.Incluir())
        Next
        ' Client 10's highest vehicle code is 2, so the next is 3. Client 99 has none, giving 1.
        Assert.Equal(3, veiculo.LocalizarProximoCodigo(10))
        Assert.Equal(1, veiculo.LocalizarProximoCodigo(99))
        Assert.True(veiculo.LocalizarNome(10, "Carreta"))
        Assert.Equal(2S, veiculo.CodigoVeiculo)
        ' Navigation crosses clients: after Carreta, client 10's last vehicle, comes Van of client
        ' 20.
        Assert.True(veiculo.LocalizarProximo())
        Assert.Equal("Van", veiculo.Nome)
        Assert.False(veiculo.LocalizarProximo())
        Assert.True(veiculo.LocalizarAnterior())
        Assert.Equal("Carreta", veiculo.Nome)
        Assert.True(veiculo.LocalizarPrimeiro())
        Assert.False(veiculo.LocalizarAnterior())
        Assert.True(veiculo.LocalizarUltimo())
        Assert.Equal(20, veiculo.CodigoCliente)
        veiculo.Cor = "Prata"
        ' Only Cor is changed. PlacaNumero, a Short, keeps 1234 through the update.
        Assert.True(veiculo.Alterar(20, 1))
        Assert.True(veiculo.LocalizarCodigo(20, 1))
        Assert.Equal("Prata", veiculo.Cor)
        Assert.Equal(1234S, veiculo.PlacaNumero)
        Assert.True(veiculo.Excluir(20, 1))
        Assert.False(veiculo.LocalizarCodigo(20, 1))
        Assert.Equal(2, veiculo.MontaDS("SELECT * FROM VeiculoCliente").Tables(0).Rows.Count)
        ' A fleet of 52 vehicles: the next and the previous one lie past the first 50 rows.
        For codigo As Short = 1 To 52
            ' PlacaNumero takes the Short loop counter, so each vehicle of the fleet gets its own
            ' plate number.
            Assert.True(New cVeiculoCliente With {.CodigoCliente = 30, .CodigoVeiculo = codigo, .Nome = "Frota " & codigo, .Ano = 2021, .Cor = "Azul",
                .PlacaLetra = "XYZ", .PlacaNumero = codigo}.Incluir())
        Next
        ' Vehicle 52 follows 50 earlier rows of client 30, and vehicle 1 sits at the start of that
        ' run. Both steps must still land on the neighbouring code.
        Assert.True(veiculo.LocalizarCodigo(30, 51))
        Assert.True(veiculo.LocalizarProximo())
        Assert.Equal(52S, veiculo.CodigoVeiculo)
        Assert.True(veiculo.LocalizarCodigo(30, 2))
        Assert.True(veiculo.LocalizarAnterior())
        Assert.Equal(1S, veiculo.CodigoVeiculo)
        Assert.Equal("", Falhas())
    End Sub

    <Fact>
    Public Sub Convenio_Cadastro()
        Dim convenio As New cConvenio()
        For Each item As Object() In {New Object() {1S, "Frota"}, New Object() {2S, "Prefeitura"}, New Object() {3S, "Cooperativa"}}
            convenio.Codigo = item(0) : convenio.Nome = item(1)
            Assert.True(convenio.Incluir())
        Next
        ' One object is reused for the three inserts, and the key is Codigo alone.
        Assert.True(convenio.LocalizarNome("Prefeitura"))
        Assert.Equal(2S, convenio.Codigo)
        ' Records follow code order: Frota, Prefeitura, Cooperativa.
        Assert.True(convenio.LocalizarPrimeiro())
        Assert.False(convenio.LocalizarAnterior())
        Assert.True(convenio.LocalizarProximo())
        Assert.Equal("Prefeitura", convenio.Nome)
        Assert.True(convenio.LocalizarUltimo())
        Assert.False(convenio.LocalizarProximo())
        convenio.Nome = "Cooperativa Agro"
        ' The new name is saved on code 3, loaded by LocalizarUltimo.
        Assert.True(convenio.Alterar(3))
        Assert.True(convenio.LocalizarCodigo(3))
        Assert.Equal("Cooperativa Agro", convenio.Nome)
        Assert.True(convenio.Excluir(3))
        Assert.False(convenio.LocalizarCodigo(3))
        Assert.Equal(2, convenio.MontaDS("SELECT * FROM Convenio").Tables("Convenio").Rows.Count)
        Assert.Equal("", Falhas())
    End Sub

    <Fact>
    Public Sub DescontoPersonalizado_CadastroClienteEProduto()
        Dim desconto As New cMovDescontoPersonalizado()
        For Each item As Integer() In {New Integer() {10, 100}, New Integer() {10, 200}, New Integer() {20, 100}}
            ' PrecoFixo has three decimal places and is read back exactly below.
            desconto = New cMovDescontoPersonalizado With {.CodigoCliente = item(0), .CodigoProduto = item(1), .PercentualaDescontar = 2.5D,
                .ValoraDescontar = 0.1D, .Desconto = True, .PrecoFixo = 5.899D, .PrecoParaECF = 5.9D}
            Assert.True(desconto.Incluir())
        Next
        ' ExisteProduto takes only a product code. Product 200 appears for client 10, and 999 for
        ' no client.
        Assert.True(desconto.ExisteProduto(200))
        Assert.False(desconto.ExisteProduto(999))
        ' LocalizarCliente takes client and product. Client 20 has product 100 only.
        Assert.True(desconto.LocalizarCliente(10, 200))
        Assert.Equal(5.899D, desconto.PrecoFixo)
        Assert.True(desconto.Desconto)
        Assert.False(desconto.LocalizarCliente(20, 200))
        ' Records follow client, then product: (10,100), (10,200), (20,100). Two steps from the
        ' first reach client 20, and one step back gives product 200 of client 10.
        Assert.True(desconto.LocalizarPrimeiro())
        Assert.False(desconto.LocalizarAnterior())
        Assert.True(desconto.LocalizarProximo())
        Assert.True(desconto.LocalizarProximo())
        Assert.Equal(20, desconto.CodigoCliente)
        Assert.False(desconto.LocalizarProximo())
        Assert.True(desconto.LocalizarAnterior())
        Assert.Equal(200, desconto.CodigoProduto)
        Assert.True(desconto.LocalizarUltimo())
        desconto.PercentualaDescontar = 3D
        ' The percentage is saved on client 20, product 100, loaded by LocalizarUltimo.
        Assert.True(desconto.Alterar(20, 100))
        Assert.True(desconto.LocalizarCodigo(20, 100))
        Assert.Equal(3D, desconto.PercentualaDescontar)
        Assert.True(desconto.Excluir(20, 100))
        Assert.False(desconto.LocalizarCodigo(20, 100))
        ' Two of the three rows remain.
        Assert.Equal(2, desconto.MontaDS("SELECT * FROM Movimento_Desconto_Personalizado").Tables(0).Rows.Count)
        Assert.Equal("", Falhas())
    End Sub

    <Fact>
    Public Sub DescontoPersonalizado_NavegaEntreMuitosProdutosDoCliente()
        ' Twenty-five products give client 30 a long run of rows. Stepping forward from product 22
        ' must reach 23, and stepping back from product 3 must reach 2.
        For produto As Integer = 1 To 25
            Assert.True(New cMovDescontoPersonalizado With {.CodigoCliente = 30, .CodigoProduto = produto, .PercentualaDescontar = 1D, .ValoraDescontar = 0D,
                .Desconto = True, .PrecoFixo = 0D, .PrecoParaECF = 0D}.Incluir())
        Next
        Dim desconto As New cMovDescontoPersonalizado()
        Assert.True(desconto.LocalizarCodigo(30, 22))
        Assert.True(desconto.LocalizarProximo())
        Assert.Equal(23, desconto.CodigoProduto)
        Assert.True(desconto.LocalizarCodigo(30, 3))
        Assert.True(desconto.LocalizarAnterior())
        Assert.Equal(2, desconto.CodigoProduto)
        Assert.Equal("", Falhas())
    End Sub

End Class
