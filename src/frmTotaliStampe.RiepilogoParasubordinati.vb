' Rebuilds the WRAG table with compensation and contribution totals for the current period,
' optionally narrowed to one month, then calls PreparaTotaliGS and ScriviF24_GS. The single method
' first empties WRAG. It then runs four aggregate queries over the DIPENDENTI, WCOMP and WCONTR
' join, one for each rate code: ALASS, ALNAS, INFOR and ALAGG. Each query yields zero or one row.
' When it yields a row, one or two INSERT statements are built from its count and sums and passed
' together to ManageDB. One connection is opened at the start, shared by every step and closed in
' the Finally block.
Imports System.Data.OleDb

Partial Public Class frmTotaliStampe
    Inherits System.Windows.Forms.Form

#Region " Metodi "

    ''' <summary>
    ''' pMese selects the mode. A non-empty value limits every query to that month of pAnno; an
    ''' empty value covers the whole period rifIDPeriodo, and pAnno is then ignored. When pMese is
    ''' set, both strings must convert with CInt, or the exception ends up in the Catch.
    ''' PreparaTotaliGS and ScriviF24_GS run only after all four blocks, so they come after the WRAG
    ''' rebuild. ScriviF24_GS receives the connection while it is still open.
    ''' </summary>
    Private Sub AggiornaRiepilogoParasubordinati(ByVal pMese As String, ByVal pAnno As String)

        ' Created up front so the Finally block can test its State even when OpenDBConnection
        ' throws. In that case this unopened instance is still the one referenced, and it reports
        ' Closed.
        Dim DBC As New OleDbConnection

        Try
            Dim StringaSQL As String
            Dim insSQL() As String

            DBC = ManageDB.OpenDBConnection(rifCodAzienda)

            '*** Elimina le vecchie righe della WRAG
            StringaSQL = "Delete * from WRAG"
            ' WRAG is wiped before any query, so each run starts from an empty table and rows
            ' never pile up across calls. The delete and each insert batch are separate calls, so
            ' an exception partway through leaves only the rows written before it.
            ManageDB.Connection_Execute(StringaSQL, DBC, 0)

            '*** Calcolo parasubordinati "Assicurati" 
            StringaSQL = "SELECT Count(DIPENDENTI.Cod_fiscale) AS ConteggioDiCod_fiscale, " & _
                         " WCONTR.Cod_Aliq, " & _
                         " Sum(WCONTR.CntDIP) AS SommaDiCntDIP, " & _
                         " Sum(WCOMP.Imponibile) As SommaDiImponibile, " & _
                         " Sum(WCONTR.CntAZI) AS SommaDiCntAZI " & _
                         " FROM (DIPENDENTI INNER JOIN WCOMP ON DIPENDENTI.ID_Dipendente = WCOMP.ID_Dipendente) " & _
                         " INNER JOIN WCONTR ON (WCOMP.ID_Compenso = WCONTR.ID_Compenso) " & _
                         " Where "
            ' The month filter goes in front of the period filter and ends with AND, so the WHERE
            ' clause is well formed in both modes. With an empty pMese it reduces to the
            ' id_periodo test alone.
            If pMese <> "" Then
                StringaSQL &= "WCOMP.Anno_comp = " & CInt(pAnno) & " And WCOMP.Mese_comp = " & CInt(pMese) & " AND "
            End If
            StringaSQL &= " WCOMP.id_periodo = " & rifIDPeriodo
            ' Grouping by Cod_Aliq and keeping only ALASS yields zero or one row. Count counts
            ' joined WCONTR rows that have a non-null Cod_fiscale, so a person with several
            ' compensations is counted more than once.
            StringaSQL &= " GROUP BY WCONTR.Cod_Aliq " & _
                          " HAVING WCONTR.Cod_Aliq='ALASS' "
            Dim Tabella As New DataTable

            ' The single result row is read afterwards through the aliases defined above:
            ' ConteggioDiCod_fiscale, SommaDiImponibile, SommaDiCntDIP and SommaDiCntAZI.
            ManageDB.Connection_Select(StringaSQL, DBC, Tabella)
            ' ReDim without Preserve resets both slots to Nothing, so statements built by an
            ' earlier block are never executed again.
            ReDim insSQL(1)

            ' If no rows match, no ALASS lines are written to WRAG and the block is skipped.
            If Tabella.Rows.Count > 0 Then
                Dim rowTabella As DataRow = Tabella.Rows(0)
                ' --------------------------------------------------------------
                ' ***quota a carico parasubordinato Assicurati/Pensionati
                ' --------------------------------------------------------------
                ' Insert into WRAG
                insSQL(0) = "Insert into WRAG ("
                insSQL(0) &= "Descrizione, "
                insSQL(0) &= "N_coll, "
                insSQL(0) &= "Imponibile, "
                insSQL(0) &= "Debito, "
                insSQL(0) &= "Titolo) "
                ' Values
                insSQL(0) &= "Values ("
                insSQL(0) &= "'QUOTE A CARICO PARASUBORDINATO ASS/PEN ALTRO ENTE', "
                ' Worked example: a result row with count 3, Imponibile sum 4500, CntDIP sum 300
                ' and CntAZI sum 600 gives two WRAG rows. Both have N_coll 3 and Imponibile 4500;
                ' Debito is 300 in this row and 600 in the second.
                insSQL(0) &= rowTabella("ConteggioDiCod_fiscale") & ", "
                insSQL(0) &= Virgola(rowTabella("SommaDiImponibile")) & ", "
                ' The worker's share comes from CntDIP, and the second statement uses CntAZI for
                ' the client's share. The trailing quote opens the Titolo string literal, which
                ' the branch below closes.
                insSQL(0) &= Virgola(rowTabella("SommaDiCntDIP")) & ", '"
                ' Titolo uses the raw pMese and pAnno strings, so any leading zeros passed in
                ' appear in the text. The WHERE filter, by contrast, compares their integer
                ' values.
                If pMese <> "" Then
                    insSQL(0) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - periodo di pagamento: " & pMese & "/" & pAnno & "') "
                Else
                    insSQL(0) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - riferimento: INTERA DENUNCIA') "
                End If
                ' --------------------------------------------------------------
                ' ***quota a carico committente Assicurati/Pensionati
                ' --------------------------------------------------------------
                ' Insert into WRAG
                insSQL(1) = "Insert into WRAG ("
                insSQL(1) &= "Descrizione, "
                insSQL(1) &= "N_coll, "
                insSQL(1) &= "Imponibile, "
                insSQL(1) &= "Debito, "
                insSQL(1) &= "Titolo) "
                ' Values
                insSQL(1) &= "Values ("
                insSQL(1) &= "'QUOTE A CARICO COMMITTENTE ASSICURATI/PENSIONATI', "
                insSQL(1) &= rowTabella("ConteggioDiCod_fiscale") & ", "
                insSQL(1) &= Virgola(rowTabella("SommaDiImponibile")) & ", "
                insSQL(1) &= Virgola(rowTabella("SommaDiCntAZI")) & ", '"
                If pMese <> "" Then
                    insSQL(1) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - periodo di pagamento: " & pMese & "/" & pAnno & "') "
                Else
                    insSQL(1) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - riferimento: INTERA DENUNCIA') "
                End If

                ManageDB.Connection_Execute_Trans(insSQL, DBC)
                rowTabella = Nothing
            End If

            '*** Calcolo parasubordinati "non Assicurati" 
            StringaSQL = "SELECT Count(DIPENDENTI.Cod_fiscale) AS ConteggioDiCod_fiscale, " & _
                         " WCONTR.Cod_Aliq, " & _
                         " Sum(WCONTR.CntDIP) AS SommaDiCntDIP, " & _
                         " Sum(WCOMP.Imponibile) As SommaDiImponibile, " & _
                         " Sum(WCONTR.CntAZI) AS SommaDiCntAZI " & _
                         " FROM (DIPENDENTI INNER JOIN WCOMP ON DIPENDENTI.ID_Dipendente = WCOMP.ID_Dipendente) " & _
                         " INNER JOIN WCONTR ON (WCOMP.ID_Compenso = WCONTR.ID_Compenso) " & _
                         " Where "
            If pMese <> "" Then
                StringaSQL &= "WCOMP.Anno_comp = " & CInt(pAnno) & " And WCOMP.Mese_comp = " & CInt(pMese) & " AND "
            End If
            StringaSQL &= " WCOMP.id_periodo = " & rifIDPeriodo
            StringaSQL &= " GROUP BY WCONTR.Cod_Aliq " & _
                          " HAVING WCONTR.Cod_Aliq='ALNAS' "
            ' A fresh DataTable keeps this result apart from the ALASS row read above.
            Tabella = New DataTable

            ManageDB.Connection_Select(StringaSQL, DBC, Tabella)

            ReDim insSQL(1)

            ' Same layout as the ALASS block, with the descriptions for the NON ASS/PEN case.
            ' Debito is taken from CntDIP in the first statement and from CntAZI in the second.
            If Tabella.Rows.Count > 0 Then
                Dim rowTabella As DataRow = Tabella.Rows(0)
                ' --------------------------------------------------------------
                ' ***quota a carico parasubordinato Non assicurati o pensionati
                ' --------------------------------------------------------------
                ' Insert into WRAG
                insSQL(0) = "Insert into WRAG ("
                insSQL(0) &= "Descrizione, "
                insSQL(0) &= "N_coll, "
                insSQL(0) &= "Imponibile, "
                insSQL(0) &= "Debito, "
                insSQL(0) &= "Titolo) "
                ' Values
                insSQL(0) &= "Values ("
                insSQL(0) &= "'QUOTE A CARICO PARASUBORDINATO NON ASS/PEN ALTRO ENTE', "
                insSQL(0) &= rowTabella("ConteggioDiCod_fiscale") & ", "
                insSQL(0) &= Virgola(rowTabella("SommaDiImponibile")) & ", "
                insSQL(0) &= Virgola(rowTabella("SommaDiCntDIP")) & ", '"
                If pMese <> "" Then
                    insSQL(0) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - periodo di pagamento: " & pMese & "/" & pAnno & "') "
                Else
                    insSQL(0) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - riferimento: INTERA DENUNCIA') "
                End If
                ' --------------------------------------------------------------
                ' ***quota a carico committente Non Assicurati o Pensionati
                ' --------------------------------------------------------------
                ' Insert into WRAG
                insSQL(1) = "Insert into WRAG ("
                insSQL(1) &= "Descrizione, "
                insSQL(1) &= "N_coll, "
                insSQL(1) &= "Imponibile, "
                insSQL(1) &= "Debito, "
                insSQL(1) &= "Titolo) "
                ' Values
                insSQL(1) &= "Values ("
                insSQL(1) &= "'QUOTE A CARICO COMMITTENTE NON ASSICURATI/PENSIONATI', "
                insSQL(1) &= rowTabella("ConteggioDiCod_fiscale") & ", "
                insSQL(1) &= Virgola(rowTabella("SommaDiImponibile")) & ", "
                insSQL(1) &= Virgola(rowTabella("SommaDiCntAZI")) & ", '"
                If pMese <> "" Then
                    insSQL(1) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - periodo di pagamento: " & pMese & "/" & pAnno & "') "
                Else
                    insSQL(1) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - riferimento: INTERA DENUNCIA') "
                End If

                ManageDB.Connection_Execute_Trans(insSQL, DBC)
                rowTabella = Nothing
            End If
            ' Clear drops the ALNAS rows but keeps the table and its columns. The INFOR query
            ' below is selected into this same table rather than a new one, so its Rows(0) is read
            ' only after this reset.
            Tabella.Clear()
            ' ******************************************
            '*** Calcolo contributo assicurazioni infortuni 
            ' ******************************************
            ReDim insSQL(1)

            ' The INFOR query returns literal zeros for CntDIP and Imponibile. The insurance line
            ' in WRAG therefore carries Imponibile 0, with only the client's CntAZI sum as Debito.
            ' N_coll still comes from the joined-row count.
            StringaSQL = "SELECT Count(DIPENDENTI.Cod_fiscale) AS ConteggioDiCod_fiscale, " & _
                         " WCONTR.Cod_Aliq, " & _
                         " 0 AS SommaDiCntDIP, " & _
                         " 0 AS SommaDiImponibile, " & _
                         " Sum(WCONTR.CntAZI) AS SommaDiCntAZI " & _
                        " FROM (DIPENDENTI INNER JOIN WCOMP ON DIPENDENTI.ID_Dipendente = WCOMP.ID_Dipendente) " & _
                         " INNER JOIN WCONTR ON (WCOMP.ID_Compenso = WCONTR.ID_Compenso) " & _
                         " Where "
            If pMese <> "" Then
                StringaSQL &= "WCOMP.Anno_comp = " & CInt(pAnno) & " And WCOMP.Mese_comp = " & CInt(pMese) & " AND "
            End If
            StringaSQL &= " WCOMP.id_periodo = " & rifIDPeriodo
            StringaSQL &= " GROUP BY WCONTR.Cod_Aliq " & _
                          " HAVING WCONTR.Cod_Aliq='INFOR' "
            ManageDB.Connection_Select(StringaSQL, DBC, Tabella)

            ' A single WRAG line is built here, charged to the client.
            If Tabella.Rows.Count > 0 Then
                Dim rowTabella As DataRow = Tabella.Rows(0)
                ' --------------------------------------------------------------
                ' ***contributo assicurazione infortuni a carico committente
                ' --------------------------------------------------------------
                ' Insert into WRAG
                insSQL(0) = "Insert into WRAG ("
                insSQL(0) &= "Descrizione, "
                insSQL(0) &= "N_coll, "
                insSQL(0) &= "Imponibile, "
                insSQL(0) &= "Debito, "
                insSQL(0) &= "Titolo) "
                ' Values
                insSQL(0) &= "Values ("
                insSQL(0) &= "'CONTRIBUTO ASSICURAZIONE INFORTUNI', "
                insSQL(0) &= rowTabella("ConteggioDiCod_fiscale") & ", "
                insSQL(0) &= Virgola(rowTabella("SommaDiImponibile")) & ", "
                insSQL(0) &= Virgola(rowTabella("SommaDiCntAZI")) & ", '"
                If pMese <> "" Then
                    insSQL(0) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - periodo di pagamento: " & pMese & "/" & pAnno & "') "
                Else
                    insSQL(0) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - riferimento: INTERA DENUNCIA') "
                End If

                ManageDB.Connection_Execute_Trans(insSQL, DBC)
                rowTabella = Nothing
            End If
            ' ******************************************
            ' Calcolo del contributo collaboratori 
            ' ******************************************
            StringaSQL = "SELECT Count(DIPENDENTI.Cod_fiscale) AS ConteggioDiCod_fiscale, " & _
            "WCONTR.Cod_Aliq, " & _
            "Sum(WCONTR.CntDIP) AS SommaDiCntDIP, " & _
            "Sum(WCOMP.Imponibile) As SommaDiImponibile, " & _
            "Sum(WCONTR.CntAZI) AS SommaDiCntAZI " & _
            "FROM (DIPENDENTI INNER JOIN WCOMP ON DIPENDENTI.ID_Dipendente = WCOMP.ID_Dipendente) " & _
            "INNER JOIN WCONTR ON (WCOMP.ID_Compenso = WCONTR.ID_Compenso) " & _
            " Where "
            If pMese <> "" Then
                StringaSQL &= "WCOMP.Anno_comp = " & CInt(pAnno) & " And WCOMP.Mese_comp = " & CInt(pMese) & " AND "
            End If
            StringaSQL &= " WCOMP.id_periodo = " & rifIDPeriodo
            StringaSQL &= " GROUP BY WCONTR.Cod_Aliq " & _
                          " HAVING WCONTR.Cod_Aliq='ALAGG' "
            ' New table for the ALAGG query, which uses the same join and the same month and
            ' period filters as the blocks above.
            Tabella = New DataTable
            ManageDB.Connection_Select(StringaSQL, DBC, Tabella)
            ReDim insSQL(1)

            If Tabella.Rows.Count > 0 Then
                Dim rowTabella As DataRow = Tabella.Rows(0)

                insSQL(0) = "Insert into WRAG ("
                insSQL(0) &= "Descrizione, "
                insSQL(0) &= "N_coll, "
                insSQL(0) &= "Imponibile, "
                insSQL(0) &= "Debito, "
                insSQL(0) &= "Titolo) "

                insSQL(0) &= "Values ("
                insSQL(0) &= "'CONTRIBUTI PER PRESTAZIONI TEMPORANEE Collaboratori', "
                insSQL(0) &= rowTabella("ConteggioDiCod_fiscale") & ", "
                insSQL(0) &= Virgola(rowTabella("SommaDiImponibile")) & ", "
                ' For ALAGG, the Collaboratori line takes CntDIP and the Azienda line below takes
                ' CntAZI. Both lines carry the same count and Imponibile.
                insSQL(0) &= Virgola(rowTabella("SommaDiCntDIP")) & ", '"
                If pMese <> "" Then
                    insSQL(0) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - periodo di pagamento: " & pMese & "/" & pAnno & "') "
                Else
                    insSQL(0) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - riferimento: INTERA DENUNCIA') "
                End If

                insSQL(1) = "Insert into WRAG ("
                insSQL(1) &= "Descrizione, "
                insSQL(1) &= "N_coll, "
                insSQL(1) &= "Imponibile, "
                insSQL(1) &= "Debito, "
                insSQL(1) &= "Titolo) "

                insSQL(1) &= "Values ("
                insSQL(1) &= "'CONTRIBUTI PER PRESTAZIONI TEMPORANEE Azienda', "
                insSQL(1) &= rowTabella("ConteggioDiCod_fiscale") & ", "
                insSQL(1) &= Virgola(rowTabella("SommaDiImponibile")) & ", "
                insSQL(1) &= Virgola(rowTabella("SommaDiCntAZI")) & ", '"
                If pMese <> "" Then
                    insSQL(1) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - periodo di pagamento: " & pMese & "/" & pAnno & "') "
                Else
                    insSQL(1) &= "TOTALI DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - riferimento: INTERA DENUNCIA') "
                End If

                ManageDB.Connection_Execute_Trans(insSQL, DBC)
                rowTabella = Nothing
            End If

            '**************************************
            '   stampo riepilogo codici di tributo  rMDP
            PreparaTotaliGS("Totali")
            '**************************************
            '   stampo file per F24   GS
            ScriviF24_GS(DBC)
            '**************************************
        Catch ex As Exception
            ' Any exception, including a failed CInt or a query error, is logged through
            ' RegistraErrore with the Err number and description, then shown as a generic message.
            ' It is not rethrown, so the caller cannot tell the refresh failed, and WRAG may be
            ' only partly rebuilt.
            RegistraErrore(rifCodAzienda, Me.Name, "AggiornaRiepilogoParasubordinati", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Closes the shared connection however the Try ends; on the success path this happens
            ' after ScriviF24_GS has used it.
            If DBC.State <> ConnectionState.Closed Then DBC.Close()
        End Try

    End Sub

#End Region

End Class
