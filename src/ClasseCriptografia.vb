Namespace SegurancaSelleRio

    Public Class ClasseCriptografia

        ''' <summary>
        ''' The serial number that the system reports for this computer's disk; where it reports
        ''' none, the identifier that the system keeps for this computer.
        ''' </summary>
        Public Function RetornaSerialHD() As String
            For Each Disco As String In IO.Directory.GetDirectories("/sys/block")
                For Each Arquivo As String In New String() {Disco & "/serial", Disco & "/device/serial"}
                    If IO.File.Exists(Arquivo) AndAlso IO.File.ReadAllText(Arquivo).Trim <> "" Then
                        Return IO.File.ReadAllText(Arquivo).Trim
                    End If
                Next
            Next

            Return IO.File.ReadAllText("/etc/machine-id").Trim
        End Function

    End Class

End Namespace
