' Stand-in: Windows drive letters. Maps a path such as c:\Exemplo.Net\Sgp.ini to
' <folder>/c/Exemplo.Net/Sgp.ini, where <folder> is named by the environment variable
' CADASTRO_DRIVES (default: /var/tmp/CadastroDLL/drives). Used by the other stand-ins only.
Imports System.IO
Imports System.Text.RegularExpressions

Public Module Unidades

    Public Function PastaDasUnidades() As String
        Dim pasta As String = Environment.GetEnvironmentVariable("CADASTRO_DRIVES")
        If String.IsNullOrEmpty(pasta) Then pasta = "/var/tmp/CadastroDLL/drives"
        Return pasta
    End Function

    Public Function CaminhoLocal(ByVal pCaminho As String) As String
        If pCaminho Is Nothing Then Return pCaminho
        Dim m As Match = Regex.Match(pCaminho, "^([A-Za-z]):[\\/]?(.*)$")
        If m.Success Then
            Return Path.Combine(PastaDasUnidades(), m.Groups(1).Value.ToLowerInvariant(), m.Groups(2).Value.Replace("\"c, "/"c))
        End If
        Return pCaminho.Replace("\"c, "/"c)
    End Function

End Module
