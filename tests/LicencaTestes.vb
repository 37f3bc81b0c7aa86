''' <summary>
''' Checks the licensing helpers: a file lock that another process holds, rejection of a key
''' carrying another disk's serial, number parsing that falls back to zero, and MAC matching. The
''' lock test starts a second copy of the test executable under mono.
''' </summary>
Public Class LicencaTestes

    Public Sub New()
        ' Resets the working directory to the build folder so that the relative "Tests.exe" path
        ' resolves there.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
    End Sub

    <Fact>
    Public Sub TrancaFalhaEnquantoOutroProcessoTemATrava()
        Dim Arquivo As String = "c:\ms\sellerionet\TesteTrava.txt"
        Dim Outro As Process = Process.Start(New ProcessStartInfo("mono", "Tests.exe """ & Arquivo & """") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        ' The child must print True before the parent tries the lock, which orders the two
        ' attempts.
        Assert.Equal("True", Outro.StandardOutput.ReadLine())
        Assert.False(Util.File.tranca(Arquivo))

        Outro.StandardInput.Close()
        Outro.WaitForExit()
        Assert.True(Util.File.tranca(Arquivo))
    End Sub

    <Fact>
    Public Sub LicencaComSerialDeOutroDiscoERecusada()
        ' The serial sits in a 100-character field at offset 1130, making the key 1930 characters
        ' long.
        Dim Chave As String = Space(1130) & "SERIAL DE OUTRO DISCO".PadRight(100) & Space(700)
        ' This starts True, so the assertion passes only if AtribuiLicencas returns False.
        Dim Resultado As Boolean = True
        Dim Textos = Responde(DialogResult.OK, Sub() Resultado = AtribuiLicencas(Chave))
        Assert.False(Resultado)
        Assert.StartsWith("A chave de segurança 1 ", Textos.Single())
    End Sub

    <Fact>
    Public Sub CDblMisterDaZeroParaTextoSemNumero()
        Assert.Equal(10.0, Usarfuncao.CDblMister("10"))
        Assert.Equal(0.0, Usarfuncao.CDblMister(""))
        Assert.Equal(0.0, Usarfuncao.CDblMister("dez"))
    End Sub

    <Fact>
    Public Sub MACComputadorRecusaEnderecoDeFora()
        Assert.False(Usarfuncao.MACComputador("00-00-5E-00-53-01"))
        Assert.False(Usarfuncao.MACComputador(""))
    End Sub

End Class
