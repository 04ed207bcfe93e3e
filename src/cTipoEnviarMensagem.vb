''' <summary>
''' Sets the table name TipoEnviarMensagem in InicializaVariaveis; everything else is inherited from
''' CadastroDLL.cBaseCadastro.
''' </summary>
Public Class cTipoEnviarMensagem
    Inherits CadastroDLL.cBaseCadastro

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub InicializaVariaveis()

        NomeTabela = "TipoEnviarMensagem"

    End Sub

End Class
