Public Class CodiceFiscaleTests

    <Fact>
    Public Sub ControllaCF_ChecksTheControlCharacterAndAcceptsOmocodia()
        Assert.True(Generic.ControllaCF("RSSMRA85T10A562S"))
        ' Omocodia: the last digit 2 written as N, with its own control character.
        Assert.True(Generic.ControllaCF("RSSMRA85T10A56NH"))
        Assert.False(Generic.ControllaCF("RSSMRA85T10A562A"))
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
