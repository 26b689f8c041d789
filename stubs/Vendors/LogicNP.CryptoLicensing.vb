' Stands in for LogicNP.CryptoLicensing: only the machine code AddinModule.GetMachineCode asks for. It validates no licence.
Namespace LogicNP.CryptoLicensing

    Public Enum LicenseStorageMode
        ToFile
    End Enum

    Public Class CryptoLicense

        Public Sub New(storageMode As LicenseStorageMode, validationKey As String)
        End Sub

        ''' <summary>A code derived from this machine: the first 16 bytes of SHA-256 over machine and user name, as hex.</summary>
        Public Function GetLocalMachineCodeAsString() As String
            Using sha As SHA256 = SHA256.Create()
                Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(Environment.MachineName & "|" & Environment.UserName))
                Return BitConverter.ToString(hash, 0, 16).Replace("-", "")
            End Using
        End Function

    End Class

End Namespace
