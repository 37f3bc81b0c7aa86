Namespace ClassesSelleRioNet

    Public Class ClasseSegurancaInterna

        Private Const ArquivoLicenca As String = "C:\Ms\Sellerionet\Licenca.lic"

        ''' <summary>
        ''' The licence key as the licence file holds it; "" when there is no licence file, and a
        ''' text that begins with "Erro" when the file can't be read.
        ''' </summary>
        Public Function VerificaSeguranca() As String
            If Not IO.File.Exists(ArquivoLicenca) Then Return ""

            Try
                Return IO.File.ReadAllText(ArquivoLicenca)
            Catch ex As Exception
                Return "Erro ao ler o arquivo de licença " & ArquivoLicenca & ": " & ex.Message
            End Try
        End Function

    End Class

End Namespace
