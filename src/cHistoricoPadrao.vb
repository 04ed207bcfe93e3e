Partial Public Class cHistoricoPadrao
    Inherits cBaseCadastro

#Region " Métodos e Funções "

    ''' <summary>
    ''' Assigns the inherited NomeTabela, naming HistoricoPadrao as this class's table.
    ''' </summary>
    Public Overrides Sub InicializaVariaveis()
        NomeTabela = "HistoricoPadrao"
    End Sub

#End Region

End Class
