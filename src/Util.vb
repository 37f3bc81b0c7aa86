Namespace Util

    Public Class File

        ' The open files keep their locks for as long as the program runs.
        Private Shared Trancados As New List(Of IO.FileStream)

        ''' <summary>
        ''' Opens the file, creating it where needed, and locks it until the program ends. False when
        ''' another running program holds the lock.
        ''' </summary>
        Public Shared Function tranca(ByVal Arquivo As String) As Boolean
            Dim Fluxo As New IO.FileStream(Arquivo, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
            Try
                Fluxo.Lock(0, 1)
            Catch ex As IO.IOException
                Fluxo.Close()
                Return False
            End Try

            Trancados.Add(Fluxo)
            Return True
        End Function

    End Class

End Namespace
