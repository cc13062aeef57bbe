''' <summary>
''' Exercises the password helpers: a salted hash must verify only with the same password and salt,
''' MD5 output comes as uppercase hex, and byte arrays compare equal only with the same length and
''' contents.
''' </summary>
Public Class SeguridadTests

    <Fact>
    Sub InicioDeSesionAceptaLaContrasenaCorrectaYRechazaOtra()
        ' Stored as a user row keeps it: the salt and hash ComputeHash gave for the password.
        Dim guardado = CryptoUtils.ComputeHash("Secreto#2024", CryptoUtils.GenerateSalt())
        Dim usuario As New PERFILES_USUARIOS With {.Usuario = "admin", .PasswordSalt = guardado.Item1, .PasswordHash = guardado.Item2}

        Assert.True(CryptoUtils.VerifyPassword("Secreto#2024", usuario.PasswordSalt, usuario.PasswordHash))
        ' Changing only the first letter's case fails.
        Assert.False(CryptoUtils.VerifyPassword("secreto#2024", usuario.PasswordSalt, usuario.PasswordHash))
        ' The right password with a fresh salt fails, so the stored salt takes part in the check.
        Assert.False(CryptoUtils.VerifyPassword("Secreto#2024", CryptoUtils.GenerateSalt(), usuario.PasswordHash))
    End Sub

    <Fact>
    Sub CreateMD5DaLosDigitosHexEnMayusculas()
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", CryptoUtils.CreateMD5("abc"))
    End Sub

    <Fact>
    Sub HashesDeDistintaLongitudNoSonIguales()
        Assert.False(CryptoUtils.AreHashesEqual(New Byte() {1, 2, 3}, New Byte() {1, 2}))
        ' A trailing zero byte still leaves the lengths different.
        Assert.False(CryptoUtils.AreHashesEqual(New Byte() {1, 2}, New Byte() {1, 2, 0}))
        Assert.True(CryptoUtils.AreHashesEqual(New Byte() {1, 2}, New Byte() {1, 2}))
    End Sub

End Class
