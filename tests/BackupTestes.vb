''' <summary>
''' Tests the backup run of Frm_Backup_Dinamico and the copy, configuration and error-logging
''' routines of Usarfuncao against the data and backup PostgreSQL databases named in
''' Sellerionet.ini. The constructor runs Prepara for every test, which copies the sample INI back
''' over any change a test made, reloads the data server's rows and loads the connection strings.
''' Tests share both databases and the INI file, so they run one at a time. A test that renames a
''' table puts it back in a Finally block so the tests after it find the table again.
''' </summary>
Public Class BackupTestes

    Public Sub New()
        Prepara()
    End Sub

    Private Function Ocorrencias(ByVal Janela As Frm_Backup_Dinamico) As List(Of String)
        Return Log(Janela).Rows.Cast(Of DataRow).Select(Function(Linha) CStr(Linha("Ocorrencia"))).ToList()
    End Function

    <Fact>
    Public Sub BackupCopiaAsOnzeTabelas()
        Dim Janela As New Frm_Backup_Dinamico
        Janela.PreparaDataset()
        Janela.FazerBackup()

        Assert.Equal(11, Ocorrencias(Janela).Count)
        For Each Ocorrencia As String In Ocorrencias(Janela)
            Assert.StartsWith("Cópia ", Ocorrencia)
            Assert.EndsWith(" OK", Ocorrencia)
            ' "Cópia Estoque OK" has 16 characters, so Substring(6, 7) drops the 6 of "Cópia " and
            ' the 3 of " OK", which leaves "Estoque".
            Dim Tabela As String = Ocorrencia.Substring(6, Ocorrencia.Length - 9)
            Assert.NotEmpty(Linhas("Servidor Dados", Tabela))
            ' Linhas sorts the rows' text, so the row order of either database doesn't matter.
            Assert.Equal(Linhas("Servidor Dados", Tabela), Linhas("Servidor Backup", Tabela))
        Next
    End Sub

    <Fact>
    Public Sub TabelaQueFalhaNaoParaAsOutras()
        ' Only Estoque is renamed, so its copy fails, which lets the test check that the other
        ' tables still copy.
        Executa("Servidor Backup", "ALTER TABLE ""Estoque"" RENAME TO ""Estoque Fora""")
        Try
            Dim Janela As New Frm_Backup_Dinamico
            Janela.PreparaDataset()
            Janela.FazerBackup()

            Dim Erros = Ocorrencias(Janela).Where(Function(Texto) Not Texto.EndsWith(" OK")).ToList()
            Assert.Single(Erros)
            Assert.StartsWith("Erro na cópia Estoque - ", Erros(0))
            ' "Erro na cópia Estoque - " is 24 characters long, so what remains is the database's
            ' own reason, which must name the missing table.
            Assert.Contains("Estoque", Erros(0).Substring(24))
            Assert.Equal(10, Ocorrencias(Janela).Where(Function(Texto) Texto.StartsWith("Cópia ")).Count())
            Assert.Equal(Linhas("Servidor Dados", "Clientes"), Linhas("Servidor Backup", "Clientes"))
        Finally
            Executa("Servidor Backup", "ALTER TABLE ""Estoque Fora"" RENAME TO ""Estoque""")
        End Try
    End Sub

    <Fact>
    Public Sub TimerFazBackupNoSextoTiqueELogRecomecaNaTerceiraVez()
        Dim Janela As New Frm_Backup_Dinamico
        ' Timer1_Tick is not public, so it is reached by reflection and called as the timer would
        ' call it.
        Dim Tique = GetType(Frm_Backup_Dinamico).GetMethod("Timer1_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Janela.PreparaDataset()
        Janela.FazerBackup()
        Assert.Equal(11, Log(Janela).Rows.Count)

        For Vez As Integer = 1 To 5
            Tique.Invoke(Janela, {Janela.Timer1, EventArgs.Empty})
        Next
        ' The first five ticks add nothing to the log.
        Assert.Equal(11, Log(Janela).Rows.Count)
        Tique.Invoke(Janela, {Janela.Timer1, EventArgs.Empty})
        ' The sixth tick runs a backup, adding its 11 rows to the 11 already there.
        Assert.Equal(22, Log(Janela).Rows.Count)
        Assert.True(Janela.Timer1.Enabled)

        Janela.FazerBackup()
        Assert.Equal(11, Log(Janela).Rows.Count)
        ' The third backup starts a new log, but Contador carries on, so the rows are numbered 23
        ' to 33.
        Assert.Equal(Enumerable.Range(23, 11).Select(Function(N) CDec(N)).ToArray(), Log(Janela).Rows.Cast(Of DataRow).Select(Function(Linha) CDec(Linha("Contador"))).ToArray())
        Assert.Equal(Linhas("Servidor Dados", "Composições"), Linhas("Servidor Backup", "Composições"))
    End Sub

    <Fact>
    Public Sub CondicaoCopiaSoAsLinhasQueEscolhe()
        ' Emptying the backup table first means any row left afterwards came from this copy.
        Executa("Servidor Backup", "DELETE FROM ""Contas Fechadas""")
        Assert.True(Usarfuncao.InsereTabelaEmOutroServidor("Contas Fechadas", "Contas Fechadas", """Conta"" = 6"))
        Assert.StartsWith("6|", Linhas("Servidor Backup", "Contas Fechadas").Single())
    End Sub

    <Fact>
    Public Sub LeDadoArquivoIniDaOPadraoNaFalta()
        ' The section and the key are given in a case that differs from the file's, yet they are
        ' found.
        Assert.Equal("sellerionet_backup", Usarfuncao.LeDadoArquivoIni("servidor backup", "BANCO", "x", ArquivoIni))
        Assert.Equal("x", Usarfuncao.LeDadoArquivoIni("Servidor Backup", "Banco", "x", "Nao Existe.ini"))
        Assert.Equal("x", Usarfuncao.LeDadoArquivoIni("Outra Secao", "Banco", "x", ArquivoIni))
        Assert.Equal("x", Usarfuncao.LeDadoArquivoIni("Servidor Backup", "Tempo", "x", ArquivoIni))
    End Sub

    <Fact>
    Public Sub ConfiguracaoSemChaveRecusaEDiz()
        ' Blanking the line removes the Banco key from [Servidor Backup].
        IO.File.WriteAllText(ArquivoIni, IO.File.ReadAllText(ArquivoIni).Replace("Banco=sellerionet_backup", ""))
        Dim Resultado As Boolean = True
        ' Answering OK closes the error box so the call can return, and Responde collects the
        ' box's text.
        Dim Textos = Responde(DialogResult.OK, Sub() Resultado = Usarfuncao.ConfiguracaoTeltaBex(False))
        Assert.False(Resultado)
        Assert.Contains("Banco", Textos.Single())
        Assert.Contains("[Servidor Backup]", Textos.Single())
    End Sub

    <Fact>
    Public Sub MontaInsertErroGravaENaoFalhaSemBanco()
        Usarfuncao.RotinaErro = "PageLoad"
        Usarfuncao.MontaInsertErro("Tempo inválido")
        ' Linhas joins each row's values with "|", so Rotina and Mensagem, which are adjacent
        ' columns, appear as "PageLoad|Tempo inválido".
        Assert.Contains("PageLoad|Tempo inválido", Linhas("Servidor Dados", "Erros").Single())

        ' Nothing listens on port 1, so the later insert fails to connect. The test passes only if
        ' MontaInsertErro swallows that failure.
        IO.File.WriteAllText(ArquivoIni, IO.File.ReadAllText(ArquivoIni).Replace("Porta=55432", "Porta=1"))
        Usarfuncao.ConfiguracaoTeltaBex(False)
        Usarfuncao.MontaInsertErro("Sem banco")
    End Sub

End Class
