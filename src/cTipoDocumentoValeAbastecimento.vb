''' <summary>
''' Sets the table name TipoDocumentoValeAbastecimento in InicializaVariaveis; all other behavior
''' comes from CadastroDLL.cBaseCadastro.
''' </summary>
Public Class cTipoDocumentoValeAbastecimento
    Inherits CadastroDLL.cBaseCadastro

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub InicializaVariaveis()

        NomeTabela = "TipoDocumentoValeAbastecimento"

    End Sub
End Class
