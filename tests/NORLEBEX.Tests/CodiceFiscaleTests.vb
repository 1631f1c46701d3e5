Public Class CodiceFiscaleTests

    <Fact>
    Public Sub ControllaCF_ChecksTheControlCharacterAndAcceptsOmocodia()
        Assert.True(Generic.ControllaCF("RSSMRA85T10A562S"))
        ' Omocodia: the last digit 2 written as N, with its own control character.
        Assert.True(Generic.ControllaCF("RSSMRA85T10A56NH"))
        Assert.False(Generic.ControllaCF("RSSMRA85T10A562A"))
        Dim cf As New CodiceFiscale
        Assert.Equal("Carattere di controllo errato", cf.TestCheckCF("RSSMRA85T10A562A"))
        Assert.Equal("Mese non valido", cf.TestCheckCF("RSSMRA85F10A562S"))
        Assert.Equal("Giorno non valido", cf.TestCheckCF("RSSMRA85T35A562S"))
        Assert.Equal("Lunghezza errata", cf.TestCheckCF("RSSMRA85T10A562"))
        Assert.NotEqual("OK", cf.TestCheckCF("RSSMRA8XT10A562S"))
    End Sub

    <Fact>
    Public Sub SoloAnagraficaCF_GivesSurnameNameYearMonthAndDay()
        Assert.Equal("RSSMRA85T10", Generic.SoloAnagraficaCF("Rossi", "Mario", New Date(1985, 12, 10), "M"))
        ' Women: day plus 40. Four consonants in the name: first, third and fourth.
        Assert.Equal("BNCGFR92L61", Generic.SoloAnagraficaCF("Bianchi", "Gianfranca", New Date(1992, 7, 21), "f"))
        ' Consonants then vowels, a short surname padded with X, the apostrophe ignored.
        Assert.Equal("FOXGUO01A05", Generic.SoloAnagraficaCF("Fo", "Ugo", New Date(2001, 1, 5), "M"))
        Assert.Equal("DMCVEA01A05", Generic.SoloAnagraficaCF("D'Amico", "Eva", New Date(2001, 1, 5), "M"))
    End Sub

End Class
