''' <summary>
''' Tests the backup window itself: the columns of its log and how the log's counter carries on
''' across new logs, the reading of Tempo and the first backup when the window opens, a close
''' answered No, and the minimize button. Each test starts from a fresh Prepara.
''' </summary>
Public Class JanelaTestes

    Public Sub New()
        Prepara()
    End Sub

    <Fact>
    Public Sub LogTemSuasColunasEContadorSegueAposNovoLog()
        Dim Janela As New Frm_Backup_Dinamico
        Janela.PreparaDataset()
        Dim Horario As New Date(2026, 12, 15, 15, 20, 30)
        Janela.AdicionaValorColuna(Horario, "Cópia Estoque OK")

        Dim Tabela As DataTable = Log(Janela)
        Assert.Equal({"Contador", "Horario", "Ocorrencia"}, Tabela.Columns.Cast(Of DataColumn).Select(Function(C) C.ColumnName))
        Assert.Equal({GetType(Decimal), GetType(Date), GetType(String)}, Tabela.Columns.Cast(Of DataColumn).Select(Function(C) C.DataType))
        ' Contador is Decimal, so it is compared as 1D.
        Assert.Equal({1D, Horario, "Cópia Estoque OK"}, Tabela.Rows(0).ItemArray)
        ' The grid shows Horario as time of day only.
        Assert.Equal("15:20:30", Janela.GridControl1.Rows(0).Cells(1).FormattedValue)

        Janela.PreparaDataset()
        Janela.AdicionaValorColuna(Horario, "Cópia Clientes OK")
        ' PreparaDataset starts an empty log, yet Contador goes on from 1 to 2.
        Assert.Equal(1, Log(Janela).Rows.Count)
        Assert.Equal(2D, Log(Janela).Rows(0)("Contador"))
    End Sub

    <Fact>
    Public Sub AberturaLeTempoEFazPrimeiroBackup()
        IO.File.WriteAllText(ArquivoIni, IO.File.ReadAllText(ArquivoIni).Replace("Tempo=60000", "Tempo=4321"))
        Using Janela As New Frm_Backup_Dinamico
            Janela.Show()
            Assert.Equal(4321, Janela.Timer1.Interval)
            Assert.True(Janela.Timer1.Enabled)
            Assert.Equal(11, Log(Janela).Rows.Count)
            Assert.Equal(":...Aguardando próximo horário...:", Janela.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FecharRespondidoNaoSegueEsperando()
        Using Janela As New Frm_Backup_Dinamico
            Janela.Show()
            Dim Textos = Responde(DialogResult.No, Sub() Janela.BotaoFechar.PerformClick())
            Assert.Equal({"Deseja encerrar o backup ?"}, Textos)
            Assert.True(Janela.Timer1.Enabled)
            Assert.True(Janela.Visible)
        End Using
    End Sub

    ' With no window manager under Xvfb a shown window can't be minimized, so the click goes to the
    ' window before it is shown.
    <Fact>
    Public Sub MinimizarMinimiza()
        Using Janela As New Frm_Backup_Dinamico
            ' PerformClick acts only on a control that can be selected, which a button on a window
            ' not yet shown is not, so OnClick is raised directly.
            GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Janela.BotaoMinizar, {EventArgs.Empty})
            Assert.Equal(FormWindowState.Minimized, Janela.WindowState)
        End Using
    End Sub

End Class
