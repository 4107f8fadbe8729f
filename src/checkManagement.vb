Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Checksums of the registration record, the query, the server reply and the help line codes.
''' </summary>
Module checkManagement

    ''' <summary>
    ''' Keyed hash (HMAC-SHA256) of text, as 64 upper-case hexadecimal characters.
    ''' </summary>
    Friend Function getKey(ByVal text As String, ByVal key As String) As String
        Using hmac As New HMACSHA256(Encoding.UTF8.GetBytes(key & ""))
            Return toHex(hmac.ComputeHash(Encoding.UTF8.GetBytes(text & "")))
        End Using
    End Function

    Friend Function getKeyMD5(ByVal text As String) As String
        Using hash As MD5 = MD5.Create()
            Return toHex(hash.ComputeHash(Encoding.UTF8.GetBytes(text)))
        End Using
    End Function

    Private Function toHex(ByVal bytes As Byte()) As String
        Return BitConverter.ToString(bytes).Replace("-", "")
    End Function

    ''' <summary>
    ''' Reads s column by column: character c of block b moves to c * (number of blocks) + b.
    ''' Characters after the last whole block stay in place.
    ''' </summary>
    Friend Function shuffleString(ByVal s As String, ByVal blockSize As Integer) As String
        Dim blocks As Integer = s.Length \ blockSize
        Dim chars As Char() = s.ToCharArray()
        For b As Integer = 0 To blocks - 1
            For c As Integer = 0 To blockSize - 1
                chars(c * blocks + b) = s(b * blockSize + c)
            Next
        Next
        Return New String(chars)
    End Function

    Friend Function unShuffleString(ByVal s As String, ByVal blockSize As Integer) As String
        Dim blocks As Integer = s.Length \ blockSize
        Dim chars As Char() = s.ToCharArray()
        For b As Integer = 0 To blocks - 1
            For c As Integer = 0 To blockSize - 1
                chars(b * blockSize + c) = s(c * blocks + b)
            Next
        Next
        Return New String(chars)
    End Function

    ''' <summary>
    ''' One upper-case letter for the install method ("0" when there is none).
    ''' </summary>
    Friend Function getInstallMethodCode(ByVal method As String) As String
        If (method = Nothing) Then
            Return "0"
        End If
        Return UCase(Left(method, 1))
    End Function

End Module
