Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Licence provider for the component. Without a key it shows a trial notice and fails once the
''' trial is over or the release date can't be read; with a runtime-mode key inside the designer it
''' only warns.
''' </summary>
Friend NotInheritable Class LicenseProvider
    Inherits System.ComponentModel.LicenseProvider
    ''' <summary>
    ''' Shared, so the check and its notice run at most once per AppDomain, whichever instance or
    ''' type asks first.
    ''' </summary>
    Private Shared runtimeMessageShown As Boolean

    Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As System.ComponentModel.License
        Dim result As System.ComponentModel.License
        Dim aldenoLicense As License
        Dim dialog As LicenseForm

        aldenoLicense = New License
        dialog = New LicenseForm
        Dim licenseKey As String

        licenseKey = aldenoLicense.LicenseKey

        ' Entered only for a missing key, or for a key whose mode is Runtime while the component
        ' is hosted in the designer.
        If Not runtimeMessageShown AndAlso (licenseKey = "" Or _
        (LicenseManager.UsageMode = LicenseUsageMode.Designtime And aldenoLicense.LicenseMode = LicenseUsageMode.Runtime)) Then

            ' Set before any dialog or Throw, so a failing check does not show the notice again on
            ' the next call.
            runtimeMessageShown = True

            If licenseKey = "" Then

                Dim count As Integer
                Dim licenseReleaseString As String

                licenseReleaseString = aldenoLicense.ReleaseDate()

                ' Checked before CDate below, so an unreadable date shows the licence notice
                ' instead of raising an InvalidCastException.
                If Not IsDate(licenseReleaseString) Then
                    dialog.ShowLicense(Decrypt("1/AEE44AnRQsQJKRJbpQtWFeq8ESBzsnyfP1ryADQUo48lEJSGfLgtxlQ1x6cbARvtVUBRfq+o991ZAM7/zdmn3Rx+6u8bUrgues35JaSEJEaXHc/wLhhY0gRcZtvlUyr4J4InSaz+U="))
                    Throw New Exception(Decrypt("1/AEE44AnRQsQJKRJbpQtWFeq8ESBzsnyfP1ryADQUo48lEJSGfLgtxlQ1x6cbARvtVUBRfq+o991ZAM7/zdmn3Rx+6u8bUrgues35JaSEJEaXHc/wLhhY0gRcZtvlUyr4J4InSaz+U="))
                End If

                'Check number of days remaining since the release date
                count = CInt(Decrypt("GMKC3eEYc8s=")) - DateDiff(DateInterval.Day, CDate(licenseReleaseString), Date.Today)

                'If expired show license and throw license error
                If count < 0 OrElse count > CInt(Decrypt("GMKC3eEYc8s=")) Then
                    ' With a trial length of N days, a release 5 days ago gives N - 5 days left; a
                    ' release 2 days ahead gives N + 2 and is rejected like an expiry.
                    aldenoLicense.UnlicensedExpired()
                    dialog.ShowLicense(Decrypt("1/AEE44AnRQsQJKRJbpQtWFeq8ESBzsnyfP1ryADQUo48lEJSGfLgtxlQ1x6cbARvtVUBRfq+o991ZAM7/zdmn3Rx+6u8bUrgues35JaSEJEaXHc/wLhhY0gRcZtvlUyr4J4InSaz+U="))
                    Throw New Exception(Decrypt("1/AEE44AnRQsQJKRJbpQtWFeq8ESBzsnyfP1ryADQUo48lEJSGfLgtxlQ1x6cbARvtVUBRfq+o991ZAM7/zdmn3Rx+6u8bUrgues35JaSEJEaXHc/wLhhY0gRcZtvlUyr4J4InSaz+U="))
                Else
                    ' Trial still running: only a notice is shown, nothing is thrown.
                    dialog.ShowLicense(Decrypt("T/64TxyAAyq5m0/lCjZWxxhbmQD6e/eU") & count.ToString & Decrypt("mkBarfzTSmDb7ed2O/geoG3cUSm4Gcylgoaf8pJ/W5GxcHcSv5Z/hw3W8LKRODq4XA7WnvE1PxXKVCvbdaKIAw=="))
                End If
            Else

                ' A key is present here, so this is only a warning and the key's licence is still
                ' returned below.
                aldenoLicense.UnlicensedRuntime()
                dialog.LicenseType = LicenseTypeEnum.Designtime
                dialog.ShowLicense(Decrypt("9f28Jq8jQUmKGsO0M7C5/1BBPXBBjEJueyc79NqJkMTW2HhNFMm970LOohpzPPPSCBIEA7pkEDa3raAyHVw3ycU/RhXUsba96JbZ8N/5ueppJ3PesN2shDBvle5KjAzaVDGjfXpY0mrogl326ijnXBdyIUszFN+FPhz1gMOeP0Ngeda8L2QKkB=="))
            End If

        End If

        ' With an empty key the unassigned result is returned, so the caller gets Nothing; only a
        ' key yields a License.
        If licenseKey = "" Then
            Return result
        Else
            Return aldenoLicense
        End If
    End Function

    '-----Crypto Code--- 
    Private Function Decrypt(ByVal cipherText As String) As String
        ' Convert the ciphertext string into a byte array.
        Dim encryptedData As Byte() = Convert.FromBase64String(cipherText)

        ' Create a new TripleDESCryptoServiceProvider object to execute the decryption 
        ' algorithm.
        Dim algorithm As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider

        Dim ascii As ASCIIEncoding = New ASCIIEncoding

        ' Make a new stream for reading the encrypted data.
        Dim encryptedStream As MemoryStream = New MemoryStream(encryptedData)

        ' Make a new stream for writing the decrypted data.
        Dim decryptedStream As MemoryStream = New MemoryStream

        ' Create the passcode that will be used to generate the key for the 
        ' decryption process. This passcode must be the same passcode that was 
        ' used for encryption.  
        Dim Passcode As String = "Y+9tTd2FWtfv3jkpq4ZExg=="

        ' Fixed salt used for the key derivation.
        Dim initVectorAsBytes As Byte()
        initVectorAsBytes = New Byte(0) {}

        ' The PasswordDeriveBytes class represents the password-based key derivation 
        ' functionality of PBKDF1 or PBKDF2, depending on the size of the key 
        ' requested. It uses an extension of PBKDF1 that allows a derived key of up 
        ' to 248 bytes (key stretching). The derived key is a cryptographic key 
        ' generated from a password.
        Dim passwordGenerator As PasswordDeriveBytes = New PasswordDeriveBytes(Passcode, initVectorAsBytes)

        ' Derive the key from the passcode that you created earlier, and create an 
        ' array to store it in.
        Dim DerivedKey() As Byte = passwordGenerator.GetBytes(24)

        ' Specify the key and initialization vector to use with the decryption 
        ' algorithm. Any attempt to decrypt the data using a different key or 
        ' initialization vector than the ones used for encryption will lead to 
        ' decryption failure.
        algorithm.Key = DerivedKey
        ' The IV is the next 8 bytes after the 24-byte key from the same generator, so swapping
        ' these two GetBytes calls changes both values and every stored text fails to decrypt.
        algorithm.IV = passwordGenerator.GetBytes(8)

        ' Create a new CryptoStream to execute the decryption using the data stream 
        ' and algorithm.
        Dim StreamReader As CryptoStream = New CryptoStream(encryptedStream, algorithm.CreateDecryptor, CryptoStreamMode.Read)

        ' These classes support the reading and writing of bytes in a stream from
        ' a backing store.
        Dim writer As StreamWriter = New StreamWriter(decryptedStream)
        Dim reader As StreamReader = New StreamReader(StreamReader)

        ' Read the data from the CryptoStream and store it in the MemoryStream.
        writer.Write(reader.ReadToEnd)

        ' Flush the writer so that any remaining data is moved to the
        ' underlying MemoryStream.
        writer.Flush()

        ' Completely clear the contents of the CryptoStream.
        StreamReader.Clear()

        ' Completely clear the Key and Initialization vector property information on 
        ' the decryption algorithm.
        algorithm.Clear()


        Dim byteConverter As UnicodeEncoding = New UnicodeEncoding

        ' Convert the decrypted data to a string and return it.
        Return byteConverter.GetString(decryptedStream.ToArray)

    End Function
End Class
