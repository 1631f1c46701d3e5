''' <summary>
''' Codice fiscale delle persone fisiche: controllo formale del codice di 16 caratteri
''' (carattere di controllo, lettere di omocodia) e calcolo della parte anagrafica
''' (cognome, nome, anno, mese, giorno e sesso: i primi 11 caratteri).
''' </summary>
Public Class CodiceFiscale

    Private Const LETTERE_MESE As String = "ABCDEHLMPRST"
    ' Lettere che sostituiscono le cifre 0-9 nei codici omocodici.
    Private Const LETTERE_OMOCODIA As String = "LMNPQRSTUV"
    ' Valori dei caratteri in posizione dispari (1a, 3a, ...), per A-Z e per le cifre 0-9.
    Private Shared ReadOnly ValoriDispari() As Integer = {1, 0, 5, 7, 9, 13, 15, 17, 19, 21, 2, 4, 18, 20, 11, 3, 6, 8, 12, 14, 16, 10, 22, 25, 24, 23}

    ''' <summary>
    ''' "OK" per un codice formalmente corretto, altrimenti il motivo.
    ''' </summary>
    Public Function TestCheckCF(ByVal cf As String) As String
        Dim i As Integer
        Dim c As Char
        Dim sCF As String = UCase(Trim(cf & ""))

        If sCF.Length <> 16 Then Return "Lunghezza errata"

        For i = 0 To 15
            c = sCF.Chars(i)
            Select Case i
                Case 6, 7, 9, 10, 12, 13, 14
                    ' Cifre, o lettere di omocodia al loro posto.
                    If Not Char.IsDigit(c) And LETTERE_OMOCODIA.IndexOf(c) < 0 Then Return "Carattere non valido in posizione " & (i + 1)
                Case Else
                    If c < "A"c Or c > "Z"c Then Return "Carattere non valido in posizione " & (i + 1)
            End Select
        Next

        If LETTERE_MESE.IndexOf(sCF.Chars(8)) < 0 Then Return "Mese non valido"

        Dim iGiorno As Integer = CInt(Decodifica(sCF.Substring(9, 2)))
        If iGiorno > 40 Then iGiorno -= 40
        If iGiorno < 1 Or iGiorno > 31 Then Return "Giorno non valido"

        If CarattereControllo(sCF.Substring(0, 15)) <> sCF.Chars(15) Then Return "Carattere di controllo errato"

        Return "OK"
    End Function

    ''' <summary>
    ''' I primi 11 caratteri del codice: cognome, nome, anno, mese, giorno (+40 per le donne).
    ''' </summary>
    Public Function SoloAnagraficaCF(ByVal cognome As String, ByVal nome As String, ByVal dataNascita As Date, ByVal sesso As String) As String
        Dim sCF As String
        Dim sCons As String

        sCF = Lettere(cognome)

        sCons = Consonanti(nome)
        If sCons.Length >= 4 Then
            ' Con quattro o più consonanti si prendono la prima, la terza e la quarta.
            sCF &= sCons.Substring(0, 1) & sCons.Substring(2, 2)
        Else
            sCF &= Lettere(nome)
        End If

        sCF &= (dataNascita.Year Mod 100).ToString("00")
        sCF &= LETTERE_MESE.Chars(dataNascita.Month - 1)
        If UCase(Trim(sesso & "")) = "F" Then
            sCF &= (dataNascita.Day + 40).ToString("00")
        Else
            sCF &= dataNascita.Day.ToString("00")
        End If

        Return sCF
    End Function

    ''' <summary>
    ''' Carattere di controllo dei primi 15 caratteri: somma dei valori (tabella per le posizioni
    ''' dispari, 0-25 o 0-9 per le pari) modulo 26.
    ''' </summary>
    Private Shared Function CarattereControllo(ByVal s As String) As Char
        Dim i, iSomma, iValore As Integer
        Dim c As Char
        iSomma = 0
        For i = 0 To 14
            c = s.Chars(i)
            If Char.IsDigit(c) Then
                iValore = AscW(c) - AscW("0"c)
            Else
                iValore = AscW(c) - AscW("A"c)
            End If
            ' i = 0 è la prima posizione, cioè dispari.
            If i Mod 2 = 0 Then iValore = ValoriDispari(iValore)
            iSomma += iValore
        Next
        Return ChrW(AscW("A"c) + iSomma Mod 26)
    End Function

    ''' <summary>
    ''' Riporta a cifre le lettere di omocodia.
    ''' </summary>
    Private Shared Function Decodifica(ByVal s As String) As String
        Dim sOut As String = ""
        For Each c As Char In s
            If LETTERE_OMOCODIA.IndexOf(c) >= 0 Then
                sOut &= LETTERE_OMOCODIA.IndexOf(c).ToString
            Else
                sOut &= c
            End If
        Next
        Return sOut
    End Function

    ''' <summary>
    ''' Le sole lettere A-Z del testo, in maiuscolo e senza accenti.
    ''' </summary>
    Private Shared Function SoloLettere(ByVal s As String) As String
        Dim sOut As String = ""
        For Each c As Char In UCase(s & "").Normalize(System.Text.NormalizationForm.FormD)
            If c >= "A"c And c <= "Z"c Then sOut &= c
        Next
        Return sOut
    End Function

    Private Shared Function Consonanti(ByVal s As String) As String
        Dim sOut As String = ""
        For Each c As Char In SoloLettere(s)
            If "AEIOU".IndexOf(c) < 0 Then sOut &= c
        Next
        Return sOut
    End Function

    ''' <summary>
    ''' Consonanti, poi vocali, poi X fino a tre caratteri.
    ''' </summary>
    Private Shared Function Lettere(ByVal s As String) As String
        Dim sVocali As String = ""
        For Each c As Char In SoloLettere(s)
            If "AEIOU".IndexOf(c) >= 0 Then sVocali &= c
        Next
        Return (Consonanti(s) & sVocali & "XXX").Substring(0, 3)
    End Function

End Class
