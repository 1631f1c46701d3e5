' Encrypts data with RSA public keys in fixed-size blocks, decrypts it with a private key read
' from a PEM file, and prepares the text files around that work: it splits one input file in two
' at its first CGIT1 record, adds or removes a fixed-width header line, and writes the cipher text
' out. Encryption splits the plaintext into blocks of the key length minus 11 bytes and encrypts
' each block with PKCS#1 v1.5 padding. It then either joins the Base64 of every block or appends
' the raw blocks to one byte array. Decryption relies on that layout, cutting the Base64 text into
' equal chunks whose length it derives from the key size alone. Header lines may end with a
' 32-character lowercase MD5 of the remaining text, and the header helpers write that text to a
' _copy file beside the original.
Imports System.IO
Imports System.Text
Imports ICSharpCode.SharpZipLib
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.RSACryptoServiceProvider
Imports System.Security.Cryptography

Public Class RSAEncryption

    ''' <summary>
    ''' Encrypts the UTF-8 bytes of strPlainText with the public key of the certificate file at
    ''' strPublicKey, a path passed to the X509Certificate constructor. iBitsChiavi must be the
    ''' key's size in bits, because block and output sizes come from it and not from the key. With
    ''' bBase64 the Base64 of each encrypted block is concatenated and returned. Otherwise the
    ''' return is an empty string and the raw blocks are appended in order to arByteResult.
    ''' </summary>
    Private Function EncryptString(ByVal strPlainText As String, ByVal strPublicKey As String, ByVal iBitsChiavi As Integer, Optional ByVal bBase64 As Boolean = True, Optional ByRef arByteResult As Byte() = Nothing) As String
        Try
            Dim bPlainText As Byte()
            Dim publicKey As System.Security.Cryptography.X509Certificates.X509Certificate
            Dim cert As X509Certificate2
            Dim iByteChiave As Integer
            Dim lLunghezzaTestoInChiaro As Integer
            Dim iNumeroCicli As Integer
            Dim arPublicKey As Byte()
            Dim iCiclo As Integer
            Dim iLunghezzaBlocco As Integer
            Dim xPublicKey As String
            Dim sbTextCipher As StringBuilder
            Dim arByteCipher As Byte()
            Dim arByteTextBlockPlain As Byte()
            Dim iLunghezzaCrypt As Long
            Dim i As Integer
            Dim rsa As System.Security.Cryptography.RSACryptoServiceProvider

            'legge il certificato
            publicKey = New X509Certificates.X509Certificate(strPublicKey)
            arPublicKey = publicKey.GetPublicKey
            'recupera la chiave pubblica
            cert = New X509Certificate2(publicKey)
            ' ToXmlString(False) exports only the public modulus and exponent, which FromXmlString
            ' then loads into a fresh provider used for Encrypt.
            xPublicKey = cert.PublicKey.Key.ToXmlString(False)
            rsa = New RSACryptoServiceProvider()
            'applica la chiave pubblica
            rsa.FromXmlString(xPublicKey)

            ' "/" is floating-point division and the assignment rounds the result to Integer; for
            ' any multiple of 8 it is exact, e.g. 1024 gives 128.
            iByteChiave = iBitsChiavi / 8
            bPlainText = Encoding.UTF8.GetBytes(strPlainText)
            ' PKCS#1 v1.5 padding, chosen by the False argument to Encrypt, takes 11 bytes of each
            ' block, so a 128-byte key carries at most 117 plaintext bytes per block.
            iLunghezzaBlocco = iByteChiave - 11
            lLunghezzaTestoInChiaro = bPlainText.Length
            ' The loop below runs iNumeroCicli + 1 times to cover a final partial block. With 250
            ' bytes and 117-byte blocks this is 2, giving blocks of 117, 117 and 16 bytes. With
            ' exactly 234 bytes the third pass finds 0 bytes left and leaves the loop.
            iNumeroCicli = Math.Truncate(lLunghezzaTestoInChiaro / iLunghezzaBlocco)
            sbTextCipher = New StringBuilder()
            ' Gives the caller a new array on every call; in the raw branch the first ReDim
            ' Preserve overwrites this single element.
            ReDim arByteResult(0)

            'ciclo di crittazione
            For iCiclo = 0 To iNumeroCicli

                'legge il blocco da cifrare
                If lLunghezzaTestoInChiaro - (iLunghezzaBlocco * iCiclo) > iLunghezzaBlocco Then
                    ' A block is full only while more than one block's worth remains; an exact
                    ' remainder falls to the Else and is taken whole.
                    iLunghezzaCrypt = iLunghezzaBlocco
                Else
                    iLunghezzaCrypt = lLunghezzaTestoInChiaro - (iLunghezzaBlocco * iCiclo)
                End If

                'Verifica se sono arrivato in fondo
                If iLunghezzaCrypt = 0 Then
                    Exit For
                End If

                ' Sized to the block just measured, so BlockCopy copies exactly iLunghezzaCrypt
                ' bytes starting at offset iLunghezzaBlocco * iCiclo.
                ReDim arByteTextBlockPlain(iLunghezzaCrypt - 1)
                Buffer.BlockCopy(bPlainText, iLunghezzaBlocco * iCiclo, arByteTextBlockPlain, 0, arByteTextBlockPlain.Length)

                ' Each encrypted block is as long as the key modulus, however many plaintext bytes
                ' went in, and this is what lets the decrypting side cut the text into equal
                ' pieces.
                arByteCipher = rsa.Encrypt(arByteTextBlockPlain, False)
                If bBase64 Then
                    'convert to base 64 array of byte
                    sbTextCipher.Append(Convert.ToBase64String(arByteCipher))
                Else
                    ' Grows the array to hold iCiclo + 1 whole cipher blocks, taking every block
                    ' to be as long as this one; the copy below then fills its last
                    ' arByteCipher.Length bytes. With 128-byte blocks the second pass resizes to
                    ' 256 bytes and writes indexes 128 to 255.
                    ReDim Preserve arByteResult(arByteCipher.Length * (iCiclo + 1) - 1)
                    For i = 0 To arByteCipher.Length - 1
                        arByteResult(arByteResult.Length + i - arByteCipher.Length) = arByteCipher(i)
                    Next
                End If
            Next
            ' In raw mode nothing was appended to the builder, so this is an empty string.
            EncryptString = sbTextCipher.ToString()
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same block scheme as EncryptString, but the plaintext is the byte array as given
    ''' and the key is one of the two embedded ones, chosen by sFileType. For the first pair of
    ''' names the key is already RSA XML. For the second it is a certificate whose public key is
    ''' exported to XML.
    ''' </summary>
    Private Function EncryptBinary(ByVal arBytePlain As Byte(), ByVal sFileType As String, ByVal iBitsChiavi As Integer, Optional ByVal bBase64 As Boolean = True, Optional ByRef arByteResult As Byte() = Nothing) As String
        Try
            Dim xPublicKey As String
            Dim rsa As System.Security.Cryptography.RSACryptoServiceProvider
            Dim bPlainText As Byte()
            Dim iByteChiave, lLunghezzaTestoInChiaro, i, iNumeroCicli, iCiclo, iLunghezzaBlocco As Integer
            Dim sbTextCipher As StringBuilder
            Dim arByteCipher As Byte()
            Dim arByteTextBlockPlain As Byte()
            Dim iLunghezzaCrypt As Long
            Dim publicKey As System.Security.Cryptography.X509Certificates.X509Certificate
            Dim cert As X509Certificate2
            Dim arPublicKey As Byte()
            ' Each key has two names, compared case-insensitively: the fund's and the one the
            ' export files carry (INPGI, CASAGIT). Any other value leaves xPublicKey empty.
            If UCase(sFileType) = "GARLERIA" Or UCase(sFileType) = "INPGI" Then
                xPublicKey = GETChiavePubblicaGarleria()
            ElseIf UCase(sFileType) = "ZALROVO" Or UCase(sFileType) = "CASAGIT" Then
                'legge il certificato
                publicKey = New X509Certificates.X509Certificate(Encoding.UTF8.GetBytes(GETChiavePubblicaZalrovo()))
                'recupera la chiave pubblica
                arPublicKey = publicKey.GetPublicKey
                ' The certificate text goes in as UTF-8 bytes and its public key comes out as XML,
                ' so both branches hand FromXmlString the same kind of value.
                cert = New X509Certificate2(publicKey)
                xPublicKey = cert.PublicKey.Key.ToXmlString(False)
            End If

            rsa = New RSACryptoServiceProvider()
            'applica la chiave pubblica
            rsa.FromXmlString(xPublicKey)

            iByteChiave = iBitsChiavi / 8
            bPlainText = arBytePlain
            iLunghezzaBlocco = iByteChiave - 11
            lLunghezzaTestoInChiaro = bPlainText.Length
            ' This split is identical to the one in EncryptString. A change to the block size must
            ' be made in both places and kept in line with the Base64 chunk length that
            ' DecryptBinary derives.
            iNumeroCicli = Math.Truncate(lLunghezzaTestoInChiaro / iLunghezzaBlocco)
            sbTextCipher = New StringBuilder()
            ReDim arByteResult(0)
            'ciclo di crittazione
            For iCiclo = 0 To iNumeroCicli

                'legge il blocco da cifrare
                If lLunghezzaTestoInChiaro - (iLunghezzaBlocco * iCiclo) > iLunghezzaBlocco Then
                    iLunghezzaCrypt = iLunghezzaBlocco
                Else
                    iLunghezzaCrypt = lLunghezzaTestoInChiaro - (iLunghezzaBlocco * iCiclo)
                End If

                'Verifica se sono arrivato in fondo
                If iLunghezzaCrypt = 0 Then
                    Exit For
                End If

                ReDim arByteTextBlockPlain(iLunghezzaCrypt - 1)
                Buffer.BlockCopy(bPlainText, iLunghezzaBlocco * iCiclo, arByteTextBlockPlain, 0, arByteTextBlockPlain.Length)

                arByteCipher = rsa.Encrypt(arByteTextBlockPlain, False)
                If bBase64 Then

                    'convert to base 64 array of byte
                    sbTextCipher.Append(Convert.ToBase64String(arByteCipher))
                Else
                    ReDim Preserve arByteResult(arByteCipher.Length * (iCiclo + 1) - 1)
                    For i = 0 To arByteCipher.Length - 1
                        arByteResult(arByteResult.Length + i - arByteCipher.Length) = arByteCipher(i)
                    Next

                End If
            Next
            EncryptBinary = sbTextCipher.ToString()
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reverses EncryptString's Base64 output. strPrivateKey is the path of a PEM private key file,
    ''' and each chunk of the text is decoded, decrypted, and the plaintext bytes joined before
    ''' UTF-8 decoding. The text must hold only the concatenated Base64, without the leading spaces,
    ''' line breaks or # filler that ScriviFileCriptato adds.
    ''' </summary>
    Private Function DecryptString(ByVal strCipherText As String, ByVal strPrivateKey As String, ByVal iBitsChiavi As Integer) As String
        Try
            Dim resultBytes As ArrayList
            Dim iLunghezzaBlocco As Integer
            Dim iNumeroCicli As Integer
            Dim iCiclo As Integer
            Dim rsa As System.Security.Cryptography.RSACryptoServiceProvider
            Dim arTextBlockCipher As Byte()

            rsa = New RSACryptoServiceProvider()
            ' DecodePrivateKey returns Nothing for a key not in the PKCS#1 layout, so rsa can be
            ' Nothing here.
            rsa = ReadPrivateKeyFromFile(strPrivateKey)

            'calcola la lunghezza del blocco da cifrare in base 64
            If (iBitsChiavi / 8) Mod 3 <> 0 Then
                '512 > 4no 704 > 4si 1024 > 4no 2048 > 4si
                iLunghezzaBlocco = Math.Truncate(iBitsChiavi / 8 / 3) * 4 + 4
            Else
                ' A block of n bytes encodes to 4 * ceil(n / 3) Base64 characters. 128 bytes give
                ' 42 * 4 + 4 = 172 through the If branch, and 2048 bits give 85 * 4 + 4 = 344. A
                ' size divisible by 3, such as 96 bytes, gives 96 / 3 * 4 = 128 here.
                iLunghezzaBlocco = Math.Truncate(iBitsChiavi / 8 / 3) * 4
            End If
            ' Only whole chunks are decrypted and any shorter tail is not read, so 345 characters
            ' with 172-character chunks gives 2 passes.
            iNumeroCicli = Math.Truncate(strCipherText.Length / iLunghezzaBlocco)

            resultBytes = New ArrayList()
            For iCiclo = 0 To iNumeroCicli - 1
                'legge il blocco da cifrare
                arTextBlockCipher = Convert.FromBase64String(strCipherText.Substring(iLunghezzaBlocco * iCiclo, iLunghezzaBlocco))
                'decodifica
                resultBytes.AddRange(rsa.Decrypt(arTextBlockCipher, False))
            Next
            ' The ArrayList holds the bytes boxed, and ToArray with the Byte type turns them back
            ' into a Byte() for UTF8.GetString. Blocks are joined before decoding, so a multibyte
            ' character split across two blocks is rebuilt intact.
            DecryptString = Encoding.UTF8.GetString(resultBytes.ToArray(Type.GetType("System.Byte")))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works like DecryptString but returns the joined plaintext bytes as they are, the counterpart
    ''' of EncryptBinary with Base64 output. It is the only public decryption method of the class.
    ''' </summary>
    Public Function DecryptBinary(ByVal strCipherText As String, ByVal strPrivateKey As String, ByVal iBitsChiavi As Integer) As Byte()
        Try
            Dim resultBytes As ArrayList
            Dim iLunghezzaBlocco As Integer
            Dim iNumeroCicli As Integer
            Dim iCiclo As Integer
            Dim rsa As System.Security.Cryptography.RSACryptoServiceProvider
            Dim arTextBlockCipher As Byte()

            rsa = New RSACryptoServiceProvider()
            rsa = ReadPrivateKeyFromFile(strPrivateKey)

            'calcola la lunghezza del blocco da cifrare in base 64
            If (iBitsChiavi / 8) Mod 3 <> 0 Then
                '512 > 4no 704 > 4si 1024 > 4no 2048 > 4si
                iLunghezzaBlocco = Math.Truncate(iBitsChiavi / 8 / 3) * 4 + 4
            Else
                iLunghezzaBlocco = Math.Truncate(iBitsChiavi / 8 / 3) * 4
            End If
            iNumeroCicli = Math.Truncate(strCipherText.Length / iLunghezzaBlocco)

            resultBytes = New ArrayList()
            For iCiclo = 0 To iNumeroCicli - 1
                'legge il blocco da cifrare
                arTextBlockCipher = Convert.FromBase64String(strCipherText.Substring(iLunghezzaBlocco * iCiclo, iLunghezzaBlocco))
                'decodifica
                resultBytes.AddRange(rsa.Decrypt(arTextBlockCipher, False))
            Next
            DecryptBinary = resultBytes.ToArray(Type.GetType("System.Byte"))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the private key from a PEM file. Every line containing neither -----BEGIN nor
    ''' -----END, in any case, is joined into one Base64 string, which is decoded to DER and parsed
    ''' by DecodePrivateKey. The file must therefore hold only the marker lines and the Base64 body.
    ''' </summary>
    Private Function ReadPrivateKeyFromFile(ByVal sKeyFile As String) As RSACryptoServiceProvider
        Try
            Dim hFileKey As Integer
            Dim sKey, sTempKey As String
            Dim arPrivateKey As Byte()
            Dim rsaKey As RSACryptoServiceProvider

            hFileKey = FreeFile()
            ' FreeFile returns the next number not yet in use, so it is taken right before
            ' FileOpen; the file is opened shared for reading.
            FileOpen(hFileKey, sKeyFile, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)

            Do While Not EOF(hFileKey)
                sTempKey = LineInput(hFileKey)
                If InStr(UCase(sTempKey), "-----BEGIN") = 0 And InStr(UCase(sTempKey), "-----END") = 0 Then
                    ' LineInput drops the line terminator, so the pieces join into continuous
                    ' Base64. sKey starts as Nothing, which &= treats as an empty string.
                    sKey &= sTempKey
                End If
            Loop
            FileClose(hFileKey)

            arPrivateKey = Convert.FromBase64String(sKey)
            rsaKey = DecodePrivateKey(arPrivateKey)

            Return rsaKey
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Parses a DER-encoded PKCS#1 RSAPrivateKey. An unexpected structure gives Nothing; an
    ''' exception, such as a key cut short, is passed on.
    ''' </summary>
    Private Function DecodePrivateKey(ByVal privkey() As Byte) As RSACryptoServiceProvider
        ' --------- Set up stream to decode the asn.1 encoded RSA private key ------
        Dim mem As MemoryStream = New MemoryStream(privkey)
        Dim binr As BinaryReader = New BinaryReader(mem)  'wrap Memory Stream with BinaryReader for easy reading
        Dim bt As Byte = 0

        Dim twobytes As UShort = 0
        Dim elems As Integer = 0
        Try
            ' ReadUInt16 is little-endian, so the bytes 30 81 read as &H8130: a SEQUENCE tag whose
            ' length sits in one extra byte, skipped here. The bytes 30 82 mean a two-byte length.
            ' Any other start, including a short-form length, returns Nothing.
            twobytes = binr.ReadUInt16()
            If (twobytes = &H8130) Then
                binr.ReadByte() 'advance 1 byte
            ElseIf (twobytes = &H8230) Then
                binr.ReadInt16() 'advance 2 bytes
            Else
                Return Nothing
            End If

            ' The bytes 02 01 read as &H102, an INTEGER one byte long, which must hold version 0.
            twobytes = binr.ReadUInt16()
            If (twobytes <> &H102) Then 'version number
                Return Nothing
            End If
            bt = binr.ReadByte()
            If (bt <> &H0) Then
                Return Nothing
            End If

            ' --------  all private key components are Integer sequences ----------------

            Dim elems2 As Integer = GetIntegerSize(binr)
            ' The eight INTEGERs follow in fixed PKCS#1 order: modulus, public exponent, private
            ' exponent, the two primes, their two exponents and the coefficient. The reads must
            ' stay in this sequence, and each length comes from GetIntegerSize with leading zero
            ' bytes already skipped.
            Dim MODULUS() As Byte = binr.ReadBytes(elems2)

            elems2 = GetIntegerSize(binr)
            Dim E() As Byte = binr.ReadBytes(elems2)

            elems2 = GetIntegerSize(binr)
            Dim D() As Byte = binr.ReadBytes(elems2)

            elems2 = GetIntegerSize(binr)
            Dim P() As Byte = binr.ReadBytes(elems2)

            elems2 = GetIntegerSize(binr)
            Dim Q() As Byte = binr.ReadBytes(elems2)

            elems2 = GetIntegerSize(binr)
            Dim DP() As Byte = binr.ReadBytes(elems2)

            elems2 = GetIntegerSize(binr)
            Dim DQ() As Byte = binr.ReadBytes(elems2)

            elems2 = GetIntegerSize(binr)
            Dim IQ() As Byte = binr.ReadBytes(elems2)

            ' ------- create RSACryptoServiceProvider instance and initialize with private key -----
            Dim CspParameters As System.Security.Cryptography.CspParameters = New System.Security.Cryptography.CspParameters()
            ' UseMachineKeyStore places the provider's key container in the machine key store
            ' rather than the user profile.
            CspParameters.Flags = CspProviderFlags.UseMachineKeyStore
            ' The 1024 is only the provider's starting size; ImportParameters below puts in the
            ' parsed key, which is the one Decrypt uses.
            Dim RSA As System.Security.Cryptography.RSACryptoServiceProvider = New System.Security.Cryptography.RSACryptoServiceProvider(1024, CspParameters)
            Dim RSAparams As System.Security.Cryptography.RSAParameters = New System.Security.Cryptography.RSAParameters()
            RSAparams.Modulus = MODULUS
            RSAparams.Exponent = E
            RSAparams.D = D
            RSAparams.P = P
            RSAparams.Q = Q
            RSAparams.DP = DP
            RSAparams.DQ = DQ
            RSAparams.InverseQ = IQ
            ' ImportParameters needs consistent lengths: with a modulus of n bytes, D has n bytes
            ' and P, Q, DP, DQ and InverseQ have n / 2 bytes each.
            RSA.ImportParameters(RSAparams)
            Return RSA
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing the reader also closes the MemoryStream under it, on every path including
            ' the ones that return Nothing.
            binr.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads a DER INTEGER header and returns the number of value bytes still to read, leaving the
    ''' stream at the first nonzero value byte. A tag other than 02 returns 0 after consuming that
    ''' one byte.
    ''' </summary>
    Private Function GetIntegerSize(ByVal binr As BinaryReader) As Integer
        Dim bt As Byte = 0
        Dim count As Integer = 0
        bt = binr.ReadByte()
        If (bt <> &H2) Then
            Return 0
        End If
        bt = binr.ReadByte()

        ' 81 means the length is the next byte and 82 means the next two bytes, big-endian; any
        ' other byte is itself the length. So 02 81 81 gives 129 and 02 82 01 01 gives 257.
        If (bt = &H81) Then
            count = binr.ReadByte()
            ' data size in next byte
        Else
            If (bt = &H82) Then
                Dim highbyte As Byte = 0
                Dim lowbyte As Byte = 0
                Dim modint() As Byte = {0, 0, 0, 0}
                highbyte = binr.ReadByte()
                ' data size in next 2 bytes
                lowbyte = binr.ReadByte()
                ' The two bytes are rebuilt little-endian for BitConverter: a high byte 01 and low
                ' byte 00 become {0, 1, 0, 0}, which reads as 256.
                modint(0) = lowbyte
                modint(1) = highbyte
                modint(2) = &H0
                modint(3) = &H0
                count = BitConverter.ToInt32(modint, 0)
            Else
                count = bt
            End If
        End If


        ' Leading 00 bytes, which DER puts before a value whose top bit is set, are consumed and
        ' subtracted from the count, so 129 with one zero gives 128.
        While binr.ReadByte() = &H0
            'remove high order zeros in data
            count = count - 1
        End While
        binr.BaseStream.Seek(-1, SeekOrigin.Current)

        'last ReadByte wasn't a removed zero, so back up a byte
        Return count
    End Function

    ''' <summary>
    ''' Returns the MD5 of the UTF-8 bytes of strData as 32 lowercase hex characters, the exact
    ''' width the header methods reserve at the end of a line.
    ''' </summary>
    Private Function MD5CalcString(ByVal strData As String) As String
        Try
            Dim arByteData As Byte()
            Dim arByteHashValue As Byte()

            Dim MD5Obj As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()

            arByteData = Encoding.UTF8.GetBytes(strData)
            arByteHashValue = MD5Obj.ComputeHash(arByteData)
            MD5Obj = Nothing

            MD5CalcString = ByteArrayToString(arByteHashValue)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes two hex digits per byte, so 16 bytes give 32 characters. "X2" formats in uppercase
    ''' and ToLower turns the result lowercase, so 171 becomes "ab".
    ''' </summary>
    Private Function ByteArrayToString(ByVal arrInput() As Byte) As String
        Try
            Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder(arrInput.Length)
            Dim i As Integer
            For i = 0 To arrInput.Length - 1
                sb.Append(arrInput(i).ToString("X2"))
            Next i
            ByteArrayToString = sb.ToString().ToLower()
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes the encrypted result to sNomeFile. With bBase64 the text in sCryptString is cut into
    ''' lines iLineLenght wide, each a space followed by Base64, after an optional first line.
    ''' Otherwise only arResultByte is written, as raw bytes, and sCryptString is not used.
    ''' </summary>
    Public Sub ScriviFileCriptato(ByVal sNomeFile As String, ByVal iLineLenght As Integer, ByVal sCryptString As System.Text.StringBuilder, Optional ByVal arResultByte As Byte() = Nothing, Optional ByVal bBase64 As Boolean = True, Optional ByVal sFirstLine As String = "")
        Dim hFileCrypt As Integer
        Try
            Dim s As String
            Dim i As Integer
            If bBase64 Then
                hFileCrypt = FreeFile()
                FileOpen(hFileCrypt, sNomeFile, OpenMode.Output, OpenAccess.Write, OpenShare.Shared)
                ' sFirstLine must be at least iLineLenght characters or Substring throws (the Catch
                ' closes the file). Longer text is cut.
                If sFirstLine <> "" Then PrintLine(hFileCrypt, sFirstLine.Substring(0, iLineLenght))
                ' From here iLineLenght is the number of Base64 characters per line, one less than
                ' the line width to leave room for the leading space.
                iLineLenght -= 1
                s = sCryptString.ToString
                For i = 0 To s.Length - 1 Step iLineLenght
                    ' With width 100 and 250 characters, two full lines of 99 characters are
                    ' written. The last line is a space, 52 characters and 47 # fillers, written
                    ' with Print so the file has no final line break. When the length is an exact
                    ' multiple of 99 every line goes through PrintLine and the file does end with
                    ' one.
                    If (s.Length - i) >= iLineLenght Then
                        PrintLine(hFileCrypt, " " & s.Substring(i, iLineLenght))
                    Else
                        Print(hFileCrypt, " " & s.Substring(i).PadRight(iLineLenght, "#"c))
                        Exit For
                    End If
                Next
                FileClose(hFileCrypt)
            Else
                ' File.Create replaces any existing file, and BinaryWriter.Write(Byte()) writes
                ' the array with no length prefix.
                Dim fileStream As FileStream = File.Create(sNomeFile)
                Dim writer As New BinaryWriter(fileStream)
                writer.Write(arResultByte)
                writer.Close()
                fileStream.Close()
            End If
        Catch ex As Exception
            ' Closing in the Catch releases the file number before the exception goes on to the
            ' caller.
            FileClose(hFileCrypt)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Two passes: the first counts records, the second writes them. Lines before the first CGIT1
    ''' record go to sFileGarleria; that record and everything after go to sFileZalrovo.
    ''' </summary>
    Public Sub DividiFile(ByVal sFileAgenziaEntrate As String, ByVal iLineLenght As Integer, ByVal sFileGarleria As String, ByVal sFileZalrovo As String)
        ' The file numbers are declared outside the Try so the Catch can close them.
        Dim hFileGarleria, hFileZalrovo, hFileAgenziaEntrate As Integer
        Try
            Dim s As String
            Dim i, iRecordGARLERIA, iRecordZALROVO As Integer
            Dim bFirstFileGarleria As Boolean
            hFileAgenziaEntrate = FreeFile()
            FileOpen(hFileAgenziaEntrate, sFileAgenziaEntrate, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            iRecordGARLERIA = 0
            iRecordZALROVO = 0
            bFirstFileGarleria = True
            ' The first pass stops at the first empty line, as the second pass does, so lines
            ' after it reach neither output file. Each nonempty line must be at least 20
            ' characters long, since columns 16 to 20 are read for the record type.
            Do While Not EOF(hFileAgenziaEntrate)
                s = LineInput(hFileAgenziaEntrate)
                If s = "" Then
                    Exit Do
                Else
                    ' This is the header CreaPrimaRigaCasagit builds, with CGIT1 after 15 spaces
                    ' in exactly these columns; the comparison ignores case.
                    If UCase(s.Substring(15, 5)) = "CGIT1" Then
                        '<RECORD TESTA IMMOBILE>
                        bFirstFileGarleria = False
                    End If
                    If bFirstFileGarleria Then
                        '<RECORDS GARLERIA>
                        iRecordGARLERIA += 1
                        ' Counting these lines in both counters makes iRecordZALROVO the total
                        ' number of lines read.
                        iRecordZALROVO += 1
                    Else
                        '<RECORDS ZALROVO>
                        iRecordZALROVO += 1
                    End If

                End If
            Loop
            FileClose(hFileAgenziaEntrate)

            ' Each FreeFile is followed at once by its FileOpen, because FreeFile only returns a
            ' number not yet in use and two calls in a row would return the same number. Both
            ' outputs are created here, so sFileZalrovo exists, empty, even when no CGIT1 line is
            ' found.
            hFileGarleria = FreeFile()
            FileOpen(hFileGarleria, sFileGarleria, OpenMode.Output, OpenAccess.Write, OpenShare.Shared)
            hFileZalrovo = FreeFile()
            FileOpen(hFileZalrovo, sFileZalrovo, OpenMode.Output, OpenAccess.Write, OpenShare.Shared)
            hFileAgenziaEntrate = FreeFile()
            FileOpen(hFileAgenziaEntrate, sFileAgenziaEntrate, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            i = 0
            bFirstFileGarleria = True
            s = ""
            While Not EOF(hFileAgenziaEntrate)

                s = LineInput(hFileAgenziaEntrate)
                If s = "" Then
                    Exit While
                ElseIf UCase(s.Substring(15, 5)) = "CGIT1" Then
                    '<RECORD TESTA IMMOBILE>
                    PrintLine(hFileZalrovo, s)
                    ' The flag is never reset, so any later CGIT1 line also goes to sFileZalrovo.
                    bFirstFileGarleria = False
                ElseIf bFirstFileGarleria = True Then
                    ' iRecordGARLERIA - 1 is the index of the last line before the header.
                    If i = iRecordGARLERIA - 1 Then ' niente riga vuota alla fine
                        Print(hFileGarleria, s)
                    Else
                        PrintLine(hFileGarleria, s)
                    End If
                ElseIf bFirstFileGarleria = False Then
                    ' iRecordZALROVO - 1 is the index of the last line of the file.
                    If i = iRecordZALROVO - 1 Then ' niente riga vuota alla fine
                        Print(hFileZalrovo, s)
                    Else
                        PrintLine(hFileZalrovo, s)
                    End If
                End If
                i += 1
            End While
            FileClose(hFileAgenziaEntrate)
            FileClose(hFileGarleria)
            FileClose(hFileZalrovo)
        Catch ex As Exception
            FileClose(hFileAgenziaEntrate, hFileGarleria, hFileZalrovo)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first embedded public key, already in the RSAKeyValue XML form that
    ''' FromXmlString reads, holding only the modulus and public exponent.
    ''' </summary>
    Private Function GETChiavePubblicaGarleria() As String
        Try
            Dim sTextPublicKey As String
            sTextPublicKey = "<RSAKeyValue><Modulus>3S5XzXYMWFulCIYtV7au/S8eLb0nR0ZKKQRbsuSpwjUTgAgSZNZyJmxFEhwT9XOHP9KnYKddTYzs2+M3kwo623QIifdnc+q2iKI/DIWE6p4FZBRikqVrau9XyDhpjUdKzqmYwSjzCD+NLzHa+JYVMojpxmxKnFIEi8C893HkLJM=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
            GETChiavePubblicaGarleria = sTextPublicKey
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the second embedded key as the text of a PEM certificate, with no line breaks
    ''' between the markers and the Base64 lines. EncryptBinary passes it as UTF-8 bytes to
    ''' X509Certificate and takes the public key from it.
    ''' </summary>
    Private Function GETChiavePubblicaZalrovo() As String
        Try
            Dim sTextPublicKey As String
            sTextPublicKey = "-----BEGIN CERTIFICATE-----"
            sTextPublicKey &= "MIIE0jCCBDugAwIBAgIQE/N1zunWkxgyatwPW0UADjANBgkqhkiG9w0BAQUFADCB"
            sTextPublicKey &= "ujEfMB0GA1UEChMWVmVyaVNpZ24gVHJ1c3QgTmV0d29yazEXMBUGA1UECxMOVmVy"
            sTextPublicKey &= "aVNpZ24sIEluYy4xMzAxBgNVBAsTKlZlcmlTaWduIEludGVybmF0aW9uYWwgU2Vy"
            sTextPublicKey &= "dmVyIENBIC0gQ2xhc3MgMzFJMEcGA1UECxNAd3d3LnZlcmlzaWduLmNvbS9DUFMg"
            sTextPublicKey &= "SW5jb3JwLmJ5IFJlZi4gTElBQklMSVRZIExURC4oYyk5NyBWZXJpU2lnbjAeFw0x"
            sTextPublicKey &= "MDA1MjUwMDAwMDBaFw0xMTA1MjUyMzU5NTlaMIHWMQswCQYDVQQGEwJJVDENMAsG"
            sTextPublicKey &= "A1UECBMEUm9tYTENMAsGA1UEBxQEcm9tYTFJMEcGA1UEChRAQ0FTQUdJVCBDQVNT"
            sTextPublicKey &= "QSBBVVRPTk9NQSBESSBBU1NJU1RFTlpBIElOVEVHUkFUSVZBIERFSSBHSU9STkFM"
            sTextPublicKey &= "SVNUSTEQMA4GA1UECxQHQ0FTQUdJVDEzMDEGA1UECxQqVGVybXMgb2YgdXNlIGF0"
            sTextPublicKey &= "IHd3dy52ZXJpc2lnbi5jb20vcnBhIChjKTA1MRcwFQYDVQQDFA5mdHAuY2FzYWdp"
            sTextPublicKey &= "dC5ldTCBnzANBgkqhkiG9w0BAQEFAAOBjQAwgYkCgYEAp84nCcruuqRlTJAKjzpt"
            sTextPublicKey &= "pty/cw+w7n2mWQQ79ZjPLVlBsPKPv7lM4/yOebWl7M3wJ5h7RkIBX9EptKGKrGDm"
            sTextPublicKey &= "5OGu9PaszSEgElwLzA8gtDKDxmgogS7yaRpGet9jtGpTAlplr/51iNSMTvND3dkT"
            sTextPublicKey &= "T/De+yQXCWPWGiFX19ox6msCAwEAAaOCAbkwggG1MAkGA1UdEwQCMAAwCwYDVR0P"
            sTextPublicKey &= "BAQDAgWgMEQGA1UdIAQ9MDswOQYLYIZIAYb4RQEHFwMwKjAoBggrBgEFBQcCARYc"
            sTextPublicKey &= "aHR0cHM6Ly93d3cudmVyaXNpZ24uY29tL3JwYTA8BgNVHR8ENTAzMDGgL6Athito"
            sTextPublicKey &= "dHRwOi8vU1ZSSW50bC1jcmwudmVyaXNpZ24uY29tL1NWUkludGwuY3JsMDQGA1Ud"
            sTextPublicKey &= "JQQtMCsGCCsGAQUFBwMBBggrBgEFBQcDAgYJYIZIAYb4QgQBBgorBgEEAYI3CgMD"
            sTextPublicKey &= "MHEGCCsGAQUFBwEBBGUwYzAkBggrBgEFBQcwAYYYaHR0cDovL29jc3AudmVyaXNp"
            sTextPublicKey &= "Z24uY29tMDsGCCsGAQUFBzAChi9odHRwOi8vU1ZSSW50bC1haWEudmVyaXNpZ24u"
            sTextPublicKey &= "Y29tL1NWUkludGwtYWlhLmNlcjBuBggrBgEFBQcBDARiMGChXqBcMFowWDBWFglp"
            sTextPublicKey &= "bWFnZS9naWYwITAfMAcGBSsOAwIaBBRLa7kolgYMu9BSOJsprEsHiyEFGDAmFiRo"
            sTextPublicKey &= "dHRwOi8vbG9nby52ZXJpc2lnbi5jb20vdnNsb2dvMS5naWYwDQYJKoZIhvcNAQEF"
            sTextPublicKey &= "BQADgYEAU5xMSVtjNKbOdHMx0GKnoytBcidfJSHfkma0oR3kMEGNbkUBoYgZrLc6"
            sTextPublicKey &= "aHBP9wxbN5meLnzr4eAswvUA72Tk2ZuWQfz1k7TD7cdDGBuUz57jnxb325TZS9eW"
            sTextPublicKey &= "jHmGKE5X1IRRqQw4MBD3rk8+Agv5w78OGNojuy/E+cnS39z8FqA="
            sTextPublicKey &= "-----END CERTIFICATE-----"
            GETChiavePubblicaZalrovo = sTextPublicKey
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Puts sRiga, cut or padded with spaces to iLung characters, in front of the text file as its
    ''' first line.
    ''' </summary>
    Public Sub AggiungiPrimaRiga(ByVal sFile As String, ByVal sRiga As String, ByVal iLung As Integer)
        Try
            Dim sTesto As String = File.ReadAllText(sFile)
            ' Left of sRiga plus iLung spaces always yields exactly iLung characters, so "ABC"
            ' with iLung 5 becomes "ABC  ". The whole file is read into memory and rewritten, and
            ' WriteAllText writes UTF-8 whatever encoding ReadAllText detected.
            File.WriteAllText(sFile, Left(sRiga & Space(iLung), iLung) & Environment.NewLine & sTesto)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Takes the first line off the file: the other lines go unchanged into &lt;file&gt;_copy with the
    ''' same extension, whose path comes back in sNewFileName, and the first line, padded to iLung,
    ''' is returned. With bMD5 the line ends with the MD5 of the remaining text.
    ''' </summary>
    Public Function EstraiPrimaRiga(ByVal sFile As String, ByVal iLung As Integer, ByVal bMD5 As Boolean, ByRef sNewFileName As String) As String
        Try
            Dim sTesto As String = File.ReadAllText(sFile)
            ' Splitting at the first LF and trimming a trailing CR handles both LF and CRLF
            ' endings; the terminator itself goes to neither the returned line nor the copy.
            Dim iFineRiga As Integer = sTesto.IndexOf(vbLf)
            Dim sPrimaRiga As String
            ' With no LF the whole text is the first line and the copy is written empty.
            If iFineRiga < 0 Then
                sPrimaRiga = sTesto
                sTesto = ""
            Else
                sPrimaRiga = sTesto.Substring(0, iFineRiga).TrimEnd(CChar(vbCr))
                sTesto = sTesto.Substring(iFineRiga + 1)
            End If

            sNewFileName = NomeFileCopia(sFile)
            File.WriteAllText(sNewFileName, sTesto)

            sPrimaRiga = Left(sPrimaRiga & Space(iLung), iLung)
            ' The hash overwrites the last 32 characters of the padded line, so iLung must be at
            ' least 32; with iLung 100 the line keeps its first 68 characters. The hash covers the
            ' text just written to the copy, taken as UTF-8.
            If bMD5 Then sPrimaRiga = Left(sPrimaRiga, iLung - 32) & MD5CalcString(sTesto)
            Return sPrimaRiga
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' For the CASAGIT file, which has no header line of its own: copies the file whole into
    ''' &lt;file&gt;_copy (path in sNewFileName) and returns the header, iLung characters with the CGIT1
    ''' record type in columns 16-20, company and period. With bMD5, sMD5 is the MD5 of the text of
    ''' the file and ends the header.
    ''' </summary>
    Public Function CreaPrimaRigaCasagit(ByVal sFile As String, ByVal iLung As Integer, ByVal bMD5 As Boolean, ByRef sNewFileName As String, ByRef sMD5 As String) As String
        Try
            Dim sTesto As String = File.ReadAllText(sFile)
            Dim sPrimaRiga As String

            sNewFileName = NomeFileCopia(sFile)
            File.WriteAllText(sNewFileName, sTesto)

            ' The 15 spaces put CGIT1 at index 15, the position DividiFile checks with
            ' Substring(15, 5).
            sPrimaRiga = Space(15) & "CGIT1" & rifCodAzienda & rifUltimoAnno & zPad(rifUltimoMese, 2)
            sPrimaRiga = Left(sPrimaRiga & Space(iLung), iLung)
            sMD5 = ""
            If bMD5 Then
                sMD5 = MD5CalcString(sTesto)
                ' Uses the same layout as EstraiPrimaRiga, so iLung must be at least 32. sMD5 also
                ' hands the same hash to the caller on its own.
                sPrimaRiga = Left(sPrimaRiga, iLung - 32) & sMD5
            End If
            Return sPrimaRiga
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Encrypts the bytes of the file with the public key named by sFileType, in blocks (see
    ''' EncryptBinary); the Base64 text comes back as a StringBuilder, the raw blocks in arrCifrati.
    ''' </summary>
    Public Function CriptaFileBinario(ByVal sFile As String, ByVal iBits As Integer, ByVal sFileType As String, ByVal bBase64 As Boolean, ByRef arrCifrati As Byte()) As System.Text.StringBuilder
        Try
            ' With bBase64 False the returned builder is empty and arrCifrati holds the blocks;
            ' with True arrCifrati is the one-element array EncryptBinary starts from. The two
            ' results fit sCryptString and arResultByte of ScriviFileCriptato.
            Return New StringBuilder(EncryptBinary(File.ReadAllBytes(sFile), sFileType, iBits, bBase64, arrCifrati))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ' "C:\Out\DittaINPGI.DMI" gives "C:\Out\DittaINPGI_copy.DMI".
    Private Function NomeFileCopia(ByVal sFile As String) As String
        Dim iPunto As Integer = sFile.LastIndexOf(".")
        ' A dot at or before the last backslash belongs to a folder name, so "C:\a.b\file" becomes
        ' "C:\a.b\file_copy". With no dot, -1 is never greater, so _copy is appended at the end as
        ' well.
        If iPunto <= sFile.LastIndexOf("\") Then Return sFile & "_copy"
        Return sFile.Substring(0, iPunto) & "_copy" & sFile.Substring(iPunto)
    End Function

End Class
