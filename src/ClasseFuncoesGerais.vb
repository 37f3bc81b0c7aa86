Namespace ClassesSelleRioNet

    Public Class ClasseFuncoesGerais

        Public RotinaErro As String
        Public FormularioProgramaErro As String
        Public ExeProgramaErro As String
        Public paf_nome As String = "Backup Dinâmico"
        Public ServidorDados As String
        Public MENSAGEM_ERRO As String
        Public CaixaNumero As Double
        Public TerminalNumero As Double
        Public ConfigProprietarioLicenca As String
        Public ConfigNomeFantasia As String
        Public ConfigTelefone As String
        Public ConfigEstado As String

        Private Const ArquivoConfiguracao As String = "C:\Ms\Sellerionet\Sellerionet.ini"
        Private ConexaoDados As String = ""
        Private ConexaoBackup As String = ""

        ''' <summary>
        ''' The value of Chave in [Secao] of the INI file, or Padrao when the file, the section or
        ''' the key is missing. Sections and keys ignore case.
        ''' </summary>
        Public Function LeDadoArquivoIni(ByVal Secao As String, ByVal Chave As String, ByVal Padrao As String, ByVal Arquivo As String) As String
            If Not IO.File.Exists(Arquivo) Then Return Padrao

            Dim SecaoAtual As String = ""
            For Each Linha As String In IO.File.ReadAllLines(Arquivo)
                Linha = Linha.Trim
                If Linha.StartsWith("[") And Linha.EndsWith("]") Then
                    SecaoAtual = Linha.Substring(1, Linha.Length - 2).Trim
                ElseIf UCase(SecaoAtual) = UCase(Secao) And Linha.Contains("=") Then
                    If UCase(Linha.Substring(0, Linha.IndexOf("=")).Trim) = UCase(Chave) Then
                        Return Linha.Substring(Linha.IndexOf("=") + 1).Trim
                    End If
                End If
            Next

            Return Padrao
        End Function

        Public Function ConsultaNomePC() As String
            Return Environment.MachineName
        End Function

        ''' <summary>
        ''' Reads the data server and the backup database from Sellerionet.ini. Returns False, having
        ''' shown what is missing, when the file or a key is missing.
        ''' </summary>
        Public Function ConfiguracaoTeltaBex(ByVal ExibeTelaConfiguracao As Boolean) As Boolean
            If Not IO.File.Exists(ArquivoConfiguracao) Then
                MontaMsgErro("Arquivo de configuração não encontrado: " & ArquivoConfiguracao, True)
                Return False
            End If

            ServidorDados = LeDadoArquivoIni("Servidor Dados", "Servidor", "", ArquivoConfiguracao)
            ConexaoDados = MontaConexao("Servidor Dados")
            If ConexaoDados = "" Then Return False
            ConexaoBackup = MontaConexao("Servidor Backup")
            Return ConexaoBackup <> ""
        End Function

        Private Function MontaConexao(ByVal Secao As String) As String
            Dim Valores As New Dictionary(Of String, String)
            For Each Chave As String In New String() {"Servidor", "Porta", "Banco", "Usuario", "Senha"}
                Valores(Chave) = LeDadoArquivoIni(Secao, Chave, Nothing, ArquivoConfiguracao)
                If Valores(Chave) Is Nothing Then
                    MontaMsgErro("Falta a chave " & Chave & " na seção [" & Secao & "] de " & ArquivoConfiguracao, True)
                    Return ""
                End If
            Next

            Dim Conexao As New NpgsqlConnectionStringBuilder
            Conexao.Host = Valores("Servidor")
            Conexao.Port = CInt(Valores("Porta"))
            Conexao.Database = Valores("Banco")
            Conexao.Username = Valores("Usuario")
            Conexao.Password = Valores("Senha")
            Return Conexao.ConnectionString
        End Function

        ''' <summary>
        ''' Copies the rows of TabelaOrigem on the data server (those that Condicao selects, when it
        ''' is given) into TabelaDestino in the backup database, in place of the rows the backup held
        ''' there. On failure MENSAGEM_ERRO says why, after a " - ".
        ''' </summary>
        Public Function InsereTabelaEmOutroServidor(ByVal TabelaOrigem As String, ByVal TabelaDestino As String, ByVal Condicao As String) As Boolean
            MENSAGEM_ERRO = ""
            Dim Filtro As String = ""
            If Condicao <> "" Then Filtro = " WHERE " & Condicao

            Try
                Dim Tabela As New DataTable
                Using Adaptador As New NpgsqlDataAdapter("SELECT * FROM " & Aspas(TabelaOrigem) & Filtro, ConexaoDados)
                    Adaptador.Fill(Tabela)
                End Using

                Dim Colunas As New List(Of String)
                Dim Parametros As New List(Of String)
                For Each Coluna As DataColumn In Tabela.Columns
                    Colunas.Add(Aspas(Coluna.ColumnName))
                    Parametros.Add("@p" & Coluna.Ordinal)
                Next

                Using Destino As New NpgsqlConnection(ConexaoBackup)
                    Destino.Open()
                    Using Transacao As NpgsqlTransaction = Destino.BeginTransaction()
                        Using Apaga As New NpgsqlCommand("DELETE FROM " & Aspas(TabelaDestino) & Filtro, Destino, Transacao)
                            Apaga.ExecuteNonQuery()
                        End Using

                        Using Insere As New NpgsqlCommand("INSERT INTO " & Aspas(TabelaDestino) & " (" & String.Join(", ", Colunas) & ") VALUES (" & String.Join(", ", Parametros) & ")", Destino, Transacao)
                            For Each Linha As DataRow In Tabela.Rows
                                Insere.Parameters.Clear()
                                For Each Coluna As DataColumn In Tabela.Columns
                                    Insere.Parameters.AddWithValue("p" & Coluna.Ordinal, Linha(Coluna))
                                Next
                                Insere.ExecuteNonQuery()
                            Next
                        End Using

                        Transacao.Commit()
                    End Using
                End Using

                Return True
            Catch ex As Exception
                MENSAGEM_ERRO = " - " & ex.Message
                Return False
            End Try
        End Function

        Private Function Aspas(ByVal Nome As String) As String
            Return """" & Nome.Replace("""", """""") & """"
        End Function

        ''' <summary>
        ''' The error text, with the program, the form and the routine; shown when Exibe is True.
        ''' </summary>
        Public Function MontaMsgErro(ByVal Mensagem As String, ByVal Exibe As Boolean) As String
            MontaMsgErro = "Programa: " & ExeProgramaErro & vbCrLf & "Formulário: " & FormularioProgramaErro & vbCrLf &
                "Rotina: " & RotinaErro & vbCrLf & vbCrLf & Mensagem
            If Exibe Then MsgBox(MontaMsgErro, MsgBoxStyle.Critical, paf_nome)
        End Function

        ''' <summary>
        ''' Logs the error in the data server's error table. It is called from Catch blocks, so a
        ''' failure here is ignored.
        ''' </summary>
        Public Sub MontaInsertErro(ByVal Mensagem As String)
            Try
                Using Conexao As New NpgsqlConnection(ConexaoDados)
                    Conexao.Open()
                    Using Comando As New NpgsqlCommand("INSERT INTO ""Erros"" (""Data"", ""Computador"", ""Programa"", ""Formulario"", ""Rotina"", ""Mensagem"") " &
                                                       "VALUES (@Data, @Computador, @Programa, @Formulario, @Rotina, @Mensagem)", Conexao)
                        Comando.Parameters.AddWithValue("Data", Now)
                        Comando.Parameters.AddWithValue("Computador", ConsultaNomePC())
                        Comando.Parameters.AddWithValue("Programa", ExeProgramaErro & "")
                        Comando.Parameters.AddWithValue("Formulario", FormularioProgramaErro & "")
                        Comando.Parameters.AddWithValue("Rotina", RotinaErro & "")
                        Comando.Parameters.AddWithValue("Mensagem", Mensagem & "")
                        Comando.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' True when a network interface of this computer has that physical address, written with
        ''' or without separators.
        ''' </summary>
        Public Function MACComputador(ByVal Endereco As String) As Boolean
            Endereco = UCase(Endereco).Replace("-", "").Replace(":", "").Trim
            If Endereco = "" Then Return False

            For Each Placa As Net.NetworkInformation.NetworkInterface In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                If Placa.GetPhysicalAddress().ToString() = Endereco Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' The number in the text, or 0 when it is blank or not a number.
        ''' </summary>
        Public Function CDblMister(ByVal Texto As String) As Double
            If IsNumeric(Texto) Then Return CDbl(Texto)
            Return 0
        End Function

    End Class

End Namespace
