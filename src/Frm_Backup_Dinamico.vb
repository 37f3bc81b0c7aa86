' Runs a Windows form that calls Usarfuncao.InsereTabelaEmOutroServidor for ten fixed table names
' in turn, on a timer, and logs each outcome in a grid. On load, PageLoad checks the configuration
' and refuses to run on the data server's own machine. It then builds the in-memory log table,
' starts Timer1 and runs one backup at once. Each Timer1 tick either counts up ContadorVezes or,
' once that count is 5, calls FazerBackup, which sets it back to 0. FazerBackup writes each result
' through AdicionaValorColuna into the DataSet that PreparaDataset built and bound to
' GridControl1, so PreparaDataset must run before any backup.
Imports FuncoesDadosBackup

Public Class Frm_Backup_Dinamico
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the single log table the grid shows. PreparaDataset replaces it whole, so rows added
    ''' before a reset drop out of view.
    ''' </summary>
    Dim DataSET_Backup As DataSet
    Dim DataTABLE_Backup As DataTable
    Dim ItemDataRow As DataRow
    ''' <summary>
    ''' Ticks counted since the last backup. FazerBackup sets it to 0, and Timer1_Tick starts a
    ''' backup only when it equals 5.
    ''' </summary>
    Dim ContadorVezes As Integer = 0
    ''' <summary>
    ''' Value written into each new row's Contador column. PreparaDataset does not reset it, so
    ''' numbering carries on across grid resets: the third backup's rows are numbered 21 to 30.
    ''' </summary>
    Dim ContadorBackups As Integer = 0

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If Not Util.File.tranca("c:\ms\sellerionet\BackupDinamico.txt") Then
            MsgBox("Outra instância do aplicativo [BackupDinamico] está em execução !", _
                            MsgBoxStyle.Exclamation, Usarfuncao.paf_nome)

            End
        End If

    End Sub

    Public Function PreparaDataset() As Boolean
        Try
            ' On the first call DataSET_Backup is still Nothing, so Dispose throws and the empty
            ' Catch lets the rebuild go on.
            DataSET_Backup.Dispose()
        Catch ex As Exception

        End Try

        DataSET_Backup = New DataSet
        DataTABLE_Backup = New DataTable

        DataSET_Backup.Tables.Clear()

        DataTABLE_Backup.TableName = "Pedido"

        AdicionaColuna(DataTABLE_Backup, "Contador", 1)
        AdicionaColuna(DataTABLE_Backup, "Horario", 3)
        AdicionaColuna(DataTABLE_Backup, "Ocorrencia", 2)

        DataSET_Backup.Tables.Add(DataTABLE_Backup)

        ' The grid is bound to each new table, so a reset shows an empty log.
        GridControl1.DataSource = DataSET_Backup.Tables(0)

        Return True

    End Function

    ''' <summary>
    ''' Appends one log row to the bound table, so it shows in GridControl1 at once. PreparaDataset
    ''' must have run first, or DataSET_Backup is Nothing.
    ''' </summary>
    Public Function AdicionaValorColuna(ByVal Horario As String, ByVal Ocorrencia As String)

        ContadorBackups = ContadorBackups + 1

        ItemDataRow = DataSET_Backup.Tables(0).NewRow()

        ' Horario arrives as text (callers pass Now) and goes into the DateTime column, so the
        ' DataRow has to convert it back.
        ItemDataRow("Horario") = Horario
        ItemDataRow("Ocorrencia") = Ocorrencia
        ItemDataRow("Contador") = ContadorBackups

        DataSET_Backup.Tables(0).Rows.Add(ItemDataRow)

    End Function

    ''' <summary>
    ''' Tipo 1 gives Decimal, 2 gives String and 3 gives DateTime; any other value leaves the
    ''' DataColumn's default type. Returns True on success, and False (the Boolean default) when
    ''' Columns.Add throws, for example on a duplicate column name.
    ''' </summary>
    Public Function AdicionaColuna(ByVal Datatable1 As DataTable, ByVal Coluna As String, _
                                             ByVal Tipo As Integer) As Boolean

        Try

            Dim NovaColuna As DataColumn = New DataColumn()

            NovaColuna.ColumnName = Coluna

            Select Case Tipo
                Case 1
                    NovaColuna.DataType = System.Type.GetType("System.Decimal")
                Case 2
                    NovaColuna.DataType = System.Type.GetType("System.String")
                Case 3
                    NovaColuna.DataType = System.Type.GetType("System.DateTime")
            End Select

            Datatable1.Columns.Add(NovaColuna)

            Return True

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Returns False on a failed configuration or any exception, which makes the Load handler end
    ''' the process. It returns True only after the timer is started and the first backup has run.
    ''' </summary>
    Private Function PageLoad() As Boolean
        Dim Retorno As Boolean = False

        Usarfuncao.RotinaErro = "PageLoad"

        Try
            '##################### MUDAR EM CADA FORMULÁRIO ##########################
            Usarfuncao.FormularioProgramaErro = "Abertura de Backup Dinâmico"
            Usarfuncao.ExeProgramaErro = "SelleRio Backup Dinâmico"
            '#########################################################################

            If Not Usarfuncao.ConfiguracaoTeltaBex(False) Then Exit Function

            ' The comparison ignores case: if the configured data server is this machine, the
            ' program stops. FazerBackup repeats this check before every run.
            If UCase(Usarfuncao.ServidorDados) = UCase(Usarfuncao.ConsultaNomePC()) Then
                MsgBox("Este soft nao pode rodar em servidor.", MsgBoxStyle.Exclamation, Usarfuncao.paf_nome)
                End
            End If

            PreparaDataset()

            ' The interval is in milliseconds and defaults to 60000. CInt throws on a non-numeric
            ' value; the Catch then logs it and PageLoad returns False.
            Timer1.Interval = CInt(Usarfuncao.LeDadoArquivoIni("Backup Dinamico", "Tempo", "60000", "C:\Ms\Sellerionet\Sellerionet.ini"))
            ' The timer is already on during the first backup, and DoEvents inside FazerBackup
            ' lets a tick arrive mid-run. Such a tick only advances ContadorVezes.
            Timer1.Enabled = True

            FazerBackup()


            Retorno = True

        Catch ex As Exception

            Usarfuncao.MontaMsgErro(ex.Message, True)
            Usarfuncao.MontaInsertErro(ex.Message)

        End Try

        Return Retorno

    End Function

    Private Sub Frm_Backup_Dinamico_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' End terminates the process at once instead of closing the form normally.
        If Not PageLoad() Then End

    End Sub

    Public Sub FazerBackup()

        ' Exit Sub skips the run silently, leaving no log row while the timer keeps counting.
        If Not Usarfuncao.ConfiguracaoTeltaBex(False) Then Exit Sub

        If UCase(Usarfuncao.ServidorDados) = UCase(Usarfuncao.ConsultaNomePC()) Then
            MsgBox("Este soft nao pode rodar em servidor.", MsgBoxStyle.Exclamation, Usarfuncao.paf_nome)
            End
        End If

        progressBarControl3.Visible = True

        ' Position is (Conta / Maximo) * 100 with floating-point division, so Conta 3 gives 30.
        ' Conta first advances after the second table, so the first two copies both show 10.
        Dim Maximo As Integer = 10
        Dim Conta As Integer = 1

        ' Each run adds ten rows, so the log is cleared when a run starts with 18 or more. The
        ' first two runs fill 20 rows, and the third starts on a fresh table.
        If DataSET_Backup.Tables(0).Rows.Count >= 18 Then PreparaDataset()

        progressBarControl3.Position = (Conta / Maximo) * 100
        Dim tabela As String
        Me.Text = ":...Inciando Backup...:"

        tabela = "Movimentação"

        Me.Text = ":...Tabela: " & tabela & "...:"
        ' DoEvents lets the title and grid repaint between the blocking copies. It also lets
        ' button clicks and timer ticks be handled mid-run.
        System.Windows.Forms.Application.DoEvents()

        ' Each table is copied under the same name. A failure is logged with
        ' Usarfuncao.MENSAGEM_ERRO appended, and the run goes on with the next table.
        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        tabela = "Cartões Pagos Local"

        Me.Text = ":...Tabela: " & tabela & "...:"
        System.Windows.Forms.Application.DoEvents()

        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        Conta = Conta + 1

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        tabela = "Contas Fechadas"

        Me.Text = ":...Tabela: " & tabela & "...:"
        System.Windows.Forms.Application.DoEvents()
        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        Conta = Conta + 1

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        tabela = "Cartoes Gerados"

        Me.Text = ":...Tabela: " & tabela & "...:"
        System.Windows.Forms.Application.DoEvents()
        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        Conta = Conta + 1

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        tabela = "Cartões Bloqueados"

        Me.Text = ":...Tabela: " & tabela & "...:"
        System.Windows.Forms.Application.DoEvents()
        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        Conta = Conta + 1

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        tabela = "Cartões Ocorrencias Local"

        Me.Text = ":...Tabela: " & tabela & "...:"
        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        Conta = Conta + 1

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        tabela = "Estoque"

        Me.Text = ":...Tabela: " & tabela & "...:"
        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        Conta = Conta + 1

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        tabela = "Composições"

        Me.Text = ":...Tabela: " & tabela & "...:"
        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        Conta = Conta + 1

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        tabela = "Clientes"

        Me.Text = ":...Tabela: " & tabela & "...:"
        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        Conta = Conta + 1

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        tabela = "Funcionários"

        Me.Text = ":...Tabela: " & tabela & "...:"
        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        Conta = Conta + 1

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        tabela = "Funcionários Acesso"

        Me.Text = ":...Tabela: " & tabela & "...:"
        If Not Usarfuncao.InsereTabelaEmOutroServidor(tabela, tabela, "") Then
            AdicionaValorColuna(Now, "Erro na cópia " & tabela & Usarfuncao.MENSAGEM_ERRO)
        Else
            AdicionaValorColuna(Now, "Cópia " & tabela & " OK")
        End If

        Conta = Conta + 1

        progressBarControl3.Position = (Conta / Maximo) * 100
        System.Windows.Forms.Application.DoEvents()

        ' Resetting the count spaces out the backups: Timer1_Tick needs five more ticks before the
        ' sixth starts the next one.
        ContadorVezes = 0

        progressBarControl3.Visible = False
        System.Windows.Forms.Application.DoEvents()

        Me.Text = ":...Aguardando próximo horário...:"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Try

            ' Turning the timer off during the work stops another tick from starting a second
            ' backup while DoEvents pumps messages. Turning it back on restarts the full interval.
            Timer1.Enabled = False

            ' Traced from 0, ticks one to five raise the count to 5 and the sixth runs
            ' FazerBackup, which sets it back to 0. With 60000 ms, that is about six minutes plus
            ' the run time.
            If ContadorVezes = 5 Then
                FazerBackup()
            Else
                ContadorVezes = ContadorVezes + 1
            End If

            Timer1.Enabled = True
        Catch ex As Exception
            ' An exception from the backup is swallowed and the timer turned back on so the
            ' schedule continues. ContadorVezes stays 5, so the next tick tries the backup again.
            Timer1.Enabled = True

        End Try

    End Sub

    Private Sub BotaoFechar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BotaoFechar.Click

        Finaliza()

    End Sub

    Public Sub Finaliza()

        Dim Resposta As MsgBoxResult
        Dim TimerLigado As Boolean = Timer1.Enabled
        Resposta = MsgBox("Deseja encerrar o backup ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Backup Dinâmico")

        If Resposta = vbNo Then
            ' Answering No leaves the timer as it was. A backup in progress turned it off and turns it
            ' back on when it ends, so no second backup starts inside it.
            Timer1.Enabled = TimerLigado
            Exit Sub
        End If

        Try
            ' Application.Exit asks the forms to close, then End stops the process at once.
            System.Windows.Forms.Application.Exit()
            End
        Catch ex As Exception

        End Try

    End Sub

    Private Sub BotaoMinizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BotaoMinizar.Click

        ' Only minimizes the window: the timer keeps running, so backups go on in the background.
        Me.WindowState = FormWindowState.Minimized

    End Sub
End Class
