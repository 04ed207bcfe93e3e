' cBanco and the code-and-name registers of cBaseCadastro.
Public Class BancoTests
    Inherits BaseDeTeste

    Private Shared Function NovoBanco(ByVal pCodigo As Short, ByVal pNome As String) As cBanco
        Dim banco As New cBanco With {.Codigo = pCodigo, .Nome = pNome}
        Assert.True(banco.Incluir())
        Return banco
    End Function

    <Fact>
    Public Sub Banco_CadastroCompleto()
        NovoBanco(1, "Banco do Brasil")
        NovoBanco(341, "Itau D'Oeste")
        NovoBanco(104, "Caixa")
        Dim banco As New cBanco()
        Assert.True(banco.LocalizarNome("Itau D'Oeste"))
        Assert.Equal(CShort(341), banco.Codigo)
        Assert.True(banco.LocalizarPrimeiro())
        Assert.Equal(CShort(1), banco.Codigo)
        Assert.True(banco.LocalizarProximo())
        Assert.Equal("Caixa", banco.Nome)
        Assert.True(banco.LocalizarUltimo())
        Assert.Equal(CShort(341), banco.Codigo)
        Assert.False(banco.LocalizarProximo())
        Assert.True(banco.LocalizarAnterior())
        Assert.Equal(CShort(104), banco.Codigo)
        banco.Nome = "Caixa Economica"
        Assert.True(banco.Alterar(104))
        Assert.True(banco.LocalizarCodigo(104))
        Assert.Equal("Caixa Economica", banco.Nome)
        Assert.True(banco.Excluir(104))
        Assert.False(banco.LocalizarCodigo(104))
        Assert.Equal(2, banco.MontaDS("SELECT Codigo, Nome FROM Bancos").Tables("Bancos").Rows.Count)
    End Sub

    <Fact>
    Public Sub Banco_CodigoInexistente()
        NovoBanco(1, "Banco do Brasil")
        Dim banco As New cBanco()
        Assert.False(banco.LocalizarCodigo(999))
        Assert.True(banco.LocalizarPrimeiro())
        Assert.False(banco.LocalizarAnterior())
    End Sub

    <Fact>
    Public Sub BaseCadastro_SubclasseUsaSuaTabela()
        Dim tipo As New cTipoMensagem With {.Codigo = 1, .Nome = "Aviso"}
        Assert.True(tipo.Incluir())
        tipo.Codigo = 2 : tipo.Nome = "Cobranca"
        Assert.True(tipo.Incluir())
        Assert.True(tipo.LocalizarPrimeiro())
        Assert.True(tipo.LocalizarProximo())
        Assert.Equal("Cobranca", tipo.Nome)
        Assert.False(tipo.LocalizarProximo())
        Assert.Equal(2L, Consulta(PastaDados & "sgp_data.mdb", "SELECT COUNT(*) FROM TipoMensagem"))
        Assert.Equal(0L, Consulta(PastaDados & "sgp_data.mdb", "SELECT COUNT(*) FROM Grupo"))
    End Sub

End Class
