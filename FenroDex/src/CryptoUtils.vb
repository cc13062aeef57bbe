Imports System.Security.Cryptography
Imports System.Text

Module CryptoUtils
    'HASH
    Private Const DefaultSaltByteSize = 24
    Private Const DefaultHashByteSize = 24
    Private Const HasingIterationsCount = 10101

    Function GenerateSalt(Optional ByVal saltByteSize As Integer = DefaultSaltByteSize) As Byte()
        Using generator As New RNGCryptoServiceProvider()
            '  Random number (cryptographically strong sequence of random values).
            Dim salt(saltByteSize - 1) As Byte
            '  Fills an array of bytes with a cryptographically strong sequence of random values. 
            generator.GetBytes(salt)
            '  Returns salt.
            Return salt
        End Using
    End Function

    Function ComputeHash(password As String, salt() As Byte, Optional iterations As Integer = HasingIterationsCount, Optional hashByteSize As Integer = DefaultHashByteSize) As Tuple(Of Byte(), Byte())
        ' Rfc2898DeriveBytes throws on salts under 8 bytes; IterationCount must be set before
        ' GetBytes.
        Using pbkdf2 As New Rfc2898DeriveBytes(password, salt)
            '  Uses the password to derive the key.
            pbkdf2.IterationCount = iterations
            '  Specifies the number of iterations used when deriving the key.
            Return New Tuple(Of Byte(), Byte())(salt, pbkdf2.GetBytes(hashByteSize))
            'Specifies hash
        End Using
    End Function

    Function VerifyPassword(ByVal password As String, ByVal passwordSalt As Byte(), ByVal passwordHash As Byte()) As Boolean
        Return AreHashesEqual(ComputeHash(password, passwordSalt).Item2, passwordHash)
    End Function

    Function AreHashesEqual(firstHash As Byte(), secondHash As Byte()) As Boolean
        ' The shorter length bounds the loop so indexing stays in range.
        Dim minHashLength As Integer = If(firstHash.Length <= secondHash.Length, firstHash.Length, secondHash.Length)
        ' Seeding with the length XOR makes arrays of unequal length compare False; the loop never
        ' exits early, so time depends only on the shorter length.
        Dim [xor] As Integer = firstHash.Length Xor secondHash.Length
        For i As Integer = 0 To minHashLength - 1
            [xor] = [xor] Or (firstHash(i) Xor secondHash(i))
        Next
        Return [xor] = 0
    End Function
    'MD5
    Function CreateMD5(ByVal input As String) As String
        ' Use input string to calculate MD5 hash
        Using hasher As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Dim inputBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(input)
            Dim hashBytes() As Byte = hasher.ComputeHash(inputBytes)

            ' Convert the byte array to hexadecimal string
            Dim sb As StringBuilder = New StringBuilder()
            For i As Integer = 0 To hashBytes.Length - 1
                ' "X2" writes two uppercase hex digits per byte: 16 digest bytes become 32
                ' characters.
                sb.Append(hashBytes(i).ToString("X2"))
            Next
            Return sb.ToString()
        End Using
    End Function

End Module
