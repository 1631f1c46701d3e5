Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Gzip through System.IO.Compression, one file at a time.
''' </summary>
Public Class Zip
    Public Sub Comprimi(ByVal origine As String, ByVal Destinazione As String)

        Dim ReadBytes As Byte()
        Dim FileIn As FileStream = Nothing
        Dim FileOut As FileStream = Nothing
        Dim StreamCompresso As GZipStream = Nothing

        If (Not File.Exists(origine)) Then
            Throw New Exception("File da comprimere inestisistente")
        Else
            ReadBytes = Nothing
        End If

        Try

            FileIn = New FileStream(origine, FileMode.Open, FileAccess.Read, FileShare.Read)
            ' The whole source file is held in memory.
            ReDim ReadBytes(FileIn.Length - 1)
            Dim fLen = FileIn.Read(ReadBytes, 0, ReadBytes.Length)
            FileOut = New FileStream(Destinazione, FileMode.Create, FileAccess.Write)
            ' leaveOpen is True, so FileOut has to be closed separately.
            StreamCompresso = New GZipStream(FileOut, CompressionMode.Compress, True)
            StreamCompresso.Write(ReadBytes, 0, ReadBytes.Length)
        Catch ex As ApplicationException
            Throw ex
        Finally
            If Not FileIn Is Nothing Then FileIn.Close()
            ' The gzip stream must be closed before FileOut so its trailer is written into the
            ' still-open file.
            If Not StreamCompresso Is Nothing Then StreamCompresso.Close() 'Distruggo la variabile. 
            If Not FileOut Is Nothing Then FileOut.Close()
        End Try
    End Sub

    Public Sub Decomprimi(ByVal Origine As String, ByVal Destinazione As String)

        Dim FileIn As FileStream = Nothing
        Dim FileOut As FileStream = Nothing
        Dim StreamCompresso As GZipStream = Nothing
        Dim DatiLetti As Byte()

        'Se il file non esiste mandamo una Exception. 
        If (Not File.Exists(Origine)) Then
            Throw New Exception(("File da decomprimere inestisistente"))
        Else
            DatiLetti = Nothing
        End If

        Try
            'Apriamo il file da decomprimere. 
            FileIn = New FileStream(Origine, FileMode.Open, FileAccess.Read, FileShare.Read)

            'Aprendo il file in modalit? Stream, scalcoliamo la lunghezza 
            'della stringa originale. Prima li declariamo.
            'Apriamo lo strem per la decompressione.
            StreamCompresso = New GZipStream(FileIn, CompressionMode.Decompress, True)

            Dim Blocco = New Byte(99) {}
            Dim DatiDecompressi As New MemoryStream()

            Dim TotaleBytesletti = 0
            'Decomprimiamo il file leggendolo 100 bytes per volta.
            Do While True
                Dim BytesLetti = 0
                Try
                    ' A failed read is passed on, so corrupt input writes no output file.
                    BytesLetti = StreamCompresso.Read(Blocco, 0, Blocco.Length)
                Catch ex As Exception
                    Throw ex
                End Try

                If BytesLetti = 0 Then
                    'Se siamo a fine ciclo usciamo.
                    Exit Do
                End If
                DatiDecompressi.Write(Blocco, 0, BytesLetti)
                TotaleBytesletti = TotaleBytesletti + BytesLetti
            Loop
            DatiLetti = DatiDecompressi.ToArray()
            DatiDecompressi.Close()

            'possiamo anche, senza bisogno dell'array e lettura sequenziale Max 100 bytes per 
            'volta, passare Direttamente lo StreamCompresso alla FileOut. 
            'Qui andiamo a creare fisicamente il file decompresso. 
            FileOut = New FileStream(Destinazione, FileMode.Create)
            FileOut.Write(DatiLetti, 0, TotaleBytesletti)
            FileOut.Flush()
        Catch ex As Exception
            Throw ex
        Finally
            If Not FileIn Is Nothing Then FileIn.Close()
            If Not StreamCompresso Is Nothing Then StreamCompresso.Close() 'Distruggo la variabile. 
            If Not FileOut Is Nothing Then FileOut.Close()
        End Try

    End Sub

End Class
