''' <summary>
''' Checks small rule helpers of Generic by calling them directly: the VAT-number check digit and
''' length, the number decoded from a company code with a letter prefix, and how a month and year
''' compare with the open period. isArretrato and okPeriodo read that period from Main.rifUltimoAnno
''' and Main.rifUltimoMese, so both fields are set before the calls.
''' </summary>
Public Class GenericRulesTests

    <Fact>
    Public Sub ControllaPIVA_AcceptsValidCheckDigitAndRejectsOthers()
        Assert.True(Generic.ControllaPIVA("12345678903"))
        Assert.False(Generic.ControllaPIVA("12345678901"))
        Assert.False(Generic.ControllaPIVA("1234567"))
    End Sub

    <Fact>
    Public Sub DecodificaCodiceAzienda_MapsLetterPrefix()
        Assert.Equal(152, Generic.DecodificaCodiceAzienda("0152"))
        ' A letter in front gives a higher number: "B123" decodes to 11123, while "I123" decodes
        ' to 0.
        Assert.Equal(11123, Generic.DecodificaCodiceAzienda("B123"))
        Assert.Equal(0, Generic.DecodificaCodiceAzienda("I123"))
    End Sub

    <Fact>
    Public Sub IsArretrato_ComparesWithTheOpenPeriod()
        Main.rifUltimoAnno = 2024 : Main.rifUltimoMese = 6
        Assert.True(Generic.isArretrato("5", "2024"))
        Assert.False(Generic.isArretrato("6", "2024"))
        ' Month 13 of 2023 lies before 6/2024, so it counts as arrears; 13/2024 does not.
        Assert.True(Generic.isArretrato("13", "2023"))
        Assert.False(Generic.isArretrato("13", "2024"))
    End Sub

    <Fact>
    Public Sub OkPeriodo_RefusesBadMonthsAndPeriodsOutOfRange()
        Main.rifUltimoAnno = 2024 : Main.rifUltimoMese = 6
        Using box As New MessageBoxAnswers()
            Assert.True(Generic.okPeriodo("6", "2024"))
            Assert.False(Generic.okPeriodo("15", "2024"))
            Assert.False(Generic.okPeriodo("7", "2024"))
            Assert.False(Generic.okPeriodo("5", "2019"))
            ' The three refused calls each leave one message, in call order; the accepted 6/2024
            ' leaves none.
            Assert.Equal({"Mese non valido !", "Periodo successivo alla denuncia !", "Periodo oltre 5 anni: non ammesso !"}, box.Texts)
        End Using
    End Sub

End Class
