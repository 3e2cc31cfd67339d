' Applies the RC4 stream cipher keyed by the class's PASSWORD constant. EnDeCrypt reinitializes
' the state at every call, so each call starts from the same keystream. Because it uses XOR, the
' same routine serves both directions.
Namespace General
    Public Class Cryptography

#Region "Members"
        Private Const PASSWORD As String = "REPLACE_WITH_ENCRYPTION_PASSWORD"
        Private Const CLASS_NAME As String = "Cryptography"

        Private sBox(0 To 255) As String
        Private key(0 To 255) As String
#End Region

        Private Sub RC4Initialize(ByVal strPwd As String)
            Try
                Dim y As Integer
                Dim j As Integer

                Dim intLen As Integer = Len(strPwd)

                'Calculate Key
                For y = 0 To 255
                    ' The password repeats to fill 256 slots. With a four-character password, slot
                    ' 5 takes character (5 Mod 4) + 1 = 2.
                    key(y) = Asc(Mid$(strPwd, ((y Mod intLen) + 1), 1))
                    sBox(y) = y
                Next y

                j = 0
                For y = 0 To 255
                    ' j accumulates slot and key values modulo 256, and swapping slots y and j
                    ' keeps sBox a permutation of 0 to 255.
                    j = (j + sBox(y) + key(y)) Mod 256
                    Dim temp As String = sBox(y)
                    sBox(y) = sBox(j)
                    sBox(j) = temp
                Next y
            Catch
                RaiseError(CLASS_NAME, "RC4Initialize", "")
            End Try
        End Sub

        Public Function EnDeCrypt(ByVal plaintxt As String) As String
            Try
                'Run the RC4 algorithm
                Dim i As Integer = 0
                Dim j As Integer = 0
                Dim cipher As String

                RC4Initialize(PASSWORD)

                For y As Integer = 1 To Len(plaintxt)
                    Dim k As Integer
                    i = (i + 1) Mod 256
                    j = (j + sBox(i)) Mod 256

                    ' swap values of S(x) and S(y) 
                    Dim temp As Char = sBox(i)
                    sBox(i) = sBox(j)
                    sBox(j) = temp

                    ' calculate K 
                    k = sBox((sBox(i) + sBox(j)) Mod 256)

                    ' encrypt 
                    cipher = cipher & Chr(Asc(Mid$(plaintxt, y, 1)) Xor k)
                Next y

                Return cipher
            Catch
                RaiseError(CLASS_NAME, "EnDeCrypt", "")
            End Try
        End Function
    End Class
End Namespace
