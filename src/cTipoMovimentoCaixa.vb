''' <summary>
''' Sets the table name TipoMovimentoCaixa in InicializaVariaveis; everything else is inherited from
''' CadastroDLL.cBaseCadastro.
''' </summary>
Public Class cTipoMovimentoCaixa
    Inherits CadastroDLL.cBaseCadastro

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub InicializaVariaveis()

        NomeTabela = "TipoMovimentoCaixa"

    End Sub

End Class
