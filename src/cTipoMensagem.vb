''' <summary>
''' Sets the table name TipoMensagem in InicializaVariaveis; everything else is inherited from
''' CadastroDLL.cBaseCadastro.
''' </summary>
Public Class cTipoMensagem
    Inherits CadastroDLL.cBaseCadastro

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub InicializaVariaveis()

        NomeTabela = "TipoMensagem"

    End Sub

End Class
