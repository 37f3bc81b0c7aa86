<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Apoio

    Public Const ArquivoIni As String = "C:\Ms\Sellerionet\Sellerionet.ini"

    ''' <summary>
    ''' Run as a program, it locks the file it is given with Util.File.tranca, writes whether it
    ''' could, and keeps the lock until its input ends: the other process of the one-instance test.
    ''' </summary>
    Public Sub Main(ByVal Argumentos As String())
        Console.WriteLine(Util.File.tranca(Argumentos(0)))
        Console.ReadLine()
    End Sub

    ''' <summary>
    ''' The sample settings in the working folder, and the data server's rows of Dados.sql.
    ''' </summary>
    Public Sub Prepara()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        IO.File.Copy("Sellerionet.ini", ArquivoIni, True)
        Executa("Servidor Dados", IO.File.ReadAllText("Dados.sql"))
        Usarfuncao.ConfiguracaoTeltaBex(False)
    End Sub

    Public Function Conexao(ByVal Secao As String) As String
        Return "Host=" & Usarfuncao.LeDadoArquivoIni(Secao, "Servidor", "", ArquivoIni) &
            ";Port=" & Usarfuncao.LeDadoArquivoIni(Secao, "Porta", "", ArquivoIni) &
            ";Database=" & Usarfuncao.LeDadoArquivoIni(Secao, "Banco", "", ArquivoIni) &
            ";Username=" & Usarfuncao.LeDadoArquivoIni(Secao, "Usuario", "", ArquivoIni)
    End Function

    Public Sub Executa(ByVal Secao As String, ByVal Sql As String)
        Using Comando As New NpgsqlCommand(Sql, New NpgsqlConnection(Conexao(Secao)))
            Comando.Connection.Open()
            Comando.ExecuteNonQuery()
            Comando.Connection.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The table's rows as text, in order.
    ''' </summary>
    Public Function Linhas(ByVal Secao As String, ByVal Tabela As String) As List(Of String)
        Dim Resultado As New DataTable
        Using Adaptador As New NpgsqlDataAdapter("SELECT * FROM """ & Tabela & """", Conexao(Secao))
            Adaptador.Fill(Resultado)
        End Using
        Return Resultado.Rows.Cast(Of DataRow).Select(Function(Linha) String.Join("|", Linha.ItemArray)).OrderBy(Function(Texto) Texto).ToList()
    End Function

    ''' <summary>
    ''' The log that the window's grid shows.
    ''' </summary>
    Public Function Log(ByVal Janela As Frm_Backup_Dinamico) As DataTable
        Return Janela.GridControl1.DataSource
    End Function

    ''' <summary>
    ''' Runs Acao, answering each message box it shows with Resposta; returns their texts.
    ''' </summary>
    Public Function Responde(ByVal Resposta As DialogResult, ByVal Acao As Action) As List(Of String)
        Dim Textos As New List(Of String)
        Using Relogio As New Timer With {.Interval = 100}
            AddHandler Relogio.Tick,
                Sub()
                    For Each Caixa As Form In Application.OpenForms.Cast(Of Form).Where(Function(F) F.GetType.Name = "MessageBoxForm").ToList()
                        Textos.Add(Caixa.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Caixa))
                        Caixa.DialogResult = Resposta
                    Next
                End Sub
            Relogio.Start()
            Acao()
        End Using
        Return Textos
    End Function

End Module
