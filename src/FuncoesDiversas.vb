Option Strict Off
Option Explicit On
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Scripting

''' <summary>
''' Shared state and helpers for database access: the bd* flags pick the SQL dialect, the sql* subs
''' append formatted literals to the shared gSQL string or the sbSQL builder, the Prepara* functions
''' return the same kinds of literals as strings, and ReadINI/WriteINI use the kernel32 profile
''' functions to read and write the settings file.
''' </summary>
Module FuncoesDiversas

#Region "Declarações da API do windows"

    'para poder manipular o arquivo de Configuração INI temos que fazer uso de
    'funções do Windows que estão em um .DLL (kernel32), por isso temos que fazer
    'uma declaração de como a função se comporta e depois que está declarada pode
    'ser invocada normalmente. Vamos entender o que cada item quer dizer:

    'Declare: Início da declaração da API

    'Function: Uma função de API pode ser scripts ou funções, no caso devem
    'ser usados Function.

    'Lib "kernel32": este é o nome de uma DLL que está dentro da pasta system
    'o Windows (á versão 32 bits), podendo ser kernek32 (normalmente),
    'user32, gdi32, advapi32 e outras.

    'Alias "GetPrivateProfileStringA": aqui sim é que temos o nome exato
    'da função dentro da DLL, neste caso alguma DLL para Windows de 32 bits,
    'e é ela que deve ser invocada para funcionar.

    'Key deve conter o nome do parâmetro a ser lido exemplo NOMENOTA1
    'Text deve ser a string a ser gravada
    'Size deve conter o tamanho do Text a ser gravado



#End Region

#Region "Declarações de Constantes"
    ''' <summary>
    ''' The *SB subs fill this builder. Nothing in this module clears it, so the caller must reset
    ''' it between statements.
    ''' </summary>
    Public sbSQL As New StringBuilder()
    ''' <summary>
    ''' The non-SB sql* subs append to this string with +=. Like sbSQL, it is never reset here.
    ''' </summary>
    Public gSQL As String
    Public gArqTxt As FileSystemObject = New FileSystemObjectClass
    ''' <summary>
    ''' Dialect flags. Every formatter below tests bdAccess first and then bdSqlServer, so Access
    ''' wins if both are set. With neither set, the sql* subs append nothing and the Prepara*
    ''' functions return "".
    ''' </summary>
    Public bdAccess As Boolean
    Public bdMySql As Boolean
    Public bdSqlServer As Boolean
    Public bdOracle As Boolean
    ''' <summary>
    ''' ChamaDrive reads its settings from this file through ReadINI.
    ''' </summary>
    Public gNomeArquivoINI As String = "c:\Exemplo.Net\Sgp.ini"
    Public gSenhaBD As String = "<SENHA_BD>"
    Public gSenhaServidorCentralBD As String = "<SENHA_SERVIDOR_CENTRAL_BD>"
    Public gArquivoTMP As TextStream
    Public gDrive As String
    Public gDiretorioData As String
    Public gNomeBancoDados As String
    Public gStringConexao As String
    Public gStringConexaoAzureMobile As String
    Public gStringConexaoCentral As String
    ''' <summary>
    ''' OpenGConn replaces this connection and CloseGConn closes it. The rest of the program shares
    ''' it as the main connection.
    ''' </summary>
    Public gConn As OleDbConnection = Nothing
    Public gConnNuvem As OleDbConnection = Nothing
    Public gConnAzureMobile As SqlConnection = Nothing
    Public gTransaction As OleDbTransaction = Nothing
#End Region


#Region "Funções de Conexão com Banco de Dados"

    ''' <summary>
    ''' Builds a new connection from gStringConexao, which must already hold a connection string,
    ''' and opens it. Any failure is shown in a message box and reported as False instead of being
    ''' thrown.
    ''' </summary>
    Public Function OpenGConn() As Boolean

        OpenGConn = False
        Try
            ' This assignment replaces any previous gConn reference, so close the previous
            ' connection with CloseGConn before calling this again.
            gConn = New OleDbConnection(gStringConexao)
            gConn.Open()
            OpenGConn = True
        Catch
            MessageBox.Show(Err.Description, "Erro: OpenGConn", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as OpenGConn, but with a SqlClient connection built from
    ''' gStringConexaoAzureMobile.
    ''' </summary>
    Public Function OpenGConnAzureMobile() As Boolean

        OpenGConnAzureMobile = False
        Try
            gConnAzureMobile = New SqlConnection(gStringConexaoAzureMobile)
            gConnAzureMobile.Open()
            OpenGConnAzureMobile = True
        Catch
            MessageBox.Show(Err.Description, "Erro: OpenGConnAzureMobile", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Closes and disposes gConn. If gConn is Nothing, the resulting NullReferenceException is
    ''' caught, shown and reported as False.
    ''' </summary>
    Public Function CloseGConn() As Boolean

        CloseGConn = False
        Try
            gConn.Close()
            gConn.Dispose()
            CloseGConn = True
        Catch
            MessageBox.Show(Err.Description, "Erro: CloseGConn", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Counterpart of CloseGConn for gConnAzureMobile, with the same error handling.
    ''' </summary>
    Public Function CloseGConnAzureMobile() As Boolean

        CloseGConnAzureMobile = False
        Try
            gConnAzureMobile.Close()
            gConnAzureMobile.Dispose()
            CloseGConnAzureMobile = True
        Catch
            MessageBox.Show(Err.Description, "Erro: CloseGConnAzureMobile", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function


    ''' <summary>
    ''' Loads the drive, data directory and database name from the LOCAL section of gNomeArquivoINI
    ''' into the globals, then makes them the current drive and directory. Relative paths used
    ''' later, such as the log file name in CriaLogRN, resolve against that directory.
    ''' </summary>
    Public Function ChamaDrive() As String

        Dim secao, chave As String

        Try

            secao = "LOCAL"
            chave = "Drive"

            gDrive = ReadINI(secao, chave, gNomeArquivoINI)

            secao = "LOCAL"
            chave = "Diretorio BD"
            gDiretorioData = ReadINI(secao, chave, gNomeArquivoINI)

            secao = "LOCAL"
            chave = "Nome do Banco de Dados"
            gNomeBancoDados = ReadINI(secao, chave, gNomeArquivoINI)

            ' The drive is set first, so a relative "Diretorio BD" value is resolved on that
            ' drive.
            ChDrive(gDrive)
            ChDir(gDiretorioData)

        Catch
            MessageBox.Show(Err.Description, "Erro: ChamaDrive", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

#End Region

#Region "Funções de Formatação para SQL com Ponteiro"

    ''' <summary>
    ''' Convention shared by all sql* subs. With pDelimitador 1, pString1 is the value and pString2
    ''' is SQL text appended after it. With 2, pString1 is SQL text and pString2 is the value. Any
    ''' other number appends nothing, except in sqlValor and sqlValor4.
    ''' </summary>
    Public Sub sqlBoolean(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        If bdAccess Then

            ' Access takes the text as given, so both branches just concatenate the two strings.
            If pDelimitador = 1 Then

                gSQL += pString1 & pString2

            ElseIf pDelimitador = 2 Then

                gSQL += pString1 & pString2

            End If

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                ' For SQL Server, "True" becomes 1 and any other text, "False" included, becomes
                ' 0. Example: sqlBoolean(2, "Ativo = ", "True") appends "Ativo = 1".
                If pString1 = "True" Then
                    gSQL += CStr(1) & pString2
                Else
                    gSQL += CStr(0) & pString2
                End If

            ElseIf pDelimitador = 2 Then

                If pString2 = "True" Then
                    gSQL += pString1 & "1"
                Else
                    gSQL += pString1 & "0"
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Appends a date-only literal. The strings "00:00:00" and "01/01/0001 00:00:00" are treated as
    ''' an empty date and written as Null. Any other value goes through CDate, which throws on text
    ''' it cannot parse, and that exception reaches the caller.
    ''' </summary>
    Public Sub sqlData(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        If bdAccess Then

            If pDelimitador = 1 Then

                If pString1 = "00:00:00" Or pString1 = "01/01/0001 00:00:00" Then

                    gSQL += "Null" & pString2

                Else

                    ' Access reads #...# literals month first, so day and month are in the
                    ' opposite order from the SQL Server branch below.
                    gSQL += "#" & Format(CDate(pString1), "MM/dd/yyyy") & "#" & pString2

                End If

            ElseIf pDelimitador = 2 Then

                If pString2 = "00:00:00" Or pString2 = "01/01/0001 00:00:00" Then

                    gSQL += pString1 & "Null"

                Else

                    gSQL += pString1 & "#" & Format(CDate(pString2), "MM/dd/yyyy") & "#"

                End If

            End If

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                If pString1 = "00:00:00" Or pString1 = "01/01/0001 00:00:00" Then

                    gSQL += "Null" & pString2

                Else

                    ' SQL Server gets quoted day-first text, which the server converts according
                    ' to its own date format setting.
                    gSQL += "'" & Format(CDate(pString1), "dd/MM/yyyy") & "'" & pString2

                End If

            ElseIf pDelimitador = 2 Then

                If pString2 = "00:00:00" Or pString2 = "01/01/0001 00:00:00" Then

                    gSQL += pString1 & "Null"

                Else

                    gSQL += pString1 & "'" & Format(CDate(pString2), "dd/MM/yyyy") & "'"

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Like sqlData but keeps the time part. Access gets #MM/dd/yyyy HH:mm:ss# and SQL Server gets
    ''' 'dd/MM/yyyy HH:mm:ss', with the same Null sentinels.
    ''' </summary>
    Public Sub sqlDataHora(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        If bdAccess Then

            If pDelimitador = 1 Then

                If pString1 = "00:00:00" Or pString1 = "01/01/0001 00:00:00" Then

                    gSQL += "Null" & pString2

                Else

                    ' CDate runs twice on the same text: once for the date part and once for the
                    ' 24-hour time part.
                    gSQL += "#" & _
                                Format(CDate(pString1), "MM/dd/yyyy") & _
                                " " & _
                                Format(CDate(pString1), "HH:mm:ss") & _
                                "#" & _
                                pString2

                End If

            ElseIf pDelimitador = 2 Then

                If pString2 = "00:00:00" Or pString2 = "01/01/0001 00:00:00" Then

                    gSQL += pString1 & "Null"

                Else

                    gSQL += pString1 & _
                                "#" & _
                                Format(CDate(pString2), "MM/dd/yyyy") & _
                                " " & _
                                Format(CDate(pString2), "HH:mm:ss") & _
                                "#"

                End If

            End If

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                If pString1 = "00:00:00" Or pString1 = "01/01/0001 00:00:00" Then

                    gSQL += "Null" & pString2

                Else

                    gSQL += "'" & _
                                Format(CDate(pString1), "dd/MM/yyyy") & _
                                " " & _
                                Format(CDate(pString1), "HH:mm:ss") & _
                                "'" & _
                                pString2

                End If

            ElseIf pDelimitador = 2 Then

                If pString2 = "00:00:00" Or pString2 = "01/01/0001 00:00:00" Then

                    gSQL += pString1 & "Null"

                Else

                    gSQL += pString1 & _
                                "'" & _
                                Format(CDate(pString2), "dd/MM/yyyy") & _
                                " " & _
                                Format(CDate(pString2), "HH:mm:ss") & _
                                "'"

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Appends a time-only literal. Because "00:00:00" is one of the Null sentinels, a midnight
    ''' value is written as Null.
    ''' </summary>
    Public Sub sqlHora(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        If bdAccess Then

            If pDelimitador = 1 Then

                If pString1 = "00:00:00" Or pString1 = "01/01/0001 00:00:00" Then

                    gSQL += "Null" & pString2

                Else

                    gSQL += "#" & Format(CDate(pString1), "HH:mm:ss") & "#" & pString2

                End If

            ElseIf pDelimitador = 2 Then

                If pString2 = "00:00:00" Or pString2 = "01/01/0001 00:00:00" Then

                    gSQL += pString1 & "Null"

                Else

                    gSQL += pString1 & "#" & Format(CDate(pString2), "HH:mm:ss") & "#"

                End If

            End If

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                If pString1 = "00:00:00" Or pString1 = "01/01/0001 00:00:00" Then

                    gSQL += "Null" & pString2

                Else

                    gSQL += "'" & Format(CDate(pString1), "HH:mm:ss") & "'" & pString2

                End If

            ElseIf pDelimitador = 2 Then

                If pString2 = "00:00:00" Or pString2 = "01/01/0001 00:00:00" Then

                    gSQL += pString1 & "Null"

                Else

                    gSQL += pString1 & "'" & Format(CDate(pString2), "HH:mm:ss") & "'"

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Number passthrough: both dialects append the two strings unchanged, so the value must
    ''' already be valid SQL numeric text.
    ''' </summary>
    Public Sub sqlNumero(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        If bdAccess Then

            If pDelimitador = 1 Then

                gSQL += pString1 & pString2

            ElseIf pDelimitador = 2 Then

                gSQL += pString1 & pString2

            End If

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                gSQL += pString1 & pString2

            ElseIf pDelimitador = 2 Then

                gSQL += pString1 & pString2

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same passthrough as sqlNumero, but appended to sbSQL instead of gSQL.
    ''' </summary>
    Public Sub sqlNumeroSB(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        If bdAccess Then

            If pDelimitador = 1 Then

                sbSQL.Append(pString1)
                sbSQL.Append(pString2)

            ElseIf pDelimitador = 2 Then

                sbSQL.Append(pString1)
                sbSQL.Append(pString2)

            End If

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                sbSQL.Append(pString1)
                sbSQL.Append(pString2)

            ElseIf pDelimitador = 2 Then

                sbSQL.Append(pString1)
                sbSQL.Append(pString2)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Wraps the value in single quotes after VerificaCaracterEspecial doubles any embedded quote,
    ''' and appends the other string as is. Example: sqlTexto(2, "Obs = ", "it's") appends "Obs =
    ''' 'it''s'".
    ''' </summary>
    Public Sub sqlTexto(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        If bdAccess Then

            If pDelimitador = 1 Then

                gSQL += "'" & VerificaCaracterEspecial(pString1) & "'" & pString2

            ElseIf pDelimitador = 2 Then

                gSQL += pString1 & "'" & VerificaCaracterEspecial(pString2) & "'"

            End If

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                gSQL += "'" & VerificaCaracterEspecial(pString1) & "'" & pString2

            ElseIf pDelimitador = 2 Then

                gSQL += pString1 & "'" & VerificaCaracterEspecial(pString2) & "'"

            End If

        End If

    End Sub

    ''' <summary>
    ''' StringBuilder version of sqlTexto that appends the quote, escaped value and SQL text to
    ''' sbSQL piece by piece.
    ''' </summary>
    Public Sub sqlTextoSB(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        If bdAccess Then

            If pDelimitador = 1 Then

                sbSQL.Append("'"c)
                sbSQL.Append(VerificaCaracterEspecial(pString1))
                sbSQL.Append("'"c)
                sbSQL.Append(pString2)

            ElseIf pDelimitador = 2 Then

                sbSQL.Append(pString1)
                sbSQL.Append("'"c)
                sbSQL.Append(VerificaCaracterEspecial(pString2))
                sbSQL.Append("'"c)

            End If

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                sbSQL.Append("'"c)
                sbSQL.Append(VerificaCaracterEspecial(pString1))
                sbSQL.Append("'"c)
                sbSQL.Append(pString2)

            ElseIf pDelimitador = 2 Then

                sbSQL.Append(pString1)
                sbSQL.Append("'"c)
                sbSQL.Append(VerificaCaracterEspecial(pString2))
                sbSQL.Append("'"c)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Normalizes a decimal to SQL text with a point separator. The format always puts the
    ''' separator at position 11: positive values get 10 integer digits, negative ones a minus sign
    ''' plus 9. Example: 1234,5 under a comma locale formats as "0000001234,5000", and Mid turns it
    ''' into "0000001234.5000".
    ''' </summary>
    Public Sub sqlValor(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        If bdAccess Then

            If pDelimitador = 1 Then

                ' Because the parameter is ByVal, the reformatted value only changes the local
                ' copy that is concatenated below.
                pString1 = Format(CDec(pString1), "0000000000.0000;-000000000.0000")
                Mid(pString1, 11, 1) = "."

            ElseIf pDelimitador = 2 Then

                pString2 = Format(CDec(pString2), "0000000000.0000;-000000000.0000")
                Mid(pString2, 11, 1) = "."

            End If

            ' Unlike the other subs, this append runs even when pDelimitador is neither 1 nor 2,
            ' and then both strings pass through unformatted.
            gSQL += pString1 & pString2

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                pString1 = Format(CDec(pString1), "0000000000.0000;-000000000.0000")
                Mid(pString1, 11, 1) = "."

            ElseIf pDelimitador = 2 Then

                pString2 = Format(CDec(pString2), "0000000000.0000;-000000000.0000")
                Mid(pString2, 11, 1) = "."

            End If

            gSQL += pString1 & pString2

        End If

    End Sub

    ''' <summary>
    ''' Uses the same format as sqlValor, but swaps commas for points with Replace instead of
    ''' overwriting position 11, and appends to sbSQL. A new valorFormatado is built on each call.
    ''' Other pDelimitador values append nothing.
    ''' </summary>
    Public Sub sqlValorSB(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        Dim valorFormatado As New StringBuilder()

        If bdAccess Then

            If pDelimitador = 1 Then

                valorFormatado.Append(Format(CDec(pString1), "0000000000.0000;-000000000.0000"))
                valorFormatado.Replace(",", ".")

                sbSQL.Append(valorFormatado.ToString())
                sbSQL.Append(pString2)

            ElseIf pDelimitador = 2 Then

                valorFormatado.Append(Format(CDec(pString2), "0000000000.0000;-000000000.0000"))
                valorFormatado.Replace(",", ".")

                sbSQL.Append(pString1)
                sbSQL.Append(valorFormatado.ToString())

            End If

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                valorFormatado.Append(Format(CDec(pString1), "0000000000.0000;-000000000.0000"))
                valorFormatado.Replace(",", ".")

                sbSQL.Append(valorFormatado.ToString())
                sbSQL.Append(pString2)

            ElseIf pDelimitador = 2 Then

                valorFormatado.Append(Format(CDec(pString2), "0000000000.0000;-000000000.0000"))
                valorFormatado.Replace(",", ".")

                sbSQL.Append(pString1)
                sbSQL.Append(valorFormatado.ToString())

            End If

        End If

    End Sub

    ''' <summary>
    ''' Narrower variant of sqlValor with 8 integer digits (or a minus sign plus 7), so the
    ''' separator sits at position 9. Example: 12,5 becomes "00000012,5000" and then
    ''' "00000012.5000".
    ''' </summary>
    Public Sub sqlValor4(ByVal pDelimitador As Short, ByVal pString1 As String, ByVal pString2 As String)

        If bdAccess Then

            If pDelimitador = 1 Then

                pString1 = Format(CDec(pString1), "00000000.0000;-0000000.0000")
                Mid(pString1, 9, 1) = "."

            ElseIf pDelimitador = 2 Then

                pString2 = Format(CDec(pString2), "00000000.0000;-0000000.0000")
                Mid(pString2, 9, 1) = "."

            End If

            gSQL += pString1 & pString2

        ElseIf bdSqlServer Then

            If pDelimitador = 1 Then

                pString1 = Format(CDec(pString1), "00000000.0000;-0000000.0000")
                Mid(pString1, 9, 1) = "."

            ElseIf pDelimitador = 2 Then

                pString2 = Format(CDec(pString2), "00000000.0000;-0000000.0000")
                Mid(pString2, 9, 1) = "."

            End If

            gSQL += pString1 & pString2

        End If
    End Sub

#End Region

#Region "Função que verifica caracteres especiais no momento de gravar um texto no bando de dados"

    ''' <summary>
    ''' Doubles every single quote so the text can sit inside a quoted SQL literal: "it's" becomes
    ''' "it''s". Empty text or Nothing gives "", since Len returns 0 and the loop does not run.
    ''' </summary>
    Private Function VerificaCaracterEspecial(ByVal pString As String) As String

        Dim CaracterTexto As String = ""

        For caractere As Short = 1 To Len(pString)

            CaracterTexto += Mid(pString, caractere, 1)

            If Mid(pString, caractere, 1) = "'" Then
                CaracterTexto += "'"
            End If

        Next

        Return CaracterTexto

    End Function

#End Region

#Region "Função que cria LOG's para arquivos de LOG_RN"

    ''' <summary>
    ''' Appends to a per-day log file named SGP_RN_dd_MM_yyyy.LOG in the current directory, which
    ''' ChamaDrive may have changed. Each line starts with the time as "HH:mm:ss - ", and the error
    ''' and detail lines are written only when their text is not empty.
    ''' </summary>
    Public Sub CriaLogRN(ByVal pLinhaDeLog As String, ByVal pMensagemErro As String, ByVal pDetalhe As String)

        Try

            Dim streamArq As System.IO.FileStream
            Dim streamWrite As System.IO.StreamWriter
            Dim strArqLOG_RN As String = "SGP_RN_" + _
                                        Format(Now, "dd") + "_" + _
                                        Format(Now, "MM") + "_" + _
                                        Format(Now, "yyyy") + _
                                        ".LOG"

            ' Append mode on an existing file keeps earlier entries from the same day, while a new
            ' day's name starts a fresh file.
            If System.IO.File.Exists(strArqLOG_RN) Then
                streamArq = New System.IO.FileStream(strArqLOG_RN, System.IO.FileMode.Append, System.IO.FileAccess.Write)
            Else
                streamArq = New System.IO.FileStream(strArqLOG_RN, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            End If

            streamWrite = New System.IO.StreamWriter(streamArq)

            Dim strComplemento As String = Format(Now, "HH") + ":" + _
                                 Format(Now, "mm") + ":" + _
                                 Format(Now, "ss") + " - "

            streamWrite.WriteLine(strComplemento + pLinhaDeLog)

            If Not pMensagemErro = "" Then
                streamWrite.WriteLine(strComplemento + "Mensagem de Erro:" + pMensagemErro)
            End If

            If Not pDetalhe = "" Then
                streamWrite.WriteLine(strComplemento + "Detalhe:" + pDetalhe)
            End If

            ' The writer is flushed and closed before the underlying stream, so buffered lines
            ' reach the file.
            streamWrite.Flush()
            streamWrite.Close()
            streamArq.Close()

        Catch ex As Exception

            ' A failure is shown to the user twice, first as the error text and then as the log
            ' line that could not be written, and is not rethrown.
            MessageBox.Show(ErrorToString())
            MessageBox.Show("Erro ao criar LOG SGP_RN: " + pLinhaDeLog, "Erro: CriaLogRN", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try

    End Sub

#End Region

#Region "Funções para Preparar Informações para o Banco de Dados"

    ''' <summary>
    ''' Returns the boolean literal for the active dialect. Access stores True as -1 and SQL Server
    ''' as 1, and False is 0 in both.
    ''' </summary>
    Public Function PreparaBooleano(ByVal pBooleano As Boolean) As String

        PreparaBooleano = ""

        If bdAccess Then

            If pBooleano Then

                PreparaBooleano = "-1"

            Else

                PreparaBooleano = "0"

            End If

        ElseIf bdSqlServer Then

            If pBooleano Then

                PreparaBooleano = "1"

            Else

                PreparaBooleano = "0"

            End If

        End If

    End Function

    ''' <summary>
    ''' Produces the same literal shapes as sqlData, but from a Date value and without Null
    ''' handling, so a default Date is formatted like any other date.
    ''' </summary>
    Public Function PreparaData(ByVal pData As Date) As String

        PreparaData = ""

        If bdAccess Then

            PreparaData = "#" & Format(pData, "MM/dd/yyyy") & "#"

        ElseIf bdSqlServer Then

            PreparaData = "'" & Format(pData, "dd/MM/yyyy") & "'"

        End If

    End Function

    ''' <summary>
    ''' Puts the date and the 24-hour time in one literal, delimited with # for Access and with
    ''' quotes for SQL Server.
    ''' </summary>
    Public Function PreparaDataHora(ByVal pDataHora As Date) As String

        PreparaDataHora = ""

        If bdAccess Then

            PreparaDataHora = "#" & _
                              Format(pDataHora, "MM/dd/yyyy") & _
                              " " & _
                              Format(pDataHora, "HH:mm:ss") & _
                              "#"

        ElseIf bdSqlServer Then

            PreparaDataHora = "'" & _
                              Format(pDataHora, "dd/MM/yyyy") & _
                              " " & _
                              Format(pDataHora, "HH:mm:ss") & _
                              "'"

        End If

    End Function

    ''' <summary>
    ''' Produces a time-only literal as HH:mm:ss in both dialects.
    ''' </summary>
    Public Function PreparaHora(ByVal pHora As Date) As String

        PreparaHora = ""

        If bdAccess Then

            PreparaHora = "#" & Format(pHora, "HH:mm:ss") & "#"

        ElseIf bdSqlServer Then

            PreparaHora = "'" & Format(pHora, "HH:mm:ss") & "'"

        End If

    End Function

    ''' <summary>
    ''' Both dialects quote the text the same way after embedded quotes are doubled.
    ''' </summary>
    Public Function PreparaTexto(ByVal pTexto As String) As String

        PreparaTexto = ""

        If bdAccess Then

            PreparaTexto = "'" & VerificaCaracterEspecial(pTexto) & "'"

        ElseIf bdSqlServer Then

            PreparaTexto = "'" & VerificaCaracterEspecial(pTexto) & "'"

        End If

    End Function

#End Region

#Region "Funções de manipulação de arquivos de Configuração INI"

    'esta é a heróica função que vai ler dentro do arquivo INI
    'todos os parâmetros guardados lá no arquivo INI
    'depois você tornar uma pequena função para cada
    'tipo de informação que você quer ler e gravar dentro do INI

    Public Function ReadINI(ByRef Section As String, ByRef Key As String, ByRef FileName As String) As String

        ' A 255-character buffer of NUL characters receives the value. The API writes at most that
        ' many characters, including the terminating NUL, so longer values are cut off.
        Dim sTmp As String = New String(Chr(0), 255)

        ' The return value is the number of characters copied, not counting the terminating NUL.
        ' With "" as the default, a missing key or section yields 0, while a value like D: yields
        ' 2.
        Dim nLength As String = GetPrivateProfileString(Section, Key, "", sTmp, Len(sTmp), FileName)

        ' Keeping only the first nLength characters drops the NUL padding, so an absent key
        ' returns "".
        sTmp = Left$(sTmp, CInt(nLength))

        ReadINI = sTmp

    End Function

    'que é a utilizada para gravar alguma informação no
    'arquivo INI de Configuração:

    Public Sub WriteINI(ByRef Section As String, ByRef Key As String, ByRef Text As String, ByRef FileName As String)

        ' The API creates the file, section or key as needed and overwrites an existing value. Its
        ' success result is not checked.
        WritePrivateProfileString(Section, Key, Text, FileName)

    End Sub

#End Region

End Module
