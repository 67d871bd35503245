' Stand-in for the commercial CryptoSysPKI library, which no registry serves: only the members
' that TelsaTo calls, written from its callers. The cryptography is BouncyCastle's.
Imports System.IO
Imports Org.BouncyCastle.Pkcs
Imports Org.BouncyCastle.Security
Imports Org.BouncyCastle.X509

Namespace CryptoSysPKI

    Public Class Pfx

        <Flags()>
        Public Enum Options
            [Default] = 0
            FormatPem = 1
        End Enum

        ''' <summary>
        ''' Writes outputFile as a PKCS#12 holding the DER certificate certFile and the private key
        ''' of keyFile (a PKCS#8 encrypted key, as a SAT CSD's .key), protected by password, which
        ''' also opens the key. With FormatPem the file is base64 between "-----BEGIN PKCS12-----"
        ''' and "-----END PKCS12-----". Returns 0 on success, otherwise 1 when an input file can't
        ''' be read, 2 when the key doesn't open with the password, 3 when the output can't be
        ''' written.
        ''' </summary>
        Public Shared Function MakeFile(ByVal outputFile As String, ByVal certFile As String, ByVal keyFile As String, ByVal password As String, ByVal friendlyName As String, ByVal options As Options) As Integer
            Dim certificado As X509Certificate
            Dim llave As Org.BouncyCastle.Crypto.AsymmetricKeyParameter
            Dim cer(), key() As Byte
            Try
                cer = File.ReadAllBytes(certFile)
                key = File.ReadAllBytes(keyFile)
            Catch ex As Exception
                Return 1
            End Try
            Try
                certificado = New X509CertificateParser().ReadCertificate(cer)
                llave = PrivateKeyFactory.DecryptKey(password.ToCharArray(), key)
            Catch ex As Exception
                Return 2
            End Try

            Dim almacen = New Pkcs12StoreBuilder().Build()
            Dim nombre = If(String.IsNullOrEmpty(friendlyName), "1", friendlyName)
            almacen.SetKeyEntry(nombre, New AsymmetricKeyEntry(llave), New X509CertificateEntry() {New X509CertificateEntry(certificado)})
            Dim pkcs12 As New MemoryStream()
            almacen.Save(pkcs12, password.ToCharArray(), New SecureRandom())
            Try
                If (options And Options.FormatPem) = Options.FormatPem Then
                    File.WriteAllText(outputFile, "-----BEGIN PKCS12-----" & vbCrLf &
                        Convert.ToBase64String(pkcs12.ToArray(), Base64FormattingOptions.InsertLineBreaks) & vbCrLf &
                        "-----END PKCS12-----" & vbCrLf)
                Else
                    File.WriteAllBytes(outputFile, pkcs12.ToArray())
                End If
            Catch ex As Exception
                Return 3
            End Try
            Return 0
        End Function

    End Class

End Namespace
