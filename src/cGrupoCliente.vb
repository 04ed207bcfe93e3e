Partial Public Class cGrupoCliente
    Inherits cBaseCadastro

   ''' <summary>
   ''' Only assigns the inherited NomeTabela, naming the GrupoCliente table.
   ''' </summary>
   Public Overrides Sub InicializaVariaveis()

      NomeTabela = "GrupoCliente"

   End Sub

End Class
