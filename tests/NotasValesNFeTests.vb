' Invoices (NF and NFe): NFe records, cancelled and voided numbers, invoice items and headers,
' NFe/receipt links and the stored NFe XML.
Public Class NotasValesNFeTests
    Inherits BaseDeTeste

    <Fact>
    Public Sub NFe_Cadastro()
        ' The key is company, series and number. The lot, reception and protocol values are Long
        ' and must round-trip whole.
        Dim n As New cMovimentoNFe With {.Empresa = 1, .Serie = "1", .Numero = 10, .NumeroNFe = "35240612345678000190550010000000101", .NumeroLote = 5, .NumeroRecepcao = 351000012345678, .NumeroProtocolo = 135240001234567, .EtapaConcluida = 2, .Data = #6/1/2024#}
        Assert.True(n.Incluir())
        ' Reusing the object with a new number and lot inserts a second record.
        n.Numero = 11 : n.NumeroLote = 6
        Assert.True(n.Incluir())
        Dim c As New cMovimentoNFe()
        Assert.True(c.LocalizarCodigo(1, "1", 10))
        Assert.Equal("35240612345678000190550010000000101", c.NumeroNFe)
        Assert.Equal(5, c.NumeroLote)
        Assert.Equal(135240001234567L, c.NumeroProtocolo)   ' 15-digit numbers, as the authority gives them
        Assert.Equal(351000012345678L, c.NumeroRecepcao)
        Assert.Equal(#6/1/2024#, c.Data)
        ' Alterar saves the new stage and protocol under the same key.
        c.EtapaConcluida = 3 : c.NumeroProtocolo = 99
        Assert.True(c.Alterar(1, "1", 10))
        Assert.True(c.LocalizarCodigo(1, "1", 10))
        Assert.Equal(3S, c.EtapaConcluida)
        Assert.Equal(99L, c.NumeroProtocolo)
        Assert.False(c.LocalizarCodigo(1, "1", 99))
        ' A repeated delete returns False, leaving only the first record.
        Assert.True(c.Excluir(1, "1", 11))
        Assert.False(c.Excluir(1, "1", 11))
        Assert.Equal(1, c.MontaDS("SELECT * FROM MovimentoNFe").Tables("MovimentoNFe").Rows.Count)
    End Sub

    <Fact>
    Public Sub NFeSaidaCancelada_CadastroENavegacao()
        ' Keys go in out of order: numbers 12 and 10 on one date and 11 on a later date.
        For Each chave As Object() In {New Object() {#6/1/2024#, 12}, New Object() {#6/3/2024#, 11}, New Object() {#6/1/2024#, 10}}
            Dim novo As New cMovimentoNFeSaidaCancelada With {.Empresa = 1, .Data = chave(0), .Serie = "1", .Numero = chave(1), .DataCancelamento = #6/5/2024#, .Justificativa = "Erro de digitacao", .NumeroNFe = "3524", .NumeroLote = 1, .NumeroRecepcao = 2, .NumeroProtocolo = 135240001234567}
            Assert.True(novo.Incluir())
        Next
        Dim c As New cMovimentoNFeSaidaCancelada With {.Empresa = 1}
        ' The browse orders by date, then by number: 10, 12, then the later date's 11. So
        ' LocalizarUltimo lands on 11 even though its number is the lowest, and company 2 has no
        ' records.
        Assert.True(c.LocalizarPrimeiro())
        Assert.Equal(10, c.Numero)
        Assert.True(c.LocalizarProximo())
        Assert.Equal(12, c.Numero)
        Assert.True(c.LocalizarProximo())
        Assert.Equal(#6/3/2024#, c.Data)
        Assert.False(c.LocalizarProximo())
        Assert.True(c.LocalizarAnterior())
        Assert.Equal(12, c.Numero)
        Assert.True(c.LocalizarUltimo(1))
        Assert.Equal(11, c.Numero)
        Assert.False(c.LocalizarUltimo(2))
        ' The date is part of the key, so the same series and number on another date finds
        ' nothing.
        Assert.True(c.LocalizarCodigo(1, #6/1/2024#, "1", 12))
        Assert.Equal(#6/5/2024#, c.DataCancelamento)
        Assert.Equal(135240001234567L, c.NumeroProtocolo)
        c.Justificativa = "Cliente errado"
        Assert.True(c.Alterar(1, #6/1/2024#, "1", 12))
        Assert.True(c.LocalizarCodigo(1, #6/1/2024#, "1", 12))
        Assert.Equal("Cliente errado", c.Justificativa)
        Assert.False(c.LocalizarCodigo(1, #6/2/2024#, "1", 12))
        Assert.True(c.Excluir(1, #6/1/2024#, "1", 12))
        Assert.False(c.Excluir(1, #6/1/2024#, "1", 12))
        Assert.Equal(2, c.MontaDS("SELECT * FROM MovimentoNFeSaidaCancelada").Tables(0).Rows.Count)
        ' A cancellation saved without its date stores NULL and reads back as the empty date.
        Assert.True(New cMovimentoNFeSaidaCancelada With {.Empresa = 1, .Data = #6/4/2024#, .Serie = "1", .Numero = 13, .Justificativa = "Sem data"}.Incluir())
        Assert.True(c.LocalizarCodigo(1, #6/4/2024#, "1", 13))
        Assert.Equal(Date.MinValue, c.DataCancelamento)
        Assert.Equal("Sem data", c.Justificativa)
    End Sub

    <Fact>
    Public Sub NFeSaidaCancelada_NavegaEntreMaisDe55NoMesmoDia()
        ' Sixty numbers share one date. The walk goes forward from 1 to 60 and back down to 1,
        ' failing at each end, so no step skips or repeats past the 55th row.
        For numero As Integer = 1 To 60
            Assert.True(New cMovimentoNFeSaidaCancelada With {.Empresa = 1, .Data = #6/1/2024#, .Serie = "1", .Numero = numero, .DataCancelamento = #6/5/2024#, .Justificativa = "Erro"}.Incluir())
        Next
        Dim c As New cMovimentoNFeSaidaCancelada With {.Empresa = 1}
        Assert.True(c.LocalizarPrimeiro())
        For numero As Integer = 2 To 60
            Assert.True(c.LocalizarProximo())
            Assert.Equal(numero, c.Numero)
        Next
        Assert.False(c.LocalizarProximo())
        For numero As Integer = 59 To 1 Step -1
            Assert.True(c.LocalizarAnterior())
            Assert.Equal(numero, c.Numero)
        Next
        Assert.False(c.LocalizarAnterior())
    End Sub

    <Fact>
    Public Sub NFeSaidaInutilizada_CadastroENavegacao()
        ' 21 is inserted before 20. Each protocol is the number plus a fixed amount, so 21 reads
        ' back ending in 521.
        For Each numero As Integer In {21, 20}
            Dim novo As New cMovimentoNFeSaidaInutilizada With {.Empresa = 1, .Data = #6/2/2024#, .Serie = "1", .Numero = numero, .DataInutilizacao = #6/2/2024#, .Justificativa = "Salto de numeracao", .NumeroNFe = "3524", .NumeroProtocolo = numero + 135240001234500}
            Assert.True(novo.Incluir())
        Next
        Dim c As New cMovimentoNFeSaidaInutilizada With {.Empresa = 1}
        ' Within the date the browse goes by number: 20 first, then 21, then False. Going back, it
        ' returns to 20 and then gives False.
        Assert.True(c.LocalizarPrimeiro())
        Assert.Equal(20, c.Numero)
        Assert.True(c.LocalizarProximo())
        Assert.Equal(135240001234521L, c.NumeroProtocolo)
        Assert.False(c.LocalizarProximo())
        Assert.True(c.LocalizarAnterior())
        Assert.Equal(20, c.Numero)
        Assert.False(c.LocalizarAnterior())
        Assert.True(c.LocalizarUltimo(1))
        Assert.Equal(21, c.Numero)
        ' Alterar saves stage 4. The series is part of the key, so series 2 finds nothing.
        c.EtapaConcluida = 4
        Assert.True(c.Alterar(1, #6/2/2024#, "1", 21))
        Assert.True(c.LocalizarCodigo(1, #6/2/2024#, "1", 21))
        Assert.Equal(4S, c.EtapaConcluida)
        Assert.False(c.LocalizarCodigo(1, #6/2/2024#, "2", 21))
        ' After 21 is deleted, only 20 remains.
        Assert.True(c.Excluir(1, #6/2/2024#, "1", 21))
        Assert.False(c.Excluir(1, #6/2/2024#, "1", 21))
        Assert.Equal(1, c.MontaDS("SELECT * FROM MovimentoNFeSaidaInutilizada").Tables(0).Rows.Count)
        ' A number not yet voided has no voiding date (stored as NULL): it is read back whole.
        Assert.True(New cMovimentoNFeSaidaInutilizada With {.Empresa = 1, .Data = #6/2/2024#, .Serie = "1", .Numero = 22, .Justificativa = "Pendente", .NumeroNFe = "3525", .NumeroProtocolo = 7}.Incluir())
        Assert.True(c.LocalizarCodigo(1, #6/2/2024#, "1", 22))
        Assert.Equal(Date.MinValue, c.DataInutilizacao)
        Assert.Equal("Pendente", c.Justificativa)
        Assert.Equal(7L, c.NumeroProtocolo)
        ' More than 55 numbers: the browse still finds the neighbours of a record past the 55th row.
        For numero As Integer = 100 To 159
            Assert.True(New cMovimentoNFeSaidaInutilizada With {.Empresa = 1, .Data = #6/3/2024#, .Serie = "1", .Numero = numero, .DataInutilizacao = #6/3/2024#, .Justificativa = "Salto", .NumeroNFe = "3526"}.Incluir())
        Next
        ' Numbers 100 to 159 sit on a later date than 22. The step back from 100 crosses the date
        ' to 22, and the step forward from 158, past the 55th row of that date, reaches 159.
        Assert.True(c.LocalizarCodigo(1, #6/3/2024#, "1", 100))
        Assert.True(c.LocalizarAnterior())
        Assert.Equal(22, c.Numero)
        Assert.True(c.LocalizarCodigo(1, #6/3/2024#, "1", 158))
        Assert.True(c.LocalizarProximo())
        Assert.Equal(159, c.Numero)
    End Sub

    ''' <summary>
    ''' Inserts one output item of company 1, series 1. The product code is 100 plus the order, and
    ''' the total is 2 × 5.5 = 11.
    ''' </summary>
    Private Shared Sub Item(ByVal pData As Date, ByVal pNumero As Integer, ByVal pOrdem As Short, ByVal pDocumento As String)
        Dim i As New cMovimentoNotaFiscalSaidaItem With {.Empresa = 1, .Data = pData, .Serie = "1", .Numero = pNumero, .Ordem = pOrdem, .CodigoProduto = 100 + pOrdem,
            .Quantidade = 2D, .PrecoVenda = 5.5D, .Total = 11D, .TipoCombustivel = "G", .CFOP = "5656", .CodigoDocumento = pDocumento}
        Assert.True(i.Incluir())
    End Sub

    <Fact>
    Public Sub NotaFiscalSaidaItem_CadastroENavegacaoPorTipo()
        ' Invoice 10 has two items. The True browse covers only document 55 rows, and False takes
        ' the others, here document 01 of invoice 5.
        Item(#6/1/2024#, 10, 1, "55")
        Item(#6/1/2024#, 10, 2, "55")
        Item(#6/2/2024#, 11, 1, "55")
        Item(#6/1/2024#, 5, 1, "01")
        Dim i As New cMovimentoNotaFiscalSaidaItem With {.Empresa = 1}
        Assert.True(i.LocalizarPrimeiro(True))
        Assert.Equal(10, i.Numero)
        ' The browse steps per invoice. From 10 it goes to 11, and back from 11 it lands on
        ' invoice 10's first item, not its second.
        Assert.True(i.LocalizarProximo(True))
        Assert.Equal(11, i.Numero)
        Assert.False(i.LocalizarProximo(True))
        Assert.True(i.LocalizarAnterior(True))
        Assert.Equal(10, i.Numero)
        Assert.Equal(1S, i.Ordem)
        Assert.False(i.LocalizarAnterior(True))
        Assert.True(i.LocalizarPrimeiro(False))
        Assert.Equal("01", i.CodigoDocumento)
        Assert.True(i.LocalizarUltimo(1, True))
        Assert.Equal(#6/2/2024#, i.Data)
        ' The key order is company, date, document, series, number, order. Item 2 of invoice 10
        ' holds product 100 + 2 = 102.
        Assert.True(i.LocalizarCodigo(1, #6/1/2024#, "55", "1", 10, 2))
        Assert.Equal(102, i.CodigoProduto)
        Assert.Equal(11D, i.Total)
        i.Cancelado = True
        Assert.True(i.Alterar(1, #6/1/2024#, "55", "1", 10, 2))
        Assert.True(i.LocalizarCodigo(1, #6/1/2024#, "55", "1", 10, 2))
        Assert.True(i.Cancelado)
        ' The document code is part of the key, so document 01 with the same number and order
        ' finds nothing.
        Assert.False(i.LocalizarCodigo(1, #6/1/2024#, "01", "1", 10, 2))
        ' Deleting item 2 leaves three item rows.
        Assert.True(i.Excluir(1, #6/1/2024#, "55", "1", 10, 2))
        Assert.False(i.Excluir(1, #6/1/2024#, "55", "1", 10, 2))
        Assert.Equal(3, i.MontaDS("SELECT * FROM MovimentoNotaFiscalSaidaItem").Tables(0).Rows.Count)
        ' More than 100 invoices on one day: the browse still finds the neighbours past the 100th row.
        For numero As Integer = 20 To 120
            Item(#6/2/2024#, numero, 1, "55")
        Next
        Item(#6/3/2024#, 200, 1, "55")
        Assert.True(i.LocalizarCodigo(1, #6/2/2024#, "55", "1", 11, 1))
        Assert.True(i.LocalizarAnterior(True))
        Assert.Equal(10, i.Numero)
        Assert.True(i.LocalizarCodigo(1, #6/2/2024#, "55", "1", 120, 1))
        Assert.True(i.LocalizarProximo(True))
        Assert.Equal(200, i.Numero)
    End Sub

    <Fact>
    Public Sub NotaFiscalSaidaCabecalho_NotasDoClienteEProximoNumero()
        ' Three headers: document 55 numbers 41 and 42 for clients 5 and 6, and document 01 number
        ' 7 for client 5.
        For Each nota As Object() In {New Object() {"55", 41, 5}, New Object() {"55", 42, 6}, New Object() {"01", 7, 5}}
            Dim c As New cMovimentoNotaFiscalSaidaCabecalho With {.Empresa = 1, .Data = #6/1/2024#, .Serie = "1", .Numero = nota(1), .CodigoDocumento = nota(0), .CodigoCliente = nota(2),
                .DataEmissao = #6/1/2024#, .HoraSaida = #10:15:00 AM#, .CFOP = "5656", .TotalNota = 100D, .DataDigitacao = #6/1/2024 10:00:00 AM#, .DataAlteracao = #6/1/2024 10:00:00 AM#}
            Assert.True(c.Incluir())
        Next
        Dim n As New cMovimentoNotaFiscalSaidaCabecalho()
        ' ExisteNfCliente counts a client's headers for the company across documents. Client 5 has
        ' two and client 6 one, while an unknown client or company gives zero.
        Assert.Equal(2S, n.ExisteNfCliente(1, 5))
        Assert.Equal(1S, n.ExisteNfCliente(1, 6))
        Assert.Equal(0S, n.ExisteNfCliente(1, 9))
        Assert.Equal(0S, n.ExisteNfCliente(2, 5))
        ' The next number is the highest plus one per company, document and series: 42 + 1 = 43
        ' and 7 + 1 = 8. An unused series starts at 1.
        Assert.Equal(43, n.LocalizarProximoNumero(1, "55", "1"))
        Assert.Equal(8, n.LocalizarProximoNumero(1, "01", "1"))
        Assert.Equal(1, n.LocalizarProximoNumero(1, "55", "2"))
        ' Notes saved without the optional dates (stored as Null), more than 100 of them on one day.
        For numero As Integer = 0 To 101
            ' Iteration 0 writes number 1 on the later date. Iterations 1 to 101 write numbers 1
            ' to 101 on the earlier date, putting more than 100 headers on one day.
            Assert.True(New cMovimentoNotaFiscalSaidaCabecalho With {.Empresa = 1, .Data = If(numero = 0, #6/4/2024#, #6/3/2024#), .Serie = "1", .Numero = Math.Max(numero, 1), .CodigoDocumento = "55", .CnpjCpf = "123"}.Incluir())
        Next
        ' From number 101, past the 100th row of its date, the step forward crosses to the later
        ' date. From number 1 the step back reaches 42, the last document 55 header of the first
        ' date.
        Assert.True(n.LocalizarCodigo(1, #6/3/2024#, "55", "1", 101))
        Assert.Equal("123", n.CnpjCpf)
        Assert.True(n.LocalizarProximo(True))
        Assert.Equal(#6/4/2024#, n.Data)
        Assert.True(n.LocalizarCodigo(1, #6/3/2024#, "55", "1", 1))
        Assert.True(n.LocalizarAnterior(True))
        Assert.Equal(42, n.Numero)
    End Sub

    <Fact>
    Public Sub NFeCupom_LocalizaEExclui()
        ' Coupons 100 and 101 of till 1 both link to NF 10, and coupon 100 of till 2 links to NF
        ' 11. A coupon is found by company, coupon number and till code.
        For Each par As Integer() In {New Integer() {100, 1, 10}, New Integer() {101, 1, 10}, New Integer() {100, 2, 11}}
            Dim c As New cMovimentoNFeCupom With {.Empresa = 1, .NumeroCupom = par(0), .CodigoEcf = par(1), .SerieNF = "1", .NumeroNF = par(2), .DataCupom = #6/1/2024#, .DataNF = #6/2/2024#, .CodigoCliente = 5, .ValorTotal = 12.34D}
            Assert.True(c.Incluir())
        Next
        ' A coupon without an NF series is altered too.
        Assert.True(New cMovimentoNFeCupom With {.Empresa = 1, .NumeroCupom = 100, .CodigoEcf = 2, .NumeroNF = 11, .DataCupom = #6/1/2024#, .DataNF = #6/2/2024#, .CodigoCliente = 5, .ValorTotal = 12.34D}.Alterar(1, 100, 2))
        Dim l As New cMovimentoNFeCupom()
        ' The lookup by coupon and till returns the altered row with NF 11.
        Assert.True(l.LocalizarNumeroCupom(1, 100, 2))
        Assert.Equal(11, l.NumeroNF)
        Assert.Equal(12.34D, l.ValorTotal)
        Assert.Equal(#6/2/2024#, l.DataNF)
        Assert.False(l.LocalizarNumeroCupom(1, 999, 1))
        ' Deleting by NF removes both till 1 coupons linked to NF 10, while till 2's coupon stays.
        ' A repeat finds nothing and returns False.
        Assert.True(l.ExcluirNumeroNF(1, "1", 10))
        Assert.False(l.LocalizarNumeroCupom(1, 101, 1))
        Assert.True(l.LocalizarNumeroCupom(1, 100, 2))
        Assert.False(l.ExcluirNumeroNF(1, "1", 10))
        ' Deleting by coupon succeeds once; the repeat returns False.
        Assert.True(l.ExcluirNumeroCupom(1, 100, 2))
        Assert.False(l.ExcluirNumeroCupom(1, 100, 2))
        ' A coupon saved with no dates yet (stored as Null) is read back whole.
        Assert.True(New cMovimentoNFeCupom With {.Empresa = 1, .NumeroCupom = 102, .CodigoEcf = 1, .CodigoCliente = 7, .ValorTotal = 3.5D}.Incluir())
        Assert.True(l.LocalizarNumeroCupom(1, 102, 1))
        Assert.Equal(Date.MinValue, l.DataCupom)
        Assert.Equal(Date.MinValue, l.DataNF)
        Assert.Equal(7, l.CodigoCliente)
        Assert.Equal(3.5D, l.ValorTotal)
    End Sub

    <Fact>
    Public Sub NFeXml_GravaArquivoNoHD()
        ' The XML text holds non-ASCII characters, so its UTF-8 bytes must round-trip exactly.
        Dim arquivo As String = Path.Combine(Pasta, "nfe10.xml")
        Dim xml() As Byte = Text.Encoding.UTF8.GetBytes("<nfeProc versao=""4.00""><NFe>Ação</NFe></nfeProc>")
        File.WriteAllBytes(arquivo, xml)
        Dim x As New cMovimentoNFeXml With {.Empresa = 1, .Serie = "1", .Numero = 10, .NomeArquivo = arquivo, .Imagem = xml, .Data = #6/1/2024#}
        ' Incluir stores the file name together with the bytes in Imagem.
        Assert.True(x.Incluir())
        Dim outro As String = Path.Combine(Pasta, "nfe11.xml")
        File.WriteAllText(outro, "<nfeProc/>")
        x.Numero = 11 : x.NomeArquivo = outro : x.Imagem = File.ReadAllBytes(outro)
        Assert.True(x.Incluir())

        ' The lookup returns the stored name and bytes equal to the originals.
        Dim l As New cMovimentoNFeXml()
        Assert.True(l.LocalizarCodigo(1, "1", 10))
        Assert.Equal(arquivo, l.NomeArquivo)
        Assert.Equal(xml, CType(l.Imagem, Byte()))
        Assert.False(l.LocalizarCodigo(1, "1", 12))

        ' Overwriting the file with longer text checks that GravaArquivoNoHD rewrites it wholly
        ' from the stored bytes, leaving no tail of the longer text. It also checks that only
        ' record 10's file is touched.
        File.WriteAllText(arquivo, "substituido por outro conteudo, mais longo que o original")
        Assert.True(New cMovimentoNFeXml().GravaArquivoNoHD(1, "1", 10, Pasta))
        Assert.Equal(xml, File.ReadAllBytes(arquivo))
        Assert.Equal("<nfeProc/>", File.ReadAllText(outro))
        ' Written to the given folder, and the original file is left as it is.
        Dim destino As String = Path.Combine(Pasta, "destino")
        Directory.CreateDirectory(destino)
        File.WriteAllText(outro, "editado")
        ' The file is written under its stored name in the target folder, with the stored content
        ' rather than the edited file's.
        Assert.True(New cMovimentoNFeXml().GravaArquivoNoHD(1, "1", 11, destino))
        Assert.Equal("<nfeProc/>", File.ReadAllText(Path.Combine(destino, "nfe11.xml")))
        Assert.Equal("editado", File.ReadAllText(outro))
        x.Data = #6/2/2024#
        ' Alterar updates the date of record 11.
        Assert.True(x.Alterar(1, "1", 11))
        ' With no file name, or a file that is not there, nothing is saved.
        Assert.False(New cMovimentoNFeXml With {.Empresa = 1, .Serie = "1", .Numero = 12, .Imagem = xml}.Incluir())
        x.Numero = 12 : x.NomeArquivo = Path.Combine(Pasta, "falta.xml")
        Assert.False(x.Incluir())
        ' Record 12 was never stored, so there is nothing to write, and none of these failures
        ' leaves a message.
        Assert.False(New cMovimentoNFeXml().GravaArquivoNoHD(1, "1", 12, Pasta))
        Assert.Empty(Mensagens)
    End Sub

End Class
