' Rebuilds the F24 staging table from the WRDip data. It empties F24, sums the WRDip rows flagged
' RigaMesi = 1 per Periodo into a mandatory total and an additional total, and writes up to two
' F24 rows for each period. Each row's tax code is chosen by whether isArretrato reports the
' period as past due. The connection is either borrowed from the caller or opened here and closed
' at the end.
Imports System.Data.OleDb

Partial Public Class frmTotaliStampe
    Inherits System.Windows.Forms.Form

#Region "Funzioni e procedure Private"

    ''' <summary>
    ''' When the caller passes a connection, it is used as is and left open. When objConnection is
    ''' omitted, one is opened for rifCodAzienda and closed in Finally.
    ''' </summary>
    Private Sub ScriviF24_GS(Optional ByVal objConnection As OleDbConnection = Nothing)
        ' Records whether this method owns the connection, so that only a connection it opened
        ' itself is closed.
        Dim blnCloseConnection As Boolean = False
        Try
            If objConnection Is Nothing Then
                ' The table is deleted before anything is inserted, so every call replaces the
                ' whole F24 content instead of appending to it.
                objConnection = OpenDBConnection(rifCodAzienda)
                blnCloseConnection = True
            End If

            Dim strSQL As String


            'CANCELLO TABELLA DI APPOGGIO
            Connection_Execute("Delete * from F24", objConnection)

            Dim myImporto As Double = 0
            Dim dtTemp As New DataTable

            ' SommaObb adds the ASS and NAS values of both the _D and _A columns. SommaAgg adds
            ' the AGG values of both plus c_INFORTUNI. Both are grouped per Periodo.
            strSQL = "SELECT DISTINCTROW WRDip.Periodo, "
            strSQL = strSQL & "Sum(WRDip.vALASS_D + "
            strSQL = strSQL & "WRDip.vALNAS_D + "
            strSQL = strSQL & "WRDip.vALASS_A + "
            strSQL = strSQL & "WRDip.vALNAS_A) as SommaObb,  "
            strSQL = strSQL & "Sum(WRDip.vALAGG_D + WRDip.vALAGG_A + WRDip.c_INFORTUNI) as SommaAgg "
            strSQL = strSQL & "From WRDip "
            strSQL = strSQL & "Where ((WRDip.RigaMesi = 1)) "
            strSQL = strSQL & "GROUP BY WRDip.Periodo"

            Connection_Select(strSQL, objConnection, dtTemp)

            ' Each period yields zero, one or two F24 rows, depending on which of its two sums is
            ' positive.
            For i As Integer = 0 To dtTemp.Rows.Count - 1

                'GESTIONE SEPARATA - OBBLIGATORI
                If dtTemp.Rows(i)("SommaObb") > 0 Then
                    ' A zero or negative SommaObb writes no row for the mandatory part of this
                    ' period.
                    myImporto = dtTemp.Rows(i)("SommaObb")

                    strSQL = "Insert into F24 ("
                    strSQL = strSQL & "Mese,"
                    strSQL = strSQL & "Anno,"
                    strSQL = strSQL & "Cod_Trib,"
                    strSQL = strSQL & "Cod_Id,"
                    strSQL = strSQL & "Importo,"
                    strSQL = strSQL & "Descrizione) "
                    strSQL = strSQL & "Values ("
                    ' Mese is read from the first two characters of Periodo and Anno from the last
                    ' four. For example, a Periodo of "03/2023" gives Mese 3 and Anno 2023.
                    strSQL = strSQL & CInt(Strings.Left(dtTemp.Rows(i)("Periodo"), 2)) & ", "
                    strSQL = strSQL & CInt(Strings.Right(dtTemp.Rows(i)("Periodo"), 4)) & ", "

                    'Quadro arretrati GS
                    If isArretrato(CInt(Strings.Left(dtTemp.Rows(i)("Periodo"), 2)), CInt(Strings.Right(dtTemp.Rows(i)("Periodo"), 4))) = True Then

                        ' The code ending in 2 is used for periods that isArretrato flags, and
                        ' CGS1 further down is used otherwise.
                        strSQL = strSQL & "'CGS2', '"

                        ' A company code that starts with a non-digit is converted by
                        ' DecodificaCodiceAzienda. A numeric one is left-padded with zeros to five
                        ' characters, so "123" becomes "00123".
                        If Not IsNumeric(Strings.Left(rifCodAzienda, 1)) Then
                            strSQL = strSQL & DecodificaCodiceAzienda(rifCodAzienda) & "', "
                        Else
                            strSQL = strSQL & rifCodAzienda.PadLeft(5, "0") & "', "
                        End If

                        ' The amount goes through Virgola before it is concatenated into the SQL
                        ' text.
                        strSQL = strSQL & Virgola(myImporto) & ", "
                        strSQL = strSQL & "'Contributi obbligatori pregressi gestione separata')"

                    Else
                        'CORRENTE GS
                        strSQL = strSQL & "'CGS1', '"

                        If Not IsNumeric(Strings.Left(rifCodAzienda, 1)) Then
                            strSQL = strSQL & DecodificaCodiceAzienda(rifCodAzienda) & "', "
                        Else
                            strSQL = strSQL & rifCodAzienda.PadLeft(5, "0") & "', "
                        End If

                        strSQL = strSQL & Virgola(myImporto) & ", "
                        strSQL = strSQL & "'Contributi obbligatori gestione separata')"
                    End If

                    Connection_Execute(strSQL, objConnection)

                End If


                'GESTIONE SEPARATA - AGGIUNTIVI
                If dtTemp.Rows(i)("SommaAgg") > 0 Then
                    ' This is the same construction as the mandatory block, but for SommaAgg,
                    ' using the TGS codes and their descriptions.
                    myImporto = dtTemp.Rows(i)("SommaAgg")

                    strSQL = "Insert into F24 ("
                    strSQL = strSQL & "Mese,"
                    strSQL = strSQL & "Anno,"
                    strSQL = strSQL & "Cod_Trib,"
                    strSQL = strSQL & "Cod_Id,"
                    strSQL = strSQL & "Importo,"
                    strSQL = strSQL & "Descrizione) "
                    strSQL = strSQL & "Values ("
                    strSQL = strSQL & CInt(Strings.Left(dtTemp.Rows(i)("Periodo"), 2)) & ", "
                    strSQL = strSQL & CInt(Strings.Right(dtTemp.Rows(i)("Periodo"), 4)) & ", "

                    'Quadro arretrati GS
                    If isArretrato(CInt(Strings.Left(dtTemp.Rows(i)("Periodo"), 2)), CInt(Strings.Right(dtTemp.Rows(i)("Periodo"), 4))) = True Then

                        ' The TGS2 code applies to flagged periods and TGS1 to the others.
                        strSQL = strSQL & "'TGS2', '"

                        If Not IsNumeric(Strings.Left(rifCodAzienda, 1)) Then
                            strSQL = strSQL & DecodificaCodiceAzienda(rifCodAzienda) & "', "
                        Else
                            strSQL = strSQL & rifCodAzienda.PadLeft(5, "0") & "', "
                        End If

                        strSQL = strSQL & Virgola(myImporto) & ", "
                        strSQL = strSQL & "'Contributi prestazioni temporanee arretrati gestione separata')"

                    Else

                        'CORRENTE GS
                        strSQL = strSQL & "'TGS1', '"

                        If Not IsNumeric(Strings.Left(rifCodAzienda, 1)) Then
                            strSQL = strSQL & DecodificaCodiceAzienda(rifCodAzienda) & "', "
                        Else
                            strSQL = strSQL & rifCodAzienda.PadLeft(5, "0") & "', "
                        End If

                        strSQL = strSQL & Virgola(myImporto) & ", "
                        strSQL = strSQL & "'Contributi prestazioni temporanee gestione separata')"
                    End If

                    ' Each insert runs on its own as soon as its text is built, so rows written
                    ' before a later error remain in F24.
                    Connection_Execute(strSQL, objConnection)

                End If


            Next

        Catch ex As System.Exception
            ' The exception is logged and reported to the user but not rethrown, so the caller
            ' carries on without knowing that the rebuild stopped.
            RegistraErrore(rifCodAzienda, Me.Name, "Scrivi F24_GS", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Only a connection opened by this method is closed, and only if it is still open.
            If blnCloseConnection AndAlso objConnection.State <> ConnectionState.Closed Then objConnection.Close()
        End Try


    End Sub

#End Region

End Class
