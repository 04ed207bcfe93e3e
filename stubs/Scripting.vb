' Stand-in: the COM Scripting runtime (FileSystemObject, TextStream), with only the members the
' library calls, over System.IO. Drive paths are mapped by Unidades.
Imports System.IO

Namespace Scripting

    Public Interface FileSystemObject
        Function FileExists(ByVal FileSpec As String) As Boolean
        Sub DeleteFile(ByVal FileSpec As String, Optional ByVal Force As Boolean = False)
    End Interface

    Public Class FileSystemObjectClass
        Implements FileSystemObject

        Public Function FileExists(ByVal FileSpec As String) As Boolean Implements FileSystemObject.FileExists
            Return File.Exists(CaminhoLocal(FileSpec))
        End Function

        Public Sub DeleteFile(ByVal FileSpec As String, Optional ByVal Force As Boolean = False) Implements FileSystemObject.DeleteFile
            Dim arquivo As String = CaminhoLocal(FileSpec)
            If Force AndAlso File.Exists(arquivo) Then File.SetAttributes(arquivo, FileAttributes.Normal)
            File.Delete(arquivo)
        End Sub

    End Class

    ' Declared by the library (gArquivoTMP); no member of it is called.
    Public Interface TextStream
    End Interface

End Namespace
