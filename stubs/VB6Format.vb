' Stand-in: the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6), which is not
' on this machine; only Format, with VB6's meaning of date masks: "mm" is the month unless it
' follows an hour, "nn" is minutes, "hh" is the hour from 0 to 23. Numeric masks are .NET's.
Imports System.Text

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If TypeOf Expression Is Date Then
                Return CDate(Expression).ToString(MascaraData(Style))
            End If
            Return Strings.Format(Expression, Style)
        End Function

        ' Turns a VB6 date mask into a .NET one.
        Private Function MascaraData(ByVal pMascara As String) As String
            Dim saida As New StringBuilder()
            Dim depoisDaHora As Boolean = False
            Dim i As Integer = 0
            While i < pMascara.Length
                Dim c As Char = pMascara(i)
                Dim n As Integer = 1
                While i + n < pMascara.Length AndAlso Char.ToLowerInvariant(pMascara(i + n)) = Char.ToLowerInvariant(c)
                    n += 1
                End While
                Dim bloco As String = pMascara.Substring(i, n)
                Select Case Char.ToLowerInvariant(c)
                    Case "h"c
                        saida.Append(New String("H"c, n)) : depoisDaHora = True
                    Case "m"c
                        saida.Append(If(depoisDaHora, "mm", New String("M"c, n))) : depoisDaHora = False
                    Case "n"c
                        saida.Append("mm") : depoisDaHora = False
                    Case "d"c, "y"c, "s"c
                        saida.Append(bloco.ToLowerInvariant()) : depoisDaHora = False
                    Case "/"c, ":"c, " "c, "-"c, "."c
                        saida.Append(bloco)
                    Case Else
                        saida.Append("'").Append(bloco).Append("'")
                End Select
                i += n
            End While
            Return saida.ToString()
        End Function

    End Module

End Namespace
