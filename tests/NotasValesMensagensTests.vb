' E-mails received and to send, and the messages between companies.
Public Class NotasValesMensagensTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' Inserts a received e-mail under the given identifier and subject, with every other field
    ''' fixed.
    ''' </summary>
    Private Shared Sub Recebido(ByVal pIdentificador As String, ByVal pAssunto As String)
        Dim e As New cEmailRecebido With {.Identificador = pIdentificador, .Remetente = "Posto", .Destinatario = "Escritorio", .EmailRemetente = "posto@example.com",
            .EmailDestinatario = "escritorio@example.com", .Assunto = pAssunto, .Mensagem = "Segue o fechamento", .RecebidoEm = "01/06/2024 10:00:00", .PostadoEm = "01/06/2024 09:59:00", .IPRemetente = "10.0.0.1"}
        Assert.True(e.Incluir())
    End Sub

    <Fact>
    Public Sub EmailRecebido_Cadastro()
        ' Identifiers go in out of order, and the browse still follows identifier order A-1, B-2,
        ' C-3.
        Recebido("B-2", "Segundo")
        Recebido("A-1", "Primeiro")
        Recebido("C-3", "Caixa D'Oeste")
        Dim e As New cEmailRecebido()
        Assert.True(e.LocalizarPrimeiro())
        Assert.Equal("A-1", e.Identificador)
        Assert.False(e.LocalizarAnterior())
        Assert.True(e.LocalizarProximo())
        Assert.Equal("Segundo", e.Assunto)
        ' An empty argument to LocalizarUltimo still reaches the last identifier.
        Assert.True(e.LocalizarUltimo(""))
        Assert.Equal("C-3", e.Identificador)
        Assert.False(e.LocalizarProximo())
        Assert.True(e.LocalizarAnterior())
        Assert.Equal("B-2", e.Identificador)
        Assert.True(e.LocalizarPrimeiro())
        Assert.Equal("A-1", e.Identificador)

        ' The subject containing an apostrophe reads back unchanged. The read flag starts False
        ' and is saved by Alterar, and altering an unknown identifier fails.
        Assert.True(e.LocalizarCodigo("C-3"))
        Assert.Equal("Caixa D'Oeste", e.Assunto)
        Assert.False(e.EmailLido)
        Assert.False(e.LocalizarCodigo("Z-9"))
        e.EmailLido = True
        Assert.True(e.Alterar("C-3"))
        Assert.True(e.LocalizarCodigo("C-3"))
        Assert.True(e.EmailLido)
        Assert.False(e.Alterar("Z-9"))
        ' A repeated delete returns False, and two of the three rows remain.
        Assert.True(e.Excluir("A-1"))
        Assert.False(e.Excluir("A-1"))
        Assert.Equal(2, e.MontaDS("SELECT * FROM EmailRecebido").Tables("EmailRecebido").Rows.Count)
        Assert.True(New cEmailRecebido With {.Identificador = "D-4", .Assunto = "Sem remetente"}.Incluir())   ' unset texts: stored as NULL
        Assert.True(e.LocalizarCodigo("D-4"))
        Assert.Equal("Sem remetente", e.Assunto)
        ' A text field left unset reads back as Nothing.
        Assert.Null(e.IPRemetente)
        Assert.Empty(Mensagens)
    End Sub

    ''' <summary>
    ''' Inserts a sent e-mail for the given company. Incluir fills in Numero, and the object is
    ''' returned so the caller can read it.
    ''' </summary>
    Private Shared Function Enviar(ByVal pEmpresa As Short, ByVal pEnviado As Boolean) As cEmailEnviado
        Dim e As New cEmailEnviado With {.Empresa = pEmpresa, .Remetente = "Posto", .EmailDestinatario = "contador@example.com", .Assunto = "Fechamento", .Mensagem = "Anexo", .CriadoEm = "01/06/2024", .EmailEnviado = pEnviado}
        Assert.True(e.Incluir())
        Return e
    End Function

    <Fact>
    Public Sub EmailEnviado_ProximoRegistroEPendentes()
        Dim e As New cEmailEnviado()
        ' Numbers count per company as highest plus one, or 1 when the company has none. Company
        ' 2, holding 1 and 2, gets 3, and company 3 gets 1.
        Assert.Equal(1, e.ProximoRegistro(2))
        Assert.False(e.ExisteEmailEnviar())
        Assert.Equal(1, Enviar(2, True).Numero)
        Assert.Equal(2, Enviar(2, False).Numero)
        Assert.Equal(1, Enviar(1, True).Numero)
        Assert.Equal(3, e.ProximoRegistro(2))
        Assert.Equal(2, e.ProximoRegistro(1))
        Assert.Equal(1, e.ProximoRegistro(3))
        Enviar(1, False)

        ' The pending e-mail of the lowest company and number comes first.
        Dim p As New cEmailEnviado()
        ' ExisteEmailEnviar loads the pending e-mail into the object, so Alterar can mark it sent.
        ' The next call then moves on to company 2's number 2, and with none left it returns
        ' False.
        Assert.True(p.ExisteEmailEnviar())
        Assert.Equal(1S, p.Empresa)
        Assert.Equal(2, p.Numero)
        p.EmailEnviado = True
        Assert.True(p.Alterar(1, 2))
        Assert.True(p.ExisteEmailEnviar())
        Assert.Equal(2S, p.Empresa)
        p.EmailEnviado = True
        Assert.True(p.Alterar(2, 2))
        Assert.False(New cEmailEnviado().ExisteEmailEnviar())
    End Sub

    <Fact>
    Public Sub MovimentoMensagem_MudaSequenciaGeralLocal()
        Dim m As New cMovimentoMensagem With {.GrupoEmpresa = 1, .EmpresaGeral = 10, .EmpresaLocal = 1, .CodigoRemetente = 3, .EmpresaGeralDestinatario = 20, .CodigoDestinatario = 4,
            .Assunto = "Preços", .Mensagem = "Novo preço da gasolina", .CriadoEm = #6/1/2024 10:30:00 AM#, .Status = "N"}
        ' On an empty table both sequences start at 1 for this sender and recipient.
        m.MudaSequenciaGeralLocal(1, 10, 1, 3, 20, 4)
        Assert.Equal(1, m.CodigoSequenciaGeral)
        Assert.Equal(1, m.CodigoSequenciaLocal)
        Assert.True(m.Incluir())
        ' The second insert is stored with both sequences at 2, as the lookup with (2, 2) below
        ' confirms.
        Assert.True(m.Incluir())
        Assert.Equal(2, m.CodigoSequenciaLocal)

        Dim l As New cMovimentoMensagem()
        Assert.True(l.LocalizarCodigo(1, 10, 1, 3, 20, 4, 2, 2))
        Assert.Equal("Novo preço da gasolina", l.Mensagem)
        ' The creation time keeps its time of day.
        Assert.Equal(#6/1/2024 10:30:00 AM#, l.CriadoEm)
        Assert.False(l.LocalizarCodigo(1, 10, 1, 3, 20, 4, 3, 3))

        ' The general sequence comes from the row with the highest local one.
        l.CodigoSequenciaGeral = 12
        ' Alterar moves the general sequence of row (2, 2) to 12, so the row is then found as (12,
        ' 2).
        Assert.True(l.Alterar(1, 10, 1, 3, 20, 4, 2, 2))
        Assert.True(l.LocalizarCodigo(1, 10, 1, 3, 20, 4, 12, 2))
        Assert.Equal(#6/1/2024 10:30:00 AM#, l.CriadoEm)
        ' The next numbers are 12 + 1 = 13 and 2 + 1 = 3. A recipient with no rows starts again at
        ' 1 and 1.
        l.MudaSequenciaGeralLocal(1, 10, 1, 3, 20, 4)
        Assert.Equal(13, l.CodigoSequenciaGeral)
        Assert.Equal(3, l.CodigoSequenciaLocal)
        l.MudaSequenciaGeralLocal(1, 10, 1, 3, 20, 5)
        Assert.Equal(1, l.CodigoSequenciaGeral)
        Assert.Equal(1, l.CodigoSequenciaLocal)
    End Sub

End Class
