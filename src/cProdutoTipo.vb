Partial Public Class cProdutoTipo
    Inherits cBaseCadastro

#Region "Métodos"
    ''' <summary>
    ''' Sets the inherited NomeTabela to ProdutoTipo, the only setup done here.
    ''' </summary>
    Public Overrides Sub InicializaVariaveis()
        'Inicializa Classe Base
        NomeTabela = "ProdutoTipo"
    End Sub

#End Region

End Class
