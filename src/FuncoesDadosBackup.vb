' Validates a locally stored license key and loads what it grants into module-level globals.
' Verifica_Seguranca_Local fetches the key string, shows a message and ends the application when
' the string is empty or starts with "Erro", and otherwise hands it to AtribuiLicencas.
' AtribuiLicencas reads fixed positions of that string with 1-based Mid. It checks the disk
' serial, the machine address, the expiry date and a run counter, then fills Usarfuncao settings
' and the Licenca_* fields. Until Verifica_Seguranca_Local has run, those fields hold their
' defaults (False, 0 or Nothing). Exceptions are reported through Usarfuncao, and the function
' then returns False.
Option Strict Off
Option Explicit On
Module FuncoesDadosBackup
    ''' <summary>
    ''' Shared helper instance; AtribuiLicencas writes terminal and owner settings into it, and both
    ''' functions use it to report errors.
    ''' </summary>
    Public Usarfuncao As New ClassesSelleRioNet.ClasseFuncoesGerais
    Public Licenca_Office As Boolean
    Public Licenca_BalcaoNFD, Licenca_MesaNFD, Licenca_CartaoNFD, Licenca_EntregaNFD, Licenca_TouchNFD As Boolean
    Public Licenca_BalcaoECF, Licenca_MesaECF, Licenca_CartaoECF, Licenca_EntregaECF, Licenca_TouchECF As Boolean
    Public Licenca_TEF As Boolean
    ''' <summary>
    ''' Count fields such as this one are reset to 0 when their slot in the key is blank.
    ''' </summary>
    Public Licenca_MT As Integer
    Public Licenca_RF As Integer
    Public Licenca_Pocket As Integer
    Public Licenca_Multilojas As Boolean
    Public Licenca_Multilojas_Lojas As Integer
    Public Licenca_Monitoramento As Integer
    Public Licenca_DiretorioSite As String
    Public Licenca_VersaoLiberada As String

    Public Function Verifica_Seguranca_Local() As Boolean
        Try
            ' The result starts False so that a caught exception returns False.
            Verifica_Seguranca_Local = False
            Dim ChaveRetorno As String
            Dim VerificarSegurancaLocalInstancia As New ClassesSelleRioNet.ClasseSegurancaInterna
            ChaveRetorno = VerificarSegurancaLocalInstancia.VerificaSeguranca
            ' An empty key means no license file was found; a key whose first four characters are
            ' "Erro" carries its own error text, which is shown as the message.
            If ChaveRetorno = "" Then
                MsgBox("Arquivo de Licença não encontrado!", 16, "Licença")
                Application.Exit()
                End
                Exit Function
            ElseIf Mid(ChaveRetorno, 1, 4) = "Erro" Then
                MsgBox(ChaveRetorno, 16, "Licença")
                Application.Exit()
                End
                Exit Function
            Else
                ' A False result here terminates the process; AtribuiLicencas has already shown
                ' the reason.
                If AtribuiLicencas(ChaveRetorno) = False Then
                    End
                End If
            End If
            Verifica_Seguranca_Local = True
        Catch Ex As Exception
            Usarfuncao.MontaMsgErro(Ex.Message, True)
            Usarfuncao.MontaInsertErro(Ex.Message)
        End Try
    End Function

    Public Function AtribuiLicencas(ByVal ChaveGeral As String) As Boolean

        AtribuiLicencas = False

        ' Each stage appends a tag to the shared RotinaErro string, so the trail shows how far the
        ' method got.
        Usarfuncao.RotinaErro = Usarfuncao.RotinaErro & "_AtribuiLicencas1"
        Try
            Dim AtribuiLicencasInstancia As New ClassesSelleRioNet.ClasseFuncoesGerais
            Dim CriptografiaSegurancaInstancia As New SegurancaSelleRio.ClasseCriptografia
            Dim SerialHD As String
            Usarfuncao.RotinaErro = Usarfuncao.RotinaErro & "_AtribuiLicencas2"
            SerialHD = CriptografiaSegurancaInstancia.RetornaSerialHD

            ' Characters 1131 to 1230 of the key hold the expected disk serial, compared after
            ' trimming and ignoring case.
            If UCase(SerialHD) <> UCase(Mid(ChaveGeral, 1131, 100).Trim) Then
                MsgBox("A chave de segurança 1 encontrada no seu computador não confere com a da sua licença, entre em contato com seu revendedor.", 16, "Segurança SelleRio.net")
                AtribuiLicencas = False
                Exit Function
            End If

            Usarfuncao.RotinaErro = Usarfuncao.RotinaErro & "_AtribuiLicencas3"
            ' Characters 1231 to 1330 go to MACComputador, which returns False on a mismatch.
            If Usarfuncao.MACComputador(UCase(Mid(ChaveGeral, 1231, 100).Trim)) = False Then
                MsgBox("A chave de segurança 2 encontrada no seu computador não confere com a da sua licença, entre em contato com seu revendedor.", 16, "Segurança SelleRio.net")
                AtribuiLicencas = False
                Exit Function
            End If

            ' The ten characters from position 1331 act as the expiry date. Because Option Strict
            ' is Off, the text is converted for comparison with today's date, so the check fails
            ' once today is later than that date.
            If DateValue(Now.ToShortDateString) > UCase(Mid(ChaveGeral, 1331, 10).Trim) Then
                MsgBox("Data de execução expirada.", 16, "Segurança SelleRio.net")
                AtribuiLicencas = False
                Exit Function
            End If

            ' Position 1351 holds the runs used and 1361 the maximum. For example, 12 against 12
            ' fails because the check uses >=.
            If Usarfuncao.CDblMister(Mid(ChaveGeral, 1351, 10).Trim) >= Usarfuncao.CDblMister(Mid(ChaveGeral, 1361, 10).Trim) Then
                MsgBox("Numero máximo de execução expirado.", 16, "Segurança SelleRio.net")
                AtribuiLicencas = False
                Exit Function
            End If
            ' Two characters at position 11 give the till number; "05" yields CaixaNumero 5 and
            ' TerminalNumero 36.
            Usarfuncao.CaixaNumero = CDbl(Mid(ChaveGeral, 11, 2).Trim)
            'Terminal+31
            Usarfuncao.TerminalNumero = CDbl(Mid(ChaveGeral, 11, 2).Trim) + 31

            ' Owner, trade name, phone and state each occupy a 100-character slot, stored trimmed
            ' and upper-cased.
            Usarfuncao.ConfigProprietarioLicenca = UCase(Mid(ChaveGeral, 31, 100)).Trim
            Usarfuncao.ConfigNomeFantasia = UCase(Mid(ChaveGeral, 131, 100)).Trim
            Usarfuncao.ConfigTelefone = UCase(Mid(ChaveGeral, 831, 100)).Trim
            Usarfuncao.ConfigEstado = UCase(Mid(ChaveGeral, 631, 100)).Trim

            ''VERIFICA QUAIS SISTEMAS ESTA LICENCIADO
            If Mid(ChaveGeral, 1401, 10).Trim <> "" Then
                ' A blank flag slot leaves the previous value untouched. Otherwise CBool reads
                ' text such as "1" or "True" as True and "0" as False, and text it cannot read
                ' raises an exception that goes to the Catch.
                Licenca_Office = CBool(Mid(ChaveGeral, 1401, 10).Trim)
            End If
            If Mid(ChaveGeral, 1411, 1).Trim <> "" Then
                Licenca_BalcaoNFD = CBool(Mid(ChaveGeral, 1411, 1).Trim)
            End If

            If Mid(ChaveGeral, 1412, 1).Trim <> "" Then
                Licenca_MesaNFD = CBool(Mid(ChaveGeral, 1412, 1).Trim)
            End If

            If Mid(ChaveGeral, 1413, 1).Trim <> "" Then
                Licenca_CartaoNFD = CBool(Mid(ChaveGeral, 1413, 1).Trim)
            End If

            If Mid(ChaveGeral, 1414, 1).Trim <> "" Then
                Licenca_EntregaNFD = CBool(Mid(ChaveGeral, 1414, 1).Trim)
            End If
            If Mid(ChaveGeral, 1415, 1).Trim <> "" Then
                Licenca_TouchNFD = CBool(Mid(ChaveGeral, 1415, 1).Trim)
            End If

            If Mid(ChaveGeral, 1511, 1).Trim <> "" Then
                Licenca_BalcaoECF = CBool(Mid(ChaveGeral, 1511, 1).Trim)
            End If

            If Mid(ChaveGeral, 1512, 1).Trim <> "" Then
                Licenca_MesaECF = CBool(Mid(ChaveGeral, 1512, 1).Trim)
            End If

            If Mid(ChaveGeral, 1513, 1).Trim <> "" Then
                Licenca_CartaoECF = CBool(Mid(ChaveGeral, 1513, 1).Trim)
            End If

            If Mid(ChaveGeral, 1514, 1).Trim <> "" Then
                Licenca_EntregaECF = CBool(Mid(ChaveGeral, 1514, 1).Trim)
            End If
            If Mid(ChaveGeral, 1515, 1).Trim <> "" Then
                Licenca_TouchECF = CBool(Mid(ChaveGeral, 1515, 1).Trim)
            End If

            ' Count slots are ten characters each, from 1611 onward; a blank slot gives 0 and
            ' non-numeric text raises an exception.
            If Mid(ChaveGeral, 1611, 10).Trim <> "" Then
                Licenca_MT = CInt(Mid(ChaveGeral, 1611, 10).Trim)
            Else
                Licenca_MT = 0
            End If
            If Mid(ChaveGeral, 1621, 10).Trim <> "" Then
                Licenca_RF = CInt(Mid(ChaveGeral, 1621, 10).Trim)
            Else
                Licenca_RF = 0
            End If
            If Mid(ChaveGeral, 1631, 10).Trim <> "" Then
                Licenca_Pocket = CInt(Mid(ChaveGeral, 1631, 10).Trim)
            Else
                Licenca_Pocket = 0
            End If
            If Mid(ChaveGeral, 1641, 10).Trim <> "" Then
                Licenca_TEF = CBool(Mid(ChaveGeral, 1641, 10).Trim)
            End If
            If Mid(ChaveGeral, 1651, 10).Trim <> "" Then
                ' Any store count above zero turns Multilojas on. A blank slot turns it off but
                ' leaves the count from any earlier call.
                Licenca_Multilojas_Lojas = CInt(Mid(ChaveGeral, 1651, 10).Trim)
                If Licenca_Multilojas_Lojas > 0 Then
                    Licenca_Multilojas = True
                Else
                    Licenca_Multilojas = False
                End If
            Else
                Licenca_Multilojas = False
            End If

            If Mid(ChaveGeral, 1661, 10).Trim <> "" Then
                Licenca_Monitoramento = CInt(Mid(ChaveGeral, 1661, 10).Trim)
            Else
                Licenca_Monitoramento = 0
            End If

            ' Text slots are stored trimmed, and a blank slot gives an empty string.
            If Mid(ChaveGeral, 1671, 100).Trim <> "" Then
                Licenca_DiretorioSite = Mid(ChaveGeral, 1671, 100).Trim
            Else
                Licenca_DiretorioSite = ""
            End If

            If Mid(ChaveGeral, 1771, 10).Trim <> "" Then
                Licenca_VersaoLiberada = Mid(ChaveGeral, 1771, 10).Trim
            Else
                Licenca_VersaoLiberada = ""
            End If

            ' True is reached only after every check has passed and every field has been read.
            AtribuiLicencas = True

        Catch Ex As Exception
            Usarfuncao.MontaMsgErro(Ex.Message, True)
            Usarfuncao.MontaInsertErro(Ex.Message)
        End Try
    End Function

End Module
