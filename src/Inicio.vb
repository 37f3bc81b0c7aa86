Module Inicio

    ' The window opens only once the licence check has passed.
    Public Sub Main()
        If Verifica_Seguranca_Local() Then
            Application.Run(New Frm_Backup_Dinamico)
        End If
    End Sub

End Module
