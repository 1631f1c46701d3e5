' Builds a two-page HTML contribution-relief request form for one request record and shows it in
' the form's WebBrowser preview. The method first reads the request joined with its employee and
' relief rows by numeric id. It then looks up the relief's legal reference and descriptions in a
' second query. It appends the page as many small table fragments to one StringBuilder, mixing
' fixed Italian text with field values, and assigns the result to the preview control only at the
' end. Along the way it sets two shared fields on Main, a print flag and the employee's full name.
' Any exception before that final assignment is caught, logged and reported in a dialog, so a
' failed build leaves the preview as it was.
Imports System.Text

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The request id arrives untyped and is converted with CLng only when the SQL text is built. A
    ''' value that cannot become a Long therefore throws inside the Try and ends in the error
    ''' dialog, with no query run. The method returns nothing. Its visible results are the preview
    ''' control's content and the two Main fields it assigns.
    ''' </summary>
    Private Sub RichiestaL17820_old(vId_Richiesta As Object)
        '*** SERVE SOLO ALLA VISUAL BASIC PER INTENDERE LA ECCEZIONE PREVISTA
        Try
            ' Receives the single joined request row. Every later lookup except the relief texts
            ' reads from this table's first row.
            Dim dtsRichieste0 As New DataTable

            ' One row per request, carrying all request columns plus selected employee and relief
            ' columns. The employee's tax code is aliased CFD because the request row has its own
            ' Cod_fiscale column. That column is printed for the requester, while CFD is printed
            ' for the hired employee, so the alias keeps the two values apart.
            Main.sSQL = "SELECT RICHIESTE_L17820.*, DIPENDENTI.Cod_fiscale as CFD, DIPENDENTI.Sesso, DIPENDENTI.Cognome, DIPENDENTI.Nome, DIPENDENTI.Data_nascita, "
            Main.sSQL = Main.sSQL & " DIPENDENTI.Loc_nascita, DIPENDENTI.Prov_nascita, TAB_L17820.Normativa, TAB_L17820.Descrizione1, TAB_L17820.Descrizione2 "
            Main.sSQL = Main.sSQL & " FROM (RICHIESTE_L17820 INNER JOIN DIPENDENTI ON RICHIESTE_L17820.Id_Dipendente = DIPENDENTI.id_Dipendente) INNER JOIN TAB_L17820 ON "
            ' The id is spliced in as the text of a Long, so an id of 42 produces "=42" with no
            ' quotes, matching a numeric key column.
            Main.sSQL = Main.sSQL & " RICHIESTE_L17820.Id_Sgravio = TAB_L17820.Id_Sgravio WHERE (((RICHIESTE_L17820.Id_Richiesta)=" & CLng(vId_Richiesta) & "));"

            ' Query_Select gets the SQL, the current company code and the target table. Everything
            ' after this point reads dtsRichieste0.Rows(0), so the code depends on this call
            ' leaving the matching row in the table.
            Call Query_Select(Main.sSQL, Main.rifCodAzienda, dtsRichieste0)

            ' The flag is raised before any HTML is built. It stays True even when a later step
            ' throws and the form is never shown, because the Catch block does not reset it.
            Main.rifStampaL17820 = True

            ' Only the first row is used. With no matching request, Rows(0) raises an
            ' IndexOutOfRangeException here and control goes straight to the Catch block.
            Dim row As DataRow = dtsRichieste0.Rows(0)

            ' "&nbsp;" is an HTML non-breaking space. It keeps a gap after labels that the browser
            ' would otherwise collapse.
            Dim spazio As String = "&nbsp;"

            ' All markup accumulates here and becomes a string only once, when it is handed to the
            ' preview. This avoids copying an ever-growing string on each of the several hundred
            ' appends.
            Dim sb As New StringBuilder

            ' Scratch buffer, reassigned for each long text line and for padded field values
            ' before they are sliced into fixed-width rows.
            Dim wrighe As String = ""

            ' Small bordered box at the top left holding the form's model code. The table is only
            ' 15% wide, so the box hugs the left margin.
            sb.Append("<html><title></title><table style='width: 15%; text-align: right' cellpadding='2' bordercolor=black border-collapse: collapse>")
            sb.Append("<tr>")
            sb.Append("<td style='border: 2px solid; text-align: left; font-family: Arial; font-size: 18; width: 100%'><b>mod. SGRV.1</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            ' Addressee block. The empty 70% first cell in each row pushes the four bold lines
            ' into the right-hand 30%, giving a letter-style recipient address.
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12; width: 70%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12; width: 30%'><b>All'GARLERIA</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12; width: 70%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12; width: 30%'><b>Servizio Entrate Contributive<b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12; width: 70%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12; width: 30%'><b>Via Esempio, 10</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12; width: 70%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12; width: 30%'><b>00000  CITTA</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            ' Spacer rows like this one sit between the table fragments and add blank vertical
            ' space between sections of the printed page.
            sb.Append("<tr><td><br /></td></tr>")
            ' Subject banner. A narrow empty cell indents it, it gets a grey background with a
            ' thick border, and a trailing empty cell keeps it from spanning the full width.
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3% display:none'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' bgcolor= gainsboro bordercolor=black border-collapse: collapse style='border: 2px solid; text-align: left; font-family: Arial; font-size: 18; width: 80% '><b>OGGETTO: RICHIESTA DI AGEVOLAZIONI CONTRIBUTIVE</b>")
            sb.Append("</td>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 17%'>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Requester line. The name and tax code come from the request record itself, not from
            ' the employee table, so they describe who files the request.
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 16; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>Il Richiedente")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 40%'><b>" & row("Richiedente") & "</b>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'>c.f.")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'><b>" & row("Cod_fiscale") & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Requester's birth place, province in brackets and birth date, again from request
            ' columns (LuogoNasc, ProvNasc, DataNasc). These are different columns from the
            ' employee birth data printed further down.
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>nato/a a")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 40%'><b>" & row("LuogoNasc") & " (" & row("ProvNasc") & ")</b>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'>il")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'><b>" & row("DataNasc") & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Company position. Both the code and the company name come from shared fields on Main
            ' rather than from the query. They must already hold the current company's values when
            ' this method runs, or the form shows whatever they last contained.
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>Posizione Aziendale")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 5%'><b>" & Main.rifCodAzienda & "</b>")
            sb.Append("</td>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 65%'><b>" & Main.rifRagSocAzienda & "</b>")
            sb.Append("</td>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 7%'>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 27%'>Legale Rappresentante o Titolare")
            sb.Append("</td>")
            ' Yes/no flags are printed by comparing the stored value with 0: zero prints "NO" and
            ' any other number prints "SI". For example, flLRT = 1 shows SI and flDRPA = 0 shows
            ' NO. IIf evaluates both branches, which is harmless here because both are literals.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 5%'><b>" & IIf(row("flLRT") = 0, "NO", "SI") & "</b>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'>Dirigente Responsabile (solo se P.A.)")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 5%'><b>" & IIf(row("flDRPA") = 0, "NO", "SI") & "</b>")
            sb.Append("</td>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 30%'>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Company certified-mail address from the request record, shown on its own line with a
            ' trailing empty cell that fills the remaining width.
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>PEC Aziendale")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 50%'><b>" & row("IndPEC") & "</b>")
            sb.Append("</td>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 27%'>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Centred heading that separates the requester's identification from the body of the
            ' request.
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td colspan='2' style='text-align: center; font-family: Arial; font-size: 18'><b>CHIEDE</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Fixed lead-in sentence. The relief actually requested is printed in the next table
            ' from the lookup query.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 60%'>a codesto Istituto di poter beneficiare della seguente agevolazione contributiva")
            sb.Append("</td>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 37%'>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")

            ' Holds the relief's legal reference and its two description lines, read separately
            ' from the joined row above.
            Dim dtsTAB_L17820 As New DataTable

            ' Normativa is trimmed in SQL, while the two descriptions are trimmed in code when
            ' printed, so padding from fixed-width columns never reaches the page.
            Main.sSQL = "SELECT trim(TAB_L17820.Normativa) as Normativa, TAB_L17820.Descrizione1, TAB_L17820.Descrizione2 "
            Main.sSQL = Main.sSQL & "FROM TAB_L17820 "
            ' Id_Sgravio is compared as a quoted text literal, with each apostrophe doubled so
            ' that a value containing one stays inside the literal. For example, a value with a
            ' single quote in the middle is sent with two quotes at that spot.
            Main.sSQL = Main.sSQL & "WHERE TAB_L17820.Id_Sgravio = '" & Replace(row("Id_Sgravio").ToString, "'", "''") & "'"

            ' Same query helper and company context as the first query. The next table reads
            ' Rows(0) of this result, so a relief id with no entry throws there and ends in the
            ' error dialog.
            Call Query_Select(Main.sSQL, Main.rifCodAzienda, dtsTAB_L17820)

            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Bold legal reference for the relief, taken from the first lookup row only.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 60%'><b>" & dtsTAB_L17820.Rows(0)("Normativa") & "</b>")
            sb.Append("</td>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 37%'>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' The two description parts are trimmed and joined with exactly one space. Parts "ABC
            ' " and " DEF" print as "ABC DEF", and an empty second part leaves only a trailing
            ' space.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 60%'>" & dtsTAB_L17820.Rows(0)("Descrizione1").ToString.Trim & " " & dtsTAB_L17820.Rows(0)("Descrizione2").ToString.Trim)
            sb.Append("</td>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 37%'>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Grammatical agreement with the employee's sex. Only an exact "M" gives the masculine
            ' article, and any other stored value gives the feminine one.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 60%'>relativamente alla assunzione " & IIf(row("Sesso") = "M", "del", "della") & " giornalista")
            sb.Append("</td>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 37%'>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' The employee's full name is stored on Main as surname, space, first name, each
            ' trimmed, so " ABC " and "DEF " become "ABC DEF". It is assigned before it is
            ' printed, and it stays available to other code after this method returns.
            Main.rifGiornalistaL17820 = row("Cognome").ToString.Trim & " " & row("Nome").ToString.Trim
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 60%'><b>" & Main.rifGiornalistaL17820 & "</b>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'>c.f. ")
            sb.Append("</td>")
            ' CFD is the employee's tax code from the employee table, aliased in the first query
            ' to keep it apart from the requester's Cod_fiscale.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'><b>" & row("CFD") & "</b>")
            sb.Append("</td>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Employee birth details, from the employee table columns. The label's gender ending
            ' follows the same exact "M" test as above.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>" & IIf(row("Sesso") = "M", "nato a", "nata a"))
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 40%'><b>" & row("Loc_nascita") & " (" & row("Prov_nascita") & ")</b>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'>il")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'><b>" & row("Data_nascita") & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Hiring date and the trial period range, all three printed as stored in the request
            ' record, in one row with alternating labels and bold values.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>Data di assunzione")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'><b>" & row("DataAssunzione") & "</b>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>Periodo di prova")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'>dal")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 10%'><b>" & row("DataProvaDal") & "</b>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 5%'>al")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 15%'><b>" & row("DataProvaAl") & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Contractual qualification printed as a single bold line, with no splitting or
            ' padding.
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>Qualifica contrattuale")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 77%'><b>" & row("Qualifica") & "</b>")

            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Label-only row. The contract text itself follows in the next table, split over two
            ' lines.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>CCNL applicato")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 77%'>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")

            ' The contract text is padded with 136 spaces so that both slices below always have
            ' enough characters. A 10-character value becomes 146 characters: line one gets those
            ' 10 characters plus 58 spaces, and line two is all spaces. Anything past the 136th
            ' character never prints.
            wrighe = row("CCNLOOSS") & Space(136)

            ' First printed line: characters 0 to 67 of the padded text. The split is a fixed
            ' character cut, so a word can break across the two lines.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>" & wrighe.Substring(0, 68) & "</b>")

            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Second printed line: characters 68 to 135. Because of the padding, this slice exists
            ' even when the stored text is short or empty.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>" & wrighe.Substring(68, 68) & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'>Rapporto a tempo determinato")
            sb.Append("</td>")
            ' Fixed-term flag printed as NO or SI with the same zero test. The expiry date is
            ' printed next to it whether or not the flag is set.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'><b>" & IIf(row("FlTD") = 0, "NO", "SI") & "</b>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 10%'>Scadenza")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 50%'><b>" & row("DataScadenzaTD") & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'>Rapporto Part-time")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'><b>" & IIf(row("FlPT") = 0, "NO", "SI") & "</b>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 10%'>Percentuale")
            sb.Append("</td>")
            ' Part-time percentage. A stored zero is shown as "0,00" to match the comma decimal
            ' style. Any other value is printed as the field converts to text, followed by " %",
            ' so 50 appears as "50 %".
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 50%'><b>" & IIf(row("PercPT") = 0, "0,00", row("PercPT")) & " %</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Bold heading that introduces the notice of conditions the requester acknowledges.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>Il Richiedente è consapevole che:</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Acknowledgement notice. A row whose narrow cell holds "°" starts a new point, and
            ' the following rows with an empty narrow cell continue the same point. This table has
            ' three points. Each text line is its own row, so the line breaks on paper are fixed
            ' by these strings rather than by the browser's wrapping.
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'>°")
            sb.Append("</td>")
            wrighe = ""
            wrighe = "per usufruire di qualsiasi sgravio o agevolazione contributiva, il datore di lavoro deve essere preventivamente autorizzato dall'GARLERIA;"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Second point begins here and continues over the next six rows. Its sentence is split
            ' mid-phrase across rows, so editing its wording means rebalancing the neighbouring
            ' strings.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'>°")
            sb.Append("</td>")
            wrighe = "l’applicazione  dei benefici normativi e contributivi previsti in materia di lavoro e legislazione sociale è subordinata al "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            sb.Append("</td>")
            wrighe = "possesso - da parte del datore di lavoro - del DURC (all’art. 1, comma 1175, della legge n. 296/2006) ed al rispetto degli "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            sb.Append("</td>")
            wrighe = "accordi collettivi nazionali (oltre a quelli territoriali e/o aziendali se sottoscritti) stipulati dalle organizzazioni sindacali"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            sb.Append("</td>")
            wrighe = "dei datori di lavoro e dei lavoratori comparativamente più rappresentative sul piano nazionale. "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            sb.Append("</td>")
            wrighe = "Pertanto, l 'applicazione dei benefici normativi e contributivi  è subordinata - a decorrere dal 30/12/2007 - "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            sb.Append("</td>")
            wrighe = "al possesso della regolarità contributiva ed al rispetto degli istituti normativi e retributivi stabiliti dalla  contrattazione  "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            sb.Append("</td>")
            wrighe = "collettiva (Vedi Circolare GARLERIA n. 1 del 18/01/2008);"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Third point, on the employment contract, spread over this row and the next.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'>°")
            sb.Append("</td>")
            wrighe = "nel contratto di lavoro e/o lettera di assunzione deve essere indicata la normativa in base alla quale il rapporto di lavoro"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            sb.Append("</td>")
            wrighe = "può beneficiare di agevolazioni contributive"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            ' Forces a page break when printed, so the requester's declaration always starts at
            ' the top of the second page.
            sb.Append("<div style= 'page-break-after: always'>&nbsp;</div>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' The non-breaking space after the label keeps a visible gap before the bold name in
            ' the next cell.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 20%'>Il Richiedente" & spazio)
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 77%'><b>" & row("Richiedente") & " </b>" & spazio)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Declaration preamble, split over two single-row tables, before the numbered
            ' statements.
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>sotto la propria responsabilità e consapevole delle sanzioni penali e civili previste dall’art.76 del DPR 445/2000")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>in caso di dichiarazioni false o mendaci, dichiara:")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Numbered statements 1 to 5, each numbered row followed by continuation rows whose
            ' number cell is empty. The statements are spread over several separate tables.
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'>1.")
            sb.Append("</td>")
            wrighe = "di  rispettare  gli istituti normativi e retributivi previsti dagli accordi collettivi nazionali (oltre a quelli territoriali e/o aziendali se sottoscritti)"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'")
            sb.Append("</td>")
            wrighe = "stipulati dalle organizzazioni sindacali dei datori di lavoro e dei lavoratori comparativamente più rappresentative sul piano nazionale;"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'>2.")
            sb.Append("</td>")
            wrighe = "di applicare il seguente  CCNL: "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 22%'>" & wrighe)
            sb.Append("</td>")
            ' The applied contract name is printed as one bold line, unlike the contract text
            ' earlier, which is padded and split over two lines.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 73%'><b>" & row("CCNLapplicato") & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'>3.")
            sb.Append("</td>")
            wrighe = "che l’azienda, oltre che presso GARLERIA,  ha posizioni assicurative attive presso i seguenti enti/casse:"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 5%'>")
            sb.Append("</td>")
            ' The list of other funds is padded to at least 100 characters and cut into two
            ' 50-character lines. A 70-character value prints its first 50 characters on line one,
            ' and its last 20 plus 30 spaces on line two. Text beyond the 100th character is
            ' dropped.
            wrighe = row("EntiCasse") & Space(100)
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>" & wrighe.Substring(0, 50) & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 5%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>" & wrighe.Substring(50, 50) & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'>4.")
            sb.Append("</td>")
            ' Statement 4 shares a table with statement 5, whose second line follows as a
            ' continuation row.
            wrighe = "che l’assunzione non avviene in sostituzione di lavoratori licenziati o sospesi:"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'>5.")
            sb.Append("</td>")
            wrighe = "che ricorrono tutte le condizioni di legge per l’ottenimento del beneficio contributivo richiesto, ivi comprese le condizioni"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'")
            sb.Append("</td>")
            wrighe = "previste dalla normativa europea in materia di aiuti di Stato"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' The confirmation box is always printed already marked with a bold X. Nothing in the
            ' record decides whether it appears.
            sb.Append("<td colspan='2' bgcolor= gainsboro bordercolor=black border-collapse: collapse style='border: 2px solid; text-align: left; font-family: Arial; font-size: 18; width: 2% '><b>X</b>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'><b>Confermo tutti i suddetti punti da 1 a 5</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Lead-in for the requester's free-text notes, which follow in the next table.
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'>In relazione alla Richiesta di agevolazione contributiva comunica inoltre")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: %'>")
            sb.Append("</td>")
            ' Notes are padded with 120 spaces and cut into two 60-character lines. Empty notes
            ' give two blank bold lines, and notes longer than 120 characters lose their tail.
            wrighe = row("Annotazioni") & Space(120)
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>" & wrighe.Substring(0, 60) & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: %'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>" & wrighe.Substring(60, 60) & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Commitment to send the hiring contract and supporting documents, printed as two
            ' fixed lines in one table.
            wrighe = "Si impegna, a trasmettere all’GARLERIA (PEC: contributi@pec-istituto.example ) copia del contratto di assunzione ed ogni documentazione utile"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            wrighe = "a provare lo status che consente di beneficiare dello sgravio o esonero contributivo richiesto"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            ' Privacy notice heading, split over two rows. The bulleted list of what the notice
            ' covers follows in the next table.
            wrighe = "INFORMATIVA PRIVACY - Ai sensi dell’art. 13 del D.lgs. 196/2003 e dell’art. 13 del Regolamento UE n. 2016/679, recante disposizione"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            wrighe = "in materia di protezione dei dati personali, si rendono le seguenti informazioni: "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Six privacy points, each on a single "°" row, so unlike the earlier notice none of
            ' them has continuation rows.
            sb.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            sb.Append("</td>")
            wrighe = "l’identità ed i dati di contatto del titolare del trattamento e del responsabile della protezione dei dati;"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            sb.Append("</td>")
            wrighe = "le finalità del trattamento cui sono destinati i dati personali nonché la base giuridica; "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            sb.Append("</td>")
            wrighe = "gli eventuali destinatari o categorie di destinatari dei dati personali; "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            sb.Append("</td>")
            wrighe = "il periodo di conservazione dei dati personali o i criteri utilizzati per determinare tale periodo; "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            sb.Append("</td>")
            wrighe = "i diritti dell’interessato (tra cui il diritto di revocare il consenso in qualsiasi momento e il diritto di proporre reclamo);"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            sb.Append("</td>")
            wrighe = "la comunicazione o la diffusione dei dati personali a soggetti pubblici o privati sarà effettuata solo se prevista da norme di legge o di regolamento o se risulta necessaria. "
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Consent sentence over two rows. The same table then continues with two spacer rows
            ' and the registration line built below, so it is closed only after that line.
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            wrighe = "Con la sottoscrizione del presente modulo, acconsento al trattamento dei dati personali secondo le modalità di cui all’informativa"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            wrighe = "pubblicata sul sito www.istituto.example alla voce privacy"
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")

            Dim Wdata As String = ""
            ' Characters 14 to 21 of the request protocol are taken as a date in YYYYMMDD order.
            ' This requires a protocol of at least 22 characters. A shorter one throws here and
            ' ends in the error dialog.
            Wdata = row("Prot_Richiesta").ToString.Substring(14, 8)
            ' Reorders YYYYMMDD into DD/MM/YYYY by slicing day, month and year and joining them
            ' with slashes.
            Wdata = Wdata.Substring(6, 2) & "/" & Wdata.Substring(4, 2) & "/" & Wdata.Substring(0, 4)

            ' The reporting period is printed as month/year exactly as stored, with no zero
            ' padding added here.
            wrighe = "Richiesta registrata in data " & Wdata & " nella denuncia del periodo " & row("MeseDenuncia") & "/" & row("AnnoDenuncia")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr><td><br /></td></tr>")
            ' Footer with the full protocol string as the form's reference, placed after several
            ' spacer rows so it sits low on the second page.
            sb.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            sb.Append("</td>")
            wrighe = "rif. " & row("Prot_Richiesta")
            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & wrighe)
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("</table></html>")


            ' Setting DocumentText loads the assembled HTML into the WebBrowser and replaces any
            ' form shown before. This is the only point where the preview changes, so any failure
            ' earlier leaves the previous content.
            WBAnteprima.DocumentText = sb.ToString
            ' Makes the preview control visible, in case it was hidden.
            WBAnteprima.Show()

            ' Drops the local reference to the data row. The two DataTables are simply left to go
            ' out of scope.
            row = Nothing

        Catch ex As Exception
            ' Logs the failure with the company code, this form's name, the fixed routine name
            ' "RichiestaL17820", and the error number and description that VB fills in from the
            ' caught exception.
            Call RegistraErrore(Main.rifCodAzienda, Me.Name, "RichiestaL17820", Err.Number, Err.Description)
            ' Generic error dialog. Nothing is rethrown, so the caller carries on as if the call
            ' had returned, with only the print flag possibly already set.
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
