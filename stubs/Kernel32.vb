' Stand-in: the INI calls of Windows' kernel32 (GetPrivateProfileString, WritePrivateProfileString),
' reading and writing real INI files. Sections and keys match without regard to case, as on Windows;
' drive paths are mapped by Unidades.
Imports System.IO

Public Module Kernel32

    Private Function LeLinhas(ByVal pArquivo As String) As List(Of String)
        If File.Exists(pArquivo) Then Return New List(Of String)(File.ReadAllLines(pArquivo))
        Return New List(Of String)
    End Function

    ' Index of the section's header line, or -1.
    Private Function AchaSecao(ByVal pLinhas As List(Of String), ByVal pSecao As String) As Integer
        For i As Integer = 0 To pLinhas.Count - 1
            Dim t As String = pLinhas(i).Trim()
            If t.StartsWith("[") AndAlso t.EndsWith("]") AndAlso String.Equals(t.Substring(1, t.Length - 2).Trim(), pSecao, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    ' Index of the key's line inside the section that starts at pInicio, or -1; pFim gets the
    ' index after the section's last line.
    Private Function AchaChave(ByVal pLinhas As List(Of String), ByVal pInicio As Integer, ByVal pChave As String, ByRef pFim As Integer) As Integer
        AchaChave = -1
        pFim = pLinhas.Count
        For i As Integer = pInicio + 1 To pLinhas.Count - 1
            Dim t As String = pLinhas(i).Trim()
            If t.StartsWith("[") Then pFim = i : Exit For
            Dim p As Integer = t.IndexOf("="c)
            If AchaChave < 0 AndAlso p > 0 AndAlso String.Equals(t.Substring(0, p).Trim(), pChave, StringComparison.OrdinalIgnoreCase) Then AchaChave = i
        Next
    End Function

    ' Copies the key's value (or pPadrao) into pRetorno, cut to pTamanho - 1 characters, and returns its length.
    Public Function GetPrivateProfileString(ByVal pSecao As String, ByVal pChave As String, ByVal pPadrao As String, ByRef pRetorno As String, ByVal pTamanho As Integer, ByVal pArquivo As String) As Integer
        Dim linhas As List(Of String) = LeLinhas(CaminhoLocal(pArquivo))
        Dim valor As String = If(pPadrao, "")
        Dim secao As Integer = AchaSecao(linhas, pSecao)
        If secao >= 0 Then
            Dim fim As Integer
            Dim chave As Integer = AchaChave(linhas, secao, pChave, fim)
            If chave >= 0 Then valor = linhas(chave).Substring(linhas(chave).IndexOf("="c) + 1).Trim()
        End If
        If valor.Length > pTamanho - 1 Then valor = valor.Substring(0, Math.Max(pTamanho - 1, 0))
        pRetorno = valor & New String(Chr(0), Math.Max(pTamanho - valor.Length, 0))
        Return valor.Length
    End Function

    ' Writes key=value into the section, creating the file, section or key as needed. Returns 1.
    Public Function WritePrivateProfileString(ByVal pSecao As String, ByVal pChave As String, ByVal pValor As String, ByVal pArquivo As String) As Integer
        Dim arquivo As String = CaminhoLocal(pArquivo)
        Dim linhas As List(Of String) = LeLinhas(arquivo)
        Dim secao As Integer = AchaSecao(linhas, pSecao)
        If secao < 0 Then
            linhas.Add("[" & pSecao & "]")
            secao = linhas.Count - 1
        End If
        Dim fim As Integer
        Dim chave As Integer = AchaChave(linhas, secao, pChave, fim)
        If chave >= 0 Then
            linhas(chave) = pChave & "=" & pValor
        Else
            linhas.Insert(fim, pChave & "=" & pValor)
        End If
        If Path.GetDirectoryName(arquivo) <> "" Then Directory.CreateDirectory(Path.GetDirectoryName(arquivo))
        File.WriteAllLines(arquivo, linhas.ToArray())
        Return 1
    End Function

End Module
