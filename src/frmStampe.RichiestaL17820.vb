Imports System.Math
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.ComponentModel


Partial Public Class frmStampe
    Inherits Form

    ''' <summary>
    ''' Builds the printable relief request as one HTML string from a single RICHIESTE_L17820 row
    ''' and shows it in WBAnteprima. vId_Richiesta must convert to a Long. If the request is
    ''' missing, or if any step below throws, the error is logged and shown, and the preview is not
    ''' updated.
    ''' </summary>
    Private Sub RichiestaL17820(ByVal vId_Richiesta As Object)

        ' One Try covers the whole build. Any failure, from a missing row to a short text field,
        ' ends in the Catch with nothing new shown. Any HTML built before the failure is
        ' discarded.
        Try

            ' The request, its employee and its relief arrive here together as one joined row. The
            ' method reads every request and employee field through the single DataRow taken from
            ' this table further down. Only the relief's rule and description text is fetched
            ' again, by the second query.
            Dim dt_RESId As New DataTable
            ' Main.sSQL is shared state and is reassigned for the second query further down, so
            ' after this method it holds only the last statement. The employee's fiscal code is
            ' aliased as CFD because RICHIESTE_L17820.* can bring its own Cod_fiscale, which the
            ' form prints as the applicant's.
            Main.sSQL = "SELECT RICHIESTE_L17820.*, DIPENDENTI.Cod_fiscale as CFD, DIPENDENTI.Sesso, DIPENDENTI.Cognome, DIPENDENTI.Nome, DIPENDENTI.Data_nascita, "
            ' Loc_nascita, Prov_nascita and Data_nascita on this line are the employee's birth
            ' details, printed in the journalist block. Sesso, Cognome and Nome on the line above
            ' supply that block's gendered wording and the journalist's name.
            Main.sSQL = Main.sSQL & " DIPENDENTI.Loc_nascita, DIPENDENTI.Prov_nascita, TAB_L17820.Normativa1, TAB_L17820.Normativa2, TAB_L17820.Descrizione1, TAB_L17820.Descrizione2 "
            ' Both joins are INNER. A request whose employee or relief row is missing returns no
            ' rows and fails at Rows(0) below.
            Main.sSQL = Main.sSQL & " FROM (RICHIESTE_L17820 INNER JOIN DIPENDENTI ON RICHIESTE_L17820.Id_Dipendente = DIPENDENTI.id_Dipendente) INNER JOIN TAB_L17820 ON "
            ' CLng makes the id a number before it is concatenated. A value that can't be
            ' converted throws here and goes to the Catch.
            Main.sSQL = Main.sSQL & " RICHIESTE_L17820.Id_Sgravio = TAB_L17820.Id_Sgravio WHERE (((RICHIESTE_L17820.Id_Richiesta)=" & CLng(vId_Richiesta) & "));"

            ' The rest of the method reads dt_RESId, so this call must leave the request row in
            ' it.
            Query_Select(sSQL, rifCodAzienda, dt_RESId)

            ' The flag is set before the row is read. It stays True even when the lookup below
            ' finds nothing and the Catch runs.
            rifStampaL17820 = True

            ' Only the first row is used. An empty result throws here. A duplicate id would print
            ' only whichever row comes first.
            Dim dr As DataRow = dt_RESId.Rows(0)

            ' Holds the registration date taken from Prot_Richiesta near the end.
            Dim sDataRegistrazione As String

            ' HTML non-breaking space, appended after the applicant label and name on the second
            ' page.
            Dim uSpace As String = "&nbsp;"

            ' The whole form is built in memory and handed to the browser control in one
            ' assignment at the end. Nothing is shown until every section has been built without
            ' error.
            Dim stringBuild As New System.Text.StringBuilder
            ' Reused for each fixed text line, so every assignment replaces the previous line.
            Dim RigaTesto As String = ""
            ' Reused as a padded buffer for three free-text fields: CCNLOOSS, EntiCasse and
            ' Annotazioni. Each use pads it so that the fixed Substring calls after it stay in
            ' range.
            Dim sCCNLOOSS As String = ""

            ' Each section is its own small table, appended in order. The form's layout depends on
            ' this order and on the blank <tr><td><br /></td></tr> rows placed between tables as
            ' spacing.
            stringBuild.Append("<html><title></title><table style='width: 20%; text-align: right' cellpadding='2' bordercolor=black border-collapse: collapse>")

            '-- start
            stringBuild.Append("<tr>")
            ' The form code sits in one bordered cell inside a table only 20% of the page wide, so
            ' it prints as a small framed label. The frame comes from the 2px border in the cell
            ' style, not from the table.
            stringBuild.Append("<td style='border: 2px solid; text-align: left; font-family: Arial; font-size: 18; width: 100%'><b>mod. SGRV.1</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")
            ' Each section is closed like this with its own table and html end tags, and the next
            ' section opens new ones. The finished string is therefore a run of small, separate
            ' tables, and they appear in the order they are appended.
            stringBuild.Append("</table></html>")

            '--sezzione intestazione
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")

            ' Each recipient row starts with an empty 70% cell, which pushes the text into the
            ' right-hand 30% column. The text there is aligned left, so all four lines start at
            ' the same edge.
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 12; width: 70%'>")
            stringBuild.Append("</td>")
            ' The recipient block is fixed text. No value from the database goes into it.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12; width: 30%'><b>All'INPGI</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            ' This line repeats the same row pattern. A line added to this block needs the empty
            ' 70% cell as well, or its text would start at the left margin instead of in the right
            ' column.
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 12; width: 70%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12; width: 30%'><b>Servizio Entrate Contributive<b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 12; width: 70%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12; width: 30%'><b>Via Nizza, 35</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 12; width: 70%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12; width: 30%'><b>00198  ROMA</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            ' The recipient table ends here, before the subject section opens its own table with a
            ' different column layout.
            stringBuild.Append("</table></html>")


            stringBuild.Append("<tr><td><br /></td></tr>")

            '-- OGGETTO
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")

            ' The subject row has three cells: a narrow 3% gutter, the shaded and bordered subject
            ' box at 80%, and an empty 17% cell. The box therefore stops short of the right
            ' margin.
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3% display:none'>")
            stringBuild.Append("</td>")

            ' On the first page this is the only shaded cell. The same background and border style
            ' appear again on the second page, only for the boxed X beside the confirmation line.
            stringBuild.Append("<td colspan='2' bgcolor= gainsboro bordercolor=black border-collapse: collapse style='border: 2px solid; text-align: left; font-family: Arial; font-size: 18; width: 80% '><b>OGGETTO: RICHIESTA DI AGEVOLAZIONI CONTRIBUTIVE</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 17%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            ' Two spacer rows one after the other leave a double gap between the subject box and
            ' the applicant line.
            stringBuild.Append("<tr><td><br /></td></tr>")
            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The applicant line has five cells in one row: gutter, label, bold name, the c.f.
            ' label and the bold code. Their widths, 3, 15, 50, 5 and 27 percent, add up to 100%.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 16; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 15%'>Il Richiedente")
            stringBuild.Append("</td>")

            ' Richiedente and Cod_fiscale come from the request row, not the employee. They
            ' describe the person signing the request.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 50%'><b>" & dr("Richiedente") & "</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 5%'>c.f.")


            stringBuild.Append("</td>")
            ' A value joined straight into the HTML with & is printed as stored, and a null column
            ' becomes an empty string, which leaves the bold cell blank. The flag columns further
            ' down are compared with 0 instead, so this does not describe them.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 27%'><b>" & dr("Cod_fiscale") & "</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The birth line follows the applicant line's layout: gutter, the nato/a a label,
            ' place and province in bold, the il label and the bold date. The widths are 3, 10,
            ' 62, 5 and 20 percent.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 10%'>nato/a a")
            stringBuild.Append("</td>")

            ' LuogoNasc, ProvNasc and DataNasc are the applicant's birth details from the request
            ' row. The employee's birth details are printed further down from Loc_nascita,
            ' Prov_nascita and Data_nascita.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 62%'><b>" & dr("LuogoNasc") & " (" & dr("ProvNasc") & ")</b>")
            ' The parentheses are literal text, so an empty province still prints as "()" after
            ' the place.
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 5%'>il")
            stringBuild.Append("</td>")

            ' Dates are appended by implicit conversion to string, so their printed format follows
            ' the current culture of the process.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'><b>" & dr("DataNasc") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")


            '--sezzione caratteristiche
            stringBuild.Append("<tr><td><br /></td></tr>")
            ' The company line puts the code in a narrow 5% cell and the name in a 65% cell, with
            ' a small empty cell between them as a gap. Nothing in this row is read from the
            ' request row.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>Posizione Aziendale")
            stringBuild.Append("</td>")

            ' rifCodAzienda and rifRagSocAzienda are read from the form's state, not from the
            ' query. The company shown is the one currently selected, and the query runs against
            ' that same code.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 5%'><b>" & rifCodAzienda & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 65%'><b>" & rifRagSocAzienda & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 7%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            ' The spacer row just below is appended after this table opens. Unlike the other
            ' spacers, it is a real first row of the legal-representative table.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr><td><br /></td></tr>")

            ' One row carries both role flags. Each is answered SI or NO beside its own label, so
            ' the two answers always print together on the same line.
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 32%'>Legale Rappresentante o Titolare")
            stringBuild.Append("</td>")

            ' Any nonzero flag prints SI and only 0 prints NO. The same rule applies to flDRPA,
            ' FlTD and FlPT.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 5%'><b>" & IIf(dr("flLRT") = 0, "NO", "SI") & "</b>")
            stringBuild.Append("</td>")

            ' The label names public administrations, but SI or NO is printed from flDRPA for
            ' every request. No company type is checked here.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 36%'>Dirigente Responsabile (solo se P.A.)")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 5%'><b>" & IIf(dr("flDRPA") = 0, "NO", "SI") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 20%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The certified-mail line prints IndPEC from the request row exactly as stored. Its
            ' format is not checked.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>PEC Aziendale")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 50%'><b>" & dr("IndPEC") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 27%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The heading cell sets text-align center, which overrides the table's right
            ' alignment, so CHIEDE is centred across the page.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td colspan='2' style='text-align: center; font-family: Arial; font-size: 18'><b>CHIEDE</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The sentence is fixed. The relief it refers to is printed by the two tables that
            ' follow the second query.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 90%'>a codesto Istituto di poter beneficiare della seguente agevolazione contributiva")
            stringBuild.Append("</td>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 7%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")
            stringBuild.Append("<tr><td><br /></td></tr>")

            ' Reads the relief's rule and description lines again by Id_Sgravio. The block below
            ' prints these values, not the copies selected in the first query.
            Dim dt_RESNorm As New DataTable
            ' The second query selects four text columns of a single relief, and only the first
            ' row of its result is read.
            Main.sSQL = "SELECT TAB_L17820.Normativa1,TAB_L17820.Normativa2, TAB_L17820.Descrizione1, TAB_L17820.Descrizione2 "

            Main.sSQL = Main.sSQL & "FROM TAB_L17820 "

            ' Id_Sgravio is written as a quoted text literal with single quotes doubled, so the
            ' value can't end the literal early.
            Main.sSQL = Main.sSQL & "WHERE TAB_L17820.Id_Sgravio = '" & Replace(dr("Id_Sgravio").ToString, "'", "''") & "'"
            ' If no TAB_L17820 row matches, Rows(0) below throws and the form is not shown.
            Query_Select(sSQL, rifCodAzienda, dt_RESNorm)
            '--normativa block

            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            ' The rule line has a single-row table of its own, which keeps it apart from the
            ' description printed just below.
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            ' Normativa1 is printed trimmed and bold. Normativa2 is selected but not printed here.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 90%'><b>" & dt_RESNorm.Rows(0).Item("Normativa1").ToString.Trim & "</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 7%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            ' The description uses the same 3%, 90% and 7% layout as the rule line above, so both
            ' lines start at the same left edge.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            ' The two description columns are trimmed and joined with one space. If Descrizione2
            ' is empty, a trailing space is left, which is invisible in HTML.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 90%'>" & dt_RESNorm.Rows(0).Item("Descrizione1").ToString.Trim & " " & dt_RESNorm.Rows(0).Item("Descrizione2").ToString.Trim)
            stringBuild.Append("</td>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 7%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The phrase in this row runs on into the name row below. The article chosen here
            ' therefore has to agree with the journalist printed next.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            ' Only "M" gives the masculine article. Any other value of Sesso, including an empty
            ' one, prints the feminine form. The same test drives "nato a" / "nata a" below.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 60%'>relativamente alla assunzione " & IIf(dr("Sesso") = "M", "del", "della") & " giornalista")
            stringBuild.Append("</td>")

            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 37%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")
            ' Stored in a field rather than a local, so the surname-and-name string outlives this
            ' call. Surname comes first, one space, and both parts are trimmed.
            rifGiornalistaL17820 = dr("Cognome").ToString.Trim & " " & dr("Nome").ToString.Trim

            ' The journalist's row prints the surname-and-name string built just above, then the
            ' employee's fiscal code. The bold text here is the same string held in
            ' rifGiornalistaL17820.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 60%'><b>" & rifGiornalistaL17820 & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'>c.f. ")
            stringBuild.Append("</td>")

            ' CFD is the employee's fiscal code, aliased in the first query.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'><b>" & dr("CFD") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The employee's own birth row uses the same cell pattern as the applicant's birth
            ' line, but reads the DIPENDENTI columns.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>" & IIf(dr("Sesso") = "M", "nato a", "nata a"))
            stringBuild.Append("</td>")

            ' As on the applicant's line, the parentheses are literal, so a missing employee
            ' province prints "()".
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 40%'><b>" & dr("Loc_nascita") & " (" & dr("Prov_nascita") & ")</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'>il")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'><b>" & dr("Data_nascita") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The query names no DIPENDENTI or TAB_L17820 column called DataAssunzione,
            ' DataProvaDal, DataProvaAl, Qualifica, CCNLOOSS, FlTD, DataScadenzaTD, FlPT or
            ' PercPT. These fields therefore reach dr only through RICHIESTE_L17820.*.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>Data di assunzione")
            stringBuild.Append("</td>")

            ' The hiring date and trial-period dates are printed as stored. An empty trial period
            ' leaves blank cells after "dal" and "al".
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'><b>" & dr("DataAssunzione") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>Periodo di prova")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'>dal")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 10%'><b>" & dr("DataProvaDal") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 5%'>al")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 15%'><b>" & dr("DataProvaAl") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")


            ' The qualification is printed as text from the request row, on the same line as its
            ' label, in a 77% cell.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 20%'>Qualifica contrattuale")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 77%'><b>" & dr("Qualifica") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")


            ' In this row the label takes half the width. The agreement text goes into the tables
            ' that follow, where the wider cells leave room for a long agreement name.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 50%'>CCNL applicato (indicare anche OO.SS. firmatarie)")
            stringBuild.Append("</td>")

            ' Empty cell. The CCNL text itself goes on the two lines built below.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 47%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("</table></html>")

            ' Padding to at least 136 characters keeps both Substring calls below in range, since
            ' together they read 126 characters. For example, a 40-character value becomes 176
            ' long. Line one is then those 40 characters plus 50 spaces, and line two is 36
            ' spaces. Anything past character 126 is never printed.
            sCCNLOOSS = dr("CCNLOOSS") & Space(136)

            ' This table holds the agreement text as two bold rows under a 3% gutter, each filled
            ' from the padded buffer built just above.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")


            ' The split is at a fixed 90 characters, not at a word boundary, so a word can be cut
            ' across the two lines.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>" & sCCNLOOSS.Substring(0, 90) & "</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            ' Reads characters 90 to 125 of the padded text. A shorter value prints only spaces
            ' here.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>" & sCCNLOOSS.Substring(90, 36) & "</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")
            '--rapporti di lavoro
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            ' The fixed-term row prints the SI/NO flag first, then the expiry label and date.
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'>Rapporto a tempo determinato")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'><b>" & IIf(dr("FlTD") = 0, "NO", "SI") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 10%'>Scadenza")
            stringBuild.Append("</td>")

            ' The expiry date is printed even when FlTD is 0. Whatever the column holds appears
            ' beside NO.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 50%'><b>" & dr("DataScadenzaTD") & "</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The part-time row prints the flag, then the percentage followed by a literal " %".
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 30%'>Rapporto Part-time")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 7%'><b>" & IIf(dr("FlPT") = 0, "NO", "SI") & "</b>")
            stringBuild.Append("</td>")

            ' The percentage label is printed whatever FlPT holds, so a request with FlPT at 0
            ' still shows a percentage cell, usually "0,00 %" when PercPT is zero.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 10%'>Percentuale")
            stringBuild.Append("</td>")

            ' A zero percentage prints as "0,00" with a comma decimal. Any other value uses the
            ' default string conversion, so its decimal separator and digits follow the current
            ' culture.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 50%'><b>" & IIf(dr("PercPT") = 0, "0,00", dr("PercPT")) & " %</b>")
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")
            stringBuild.Append("</table></html>")


            stringBuild.Append("<tr><td><br /></td></tr>")

            '--note
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            ' This bold heading introduces the notes list, which is built in the next table.
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>Il Richiedente è consapevole che:</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")


            stringBuild.Append("<tr><td><br /></td></tr>")


            '--note
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            ' The notes are fixed text laid out by hand. Each RigaTesto holds one printed line. A
            ' degree sign in the narrow cell starts a note, and a row whose narrow cell is empty
            ' continues the note above it. Three notes are built this way.
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            ' The degree sign acts as a bullet. Continuation rows leave this narrow cell empty so
            ' the text lines up under the first line.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'>°")
            stringBuild.Append("</td>")
            ' Where a note breaks between rows depends only on where each string ends. Rewording a
            ' note means moving text between these RigaTesto assignments by hand.
            RigaTesto = "per usufruire di qualsiasi sgravio o agevolazione contributiva, il datore di lavoro deve essere preventivamente"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'>")
            stringBuild.Append("</td>")
            RigaTesto = "autorizzato dall'INPGI;"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'>°")
            stringBuild.Append("</td>")
            ' The second note runs over seven rows, from this line down to the line that ends with
            ' the circular reference.
            RigaTesto = "l’applicazione  dei benefici normativi e contributivi previsti in materia di lavoro e legislazione sociale è subordinata al "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            stringBuild.Append("</td>")
            RigaTesto = "possesso - da parte del datore di lavoro - del DURC (all’art. 1, comma 1175, della legge n. 296/2006) ed al rispetto"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            stringBuild.Append("</td>")
            RigaTesto = "degli accordi collettivi nazionali (oltre a quelli territoriali e/o aziendali se sottoscritti) stipulati dalle organizzazioni"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            stringBuild.Append("</td>")
            RigaTesto = "sindacali dei datori di lavoro e dei lavoratori comparativamente più rappresentative sul piano nazionale. "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            stringBuild.Append("</td>")
            RigaTesto = "Pertanto, l 'applicazione dei benefici normativi e contributivi  è subordinata - a decorrere dal 30/12/2007 - "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            stringBuild.Append("</td>")
            RigaTesto = "al possesso della regolarità contributiva ed al rispetto degli istituti normativi e retributivi stabiliti dalla  contrattazione  "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            stringBuild.Append("</td>")
            RigaTesto = "collettiva (Vedi Circolare INPGI n. 1 del 18/01/2008);"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'>°")
            stringBuild.Append("</td>")
            ' The third note is two rows long. Its second row has an empty narrow cell, like every
            ' continuation row in this list.
            RigaTesto = "nel contratto di lavoro e/o lettera di assunzione deve essere indicata la normativa in base alla quale il rapporto"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 1%'")
            stringBuild.Append("</td>")
            RigaTesto = "di lavoro può beneficiare di agevolazioni contributive"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 96%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            ' This closes the notes table. The first printed page ends after it, at the page-break
            ' element appended next.
            stringBuild.Append("</table></html>")

            '--**********************************************************************************
            '--*****************************   Blocco Richiedente   *****************************
            '--**********************************************************************************

            stringBuild.Append("<div style= 'page-break-after: always'>&nbsp;</div>")
            ' The page-break element just above starts the applicant's declaration on a new
            ' printed page when the preview is printed.
            stringBuild.Append("<tr><td><br /></td></tr>")
            stringBuild.Append("<tr><td><br /></td></tr>")

            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 20%'>Il Richiedente" & uSpace)

            ' The applicant's name is printed again from Richiedente as the heading of the
            ' declaration page.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 77%'><b>" & dr("Richiedente") & " </b>" & uSpace)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")


            ' The opening of the declaration is split over two single-row tables, this one and the
            ' next. Read together, they form one sentence that ends with dichiara:.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>sotto la propria responsabilità e consapevole delle sanzioni penali e civili previste dall’art.76 del DPR 445/2000")
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")


            stringBuild.Append("</table></html>")

            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>in caso di dichiarazioni false o mendaci, dichiara:")
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            '--start righe

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' Points 1 to 5 are numbered by fixed text in narrow 2% cells, and the numbers are not
            ' computed. Adding or removing a point means renumbering these cells and the
            ' confirmation line further down, which names points 1 to 5.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'>1.")
            stringBuild.Append("</td>")

            ' Point 1 spreads over three rows. Only the first of them has a number in its narrow
            ' cell.
            RigaTesto = "di rispettare  gli istituti normativi e retributivi previsti dagli accordi collettivi nazionali (oltre a quelli territoriali"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & RigaTesto)
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'")
            stringBuild.Append("</td>")

            RigaTesto = "e/o aziendali se sottoscritti) stipulati dalle organizzazioni sindacali dei datori di lavoro e dei lavoratori"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'")
            stringBuild.Append("</td>")

            RigaTesto = "comparativamente più rappresentative sul piano nazionale;"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")
            stringBuild.Append("</table></html>")

            ' Point 2 prints a fixed lead-in, then the applied agreement from the request row,
            ' both on one line.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: left; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'>2.")
            stringBuild.Append("</td>")
            RigaTesto = "di applicare il seguente  CCNL: "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 25%'>" & RigaTesto)
            stringBuild.Append("</td>")
            ' CCNLapplicato is a separate column from CCNLOOSS and is printed on one line without
            ' padding or splitting.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 70%'><b>" & dr("CCNLapplicato") & "</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")
            stringBuild.Append("</table></html>")


            ' Point 3 is only the lead-in sentence. The list of other funds follows in a table of
            ' its own with a wider 5% gutter, which indents it under the point text.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'>3.")
            stringBuild.Append("</td>")

            RigaTesto = "che l’azienda, oltre che presso INPGI,  ha posizioni assicurative attive presso i seguenti enti/casse:"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & RigaTesto)

            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")
            stringBuild.Append("</table></html>")


            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 5%'>")
            stringBuild.Append("</td>")

            ' Padded to at least 100 characters so the 80-character and 20-character slices below
            ' stay in range. For example, a 30-character value gives a first line of 30 characters
            ' plus 50 spaces and a second line of 20 spaces. Characters past 100 are dropped.
            sCCNLOOSS = dr("EntiCasse") & Space(100)

            ' Both slices are printed in bold exactly as they come from the buffer. The padding
            ' spaces at their ends collapse when the HTML is rendered, so short text leaves no
            ' visible gap.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'><b>" & sCCNLOOSS.Substring(0, 80) & "</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 5%'>")
            stringBuild.Append("</td>")

            ' The cut at 80 characters is fixed, so a word can be split between the two lines.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'><b>" & sCCNLOOSS.Substring(80, 20) & "</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            '--****************************************************************************************************************
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'>4.")
            stringBuild.Append("</td>")

            RigaTesto = "che l’assunzione non avviene in sostituzione di lavoratori licenziati o sospesi:"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & RigaTesto)

            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'>5.")
            stringBuild.Append("</td>")

            RigaTesto = "che ricorrono tutte le condizioni di legge per l’ottenimento del beneficio contributivo richiesto, ivi comprese "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & RigaTesto)

            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 2%'")
            stringBuild.Append("</td>")

            RigaTesto = "le condizioni previste dalla normativa europea in materia di aiuti di Stato"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'>" & RigaTesto)
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The confirmation row pairs the fixed X box with the bold statement, on a single
            ' line.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            ' The X is fixed text. The form always shows points 1 to 5 as confirmed, whatever the
            ' stored data holds.
            stringBuild.Append("<td colspan='2' bgcolor= gainsboro bordercolor=black border-collapse: collapse style='border: 2px solid; text-align: left; font-family: Arial; font-size: 18; width: 2% '><b>X</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 95%'><b>Confermo tutti i suddetti punti da 1 a 5</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' This lead-in introduces the free-text notes taken from Annotazioni and printed in
            ' the next table.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'>In relazione alla Richiesta di agevolazione contributiva comunica inoltre")
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: %'>")
            stringBuild.Append("</td>")

            ' Same padding pattern as above: 120 characters cover the 90-character and
            ' 30-character lines. For example, a 100-character note prints 90 characters on the
            ' first line and the last 10 plus 20 spaces on the second. Text beyond 120 characters
            ' is not printed.
            sCCNLOOSS = dr("Annotazioni") & Space(120)


            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>" & sCCNLOOSS.Substring(0, 90) & "</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: %'>")
            stringBuild.Append("</td>")

            ' The second slice starts exactly where the first one ends. No character is printed
            ' twice, and none is skipped between the two lines.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 97%'><b>" & sCCNLOOSS.Substring(90, 30) & "</b>")
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")
            stringBuild.Append("</table></html>")


            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The commitment sentence goes on over the next two single-row tables, each with the
            ' same 3% gutter.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")


            ' The commitment sentence is split into three cells so the PEC address can be printed
            ' in bold between the plain parts.
            RigaTesto = "Si impegna, a trasmettere all’INPGI "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 30%'>" & RigaTesto)
            stringBuild.Append("</td>")

            RigaTesto = " (PEC: contributi@inpgi.legalmail.it ) "
            ' The contact text is a fixed literal printed in bold. No request field changes it.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 33%'><b>" & RigaTesto & "</b>")
            stringBuild.Append("</td>")

            RigaTesto = " copia del contratto di assunzione "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 34%'>" & RigaTesto)
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")


            stringBuild.Append("</table></html>")


            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")


            RigaTesto = "ed ogni documentazione utile a provare lo status che consente di beneficiare dello sgravio  o esonero "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & RigaTesto)
            stringBuild.Append("</td>")


            stringBuild.Append("</tr>")


            stringBuild.Append("</table></html>")


            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            RigaTesto = "contributivo richiesto"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & RigaTesto)
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")


            stringBuild.Append("</table></html>")


            stringBuild.Append("<tr><td><br /></td></tr>")

            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            ' The privacy notice is fixed text. No field from the request changes it.
            RigaTesto = "INFORMATIVA PRIVACY - Ai sensi dell’art. 13 del D.lgs. 196/2003 e dell’art. 13 del Regolamento UE n. 2016/679, recante"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & RigaTesto)
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            RigaTesto = "disposizione in materia di protezione dei dati personali, si rendono le seguenti informazioni: "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & RigaTesto)
            stringBuild.Append("</td>")

            stringBuild.Append("</tr>")


            stringBuild.Append("</table></html>")


            stringBuild.Append("<tr><td><br /></td></tr>")


            ' The privacy points use the same layout as the notes on the first page. A degree sign
            ' in a 3% cell marks each point, and an empty cell marks a continuation row. Six
            ' points are listed, and the last one runs on to a second row.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: left' cellpadding='2'>")
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            stringBuild.Append("</td>")
            RigaTesto = "l’identità ed i dati di contatto del titolare del trattamento e del responsabile della protezione dei dati;"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            stringBuild.Append("</td>")
            RigaTesto = "le finalità del trattamento cui sono destinati i dati personali nonché la base giuridica; "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            stringBuild.Append("</td>")
            RigaTesto = "gli eventuali destinatari o categorie di destinatari dei dati personali; "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            stringBuild.Append("</td>")
            RigaTesto = "il periodo di conservazione dei dati personali o i criteri utilizzati per determinare tale periodo; "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            stringBuild.Append("</td>")
            RigaTesto = "i diritti dell’interessato (tra cui il diritto di revocare il consenso in qualsiasi momento e il diritto di proporre reclamo);"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>°")
            stringBuild.Append("</td>")
            RigaTesto = "la comunicazione o la diffusione dei dati personali a soggetti pubblici o privati sarà effettuata solo se prevista da norme"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 3%'>")
            stringBuild.Append("</td>")
            RigaTesto = "di legge o di regolamento o se risulta necessaria. "
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18; width: 94%'>" & RigaTesto)
            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")

            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The consent text, the two spacer rows and the registration line all belong to this
            ' one table. It closes only after the registration row.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            RigaTesto = "Con la sottoscrizione del presente modulo, acconsento al trattamento dei dati personali secondo le modalità di cui all’informativa"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & RigaTesto)
            stringBuild.Append("</td>")


            stringBuild.Append("</tr>")

            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            RigaTesto = "pubblicata sul sito www.inpgi.it alla voce privacy"
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & RigaTesto)
            stringBuild.Append("</td>")


            stringBuild.Append("</tr>")

            stringBuild.Append("<tr><td><br /></td></tr>")
            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The registration row is built from two parts of the request row: the date cut out of
            ' the protocol string and the declaration's month and year.
            stringBuild.Append("<tr>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")
            ' The registration date is cut out of the protocol string, not read from a date
            ' column.
            sDataRegistrazione = ""
            ' Assumes Prot_Richiesta has at least 22 characters, with a yyyyMMdd date at offset
            ' 14. A shorter protocol throws here and the form is not shown.
            sDataRegistrazione = dr("Prot_Richiesta").ToString.Substring(14, 8)
            ' Reorders yyyyMMdd into dd/MM/yyyy. For example, if the eight characters are
            ' "12345678", the result is "78/56/1234". The characters are not checked as digits or
            ' as a valid date.
            sDataRegistrazione = sDataRegistrazione.Substring(6, 2) & "/" & sDataRegistrazione.Substring(4, 2) & "/" & sDataRegistrazione.Substring(0, 4)
            ' MeseDenuncia and AnnoDenuncia are printed as stored, with no zero padding, so a
            ' month of 3 prints as "3/" and not "03/".
            RigaTesto = "Richiesta registrata in data " & sDataRegistrazione & " nella denuncia del periodo " & dr("MeseDenuncia") & "/" & dr("AnnoDenuncia")
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & RigaTesto)
            stringBuild.Append("</td>")


            stringBuild.Append("</tr>")

            stringBuild.Append("</table></html>")


            ' Blank rows push the protocol reference toward the bottom of the second page.
            stringBuild.Append("<tr><td><br /></td></tr>")
            stringBuild.Append("<tr><td><br /></td></tr>")
            stringBuild.Append("<tr><td><br /></td></tr>")
            stringBuild.Append("<tr><td><br /></td></tr>")
            stringBuild.Append("<tr><td><br /></td></tr>")
            stringBuild.Append("<tr><td><br /></td></tr>")

            ' The last table prints the protocol reference under the same 3% gutter used
            ' throughout the form.
            stringBuild.Append("<html><title></title><table style='width: 100%; text-align: right' cellpadding='2'>")
            stringBuild.Append("<td style='text-align: right; font-family: Arial; font-size: 10; width: 3%'>")
            stringBuild.Append("</td>")

            ' The full protocol string is printed as the reference. The date shown above is only a
            ' slice of it.
            RigaTesto = "rif. " & dr("Prot_Richiesta")
            ' RigaTesto is reused one last time for the reference line, with the protocol value
            ' joined as stored.
            stringBuild.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 18;  width: 97%'>" & RigaTesto)

            stringBuild.Append("</td>")
            stringBuild.Append("</tr>")
            stringBuild.Append("</table></html>")


            ' Assigning DocumentText replaces the whole preview at once. A failure anywhere above
            ' leaves the previous preview as it was.
            WBAnteprima.DocumentText = stringBuild.ToString
            ' Show makes the preview control visible. It runs only after the new HTML has been
            ' assigned, so the control never appears before its content is set.
            WBAnteprima.Show()

            ' Clears only the local reference. The DataTable is still held until the method
            ' returns.
            dr = Nothing

        Catch ex As Exception
            ' Inside the Catch, Err is set from the exception, so the number and description
            ' logged here match ex. The error is logged and shown but not rethrown, so the caller
            ' cannot tell the preview was not built.
            RegistraErrore(rifCodAzienda, Me.Name, "RichiestaL17820", Err.Number, Err.Description)
            ' The message box is modal, so the method returns to its caller only after the user
            ' closes it.
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
