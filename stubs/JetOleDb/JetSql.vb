' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): translates the Jet SQL the program writes into SQLite SQL.
Imports System.Globalization

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' The program's SQL stays as written; each statement is translated here before SQLite runs it:
    ''' "..." and #date# literals, True/False, &amp; and text +, Left/Right/Mid/CStr/CLng/CDate,
    ''' DELETE * and DELETE t.* FROM joins, TOP n, DISTINCTROW, text compared and sorted without
    ''' regard to case, and the Jet DDL (COUNTER/AUTOINCREMENT, NOT NULL columns, WITH PRIMARY).
    ''' </summary>
    Friend Module JetSql

        Friend Class Tok
            Public Kind As Char   ' S string, N number, I identifier, O operator, G (...) group, P ? marker
            Public Text As String
            Public Items As List(Of Tok)

            Public Sub New(ByVal k As Char, ByVal s As String)
                Kind = k
                Text = s
            End Sub

            Public Function Es(ByVal s As String) As Boolean
                Return Kind = "I"c AndAlso String.Equals(Text, s, StringComparison.OrdinalIgnoreCase)
            End Function
        End Class

        Private ReadOnly Confini As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "ON", "AS", "ORDER", "GROUP", "BY", "HAVING", "JOIN",
            "INNER", "LEFT", "RIGHT", "OUTER", "UNION", "ALL", "DISTINCT", "SET", "VALUES", "INTO", "WHEN", "THEN",
            "ELSE", "END", "CASE", "IS", "IN", "LIKE", "BETWEEN", "ASC", "DESC", "LIMIT", "INSERT", "UPDATE",
            "DELETE", "COLLATE", "EXISTS", "NULL"}

        Private ReadOnly FunzioniTesto As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "TRIM", "LTRIM", "RTRIM", "JETLEFT", "JETRIGHT", "SUBSTR", "JETCSTR", "UPPER", "LOWER", "JETCAT", "REPLACE", "FORMAT"}

        Function Traduci(ByVal sSql As String, ByVal conn As OleDbConnection, Optional ByVal lAlias As HashSet(Of String) = Nothing) As String
            Dim lista As List(Of Tok) = Raggruppa(Tokenizza(sSql), 0)
            While lista.Count > 0 AndAlso lista(lista.Count - 1).Kind = "O"c AndAlso lista(lista.Count - 1).Text = ";"
                lista.RemoveAt(lista.Count - 1)
            End While
            If lista.Count = 0 Then Return sSql
            Dim bDDL As Boolean = lista(0).Es("CREATE") OrElse lista(0).Es("ALTER") OrElse lista(0).Es("DROP")
            If bDDL Then
                ' The column types read for the translation change with the tables.
                If conn IsNot Nothing Then conn.Schema = Nothing
                lista = TraduciDDL(lista)
            Else
                If lista(0).Es("DELETE") Then lista = TraduciDelete(lista)
                Livello(lista, conn)
                ' The names given with AS in the outer select list (see OleDbDataAdapter.NomiJet).
                If lAlias IsNot Nothing Then
                    Dim iFrom As Integer = lista.FindIndex(Function(t) t.Es("FROM"))
                    For k As Integer = 0 To If(iFrom < 0, lista.Count, iFrom) - 2
                        If lista(k).Es("AS") Then lAlias.Add(Nome(lista(k + 1).Text))
                    Next
                End If
            End If
            Return Scrivi(lista)
        End Function

        ' ---------------------------------------------------------------- lexer

        Function Tokenizza(ByVal s As String) As List(Of Tok)
            Dim l As New List(Of Tok)
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "'"c OrElse c = """"c Then
                    ' 'x' and Jet's "x" are both text literals; doubled quotes stand for one.
                    Dim sb As New Text.StringBuilder
                    Dim j As Integer = i + 1
                    While j < s.Length
                        If s(j) = c Then
                            If j + 1 < s.Length AndAlso s(j + 1) = c Then
                                sb.Append(c)
                                j += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        sb.Append(s(j))
                        j += 1
                    End While
                    l.Add(New Tok("S"c, "'" & sb.ToString().Replace("'", "''") & "'"))
                    i = j + 1
                ElseIf c = "#"c Then
                    ' #MM/dd/yyyy HH:mm:ss# is written as ISO text, the form dates are kept in.
                    Dim j As Integer = s.IndexOf("#"c, i + 1)
                    If j < 0 Then j = s.Length
                    Dim d As DateTime = DateTime.Parse(s.Substring(i + 1, j - i - 1).Replace("."c, ":"c), CultureInfo.InvariantCulture)
                    l.Add(New Tok("S"c, "'" & d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"))
                    i = j + 1
                ElseIf c = "["c Then
                    Dim j As Integer = s.IndexOf("]"c, i)
                    If j < 0 Then j = s.Length - 1
                    l.Add(New Tok("I"c, s.Substring(i, j - i + 1)))
                    i = j + 1
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < s.Length AndAlso Char.IsDigit(s(i + 1)) AndAlso (l.Count = 0 OrElse l(l.Count - 1).Kind <> "I"c)) Then
                    Dim j As Integer = i
                    While j < s.Length AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c)
                        j += 1
                    End While
                    If j < s.Length AndAlso (s(j) = "e"c OrElse s(j) = "E"c) AndAlso j + 1 < s.Length AndAlso (Char.IsDigit(s(j + 1)) OrElse ((s(j + 1) = "-"c OrElse s(j + 1) = "+"c) AndAlso j + 2 < s.Length AndAlso Char.IsDigit(s(j + 2)))) Then
                        j += 2
                        While j < s.Length AndAlso Char.IsDigit(s(j))
                            j += 1
                        End While
                    End If
                    l.Add(New Tok("N"c, s.Substring(i, j - i)))
                    i = j
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim j As Integer = i
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                        j += 1
                    End While
                    l.Add(New Tok("I"c, s.Substring(i, j - i)))
                    i = j
                ElseIf c = "?"c Then
                    l.Add(New Tok("P"c, "?"))
                    i += 1
                Else
                    Dim s2 As String = If(i + 1 < s.Length, s.Substring(i, 2), "")
                    If s2 = "<>" OrElse s2 = "<=" OrElse s2 = ">=" OrElse s2 = "!=" OrElse s2 = "||" Then
                        l.Add(New Tok("O"c, s2))
                        i += 2
                    Else
                        l.Add(New Tok("O"c, c.ToString()))
                        i += 1
                    End If
                End If
            End While
            Return l
        End Function

        ''' <summary>
        ''' Nests each (...) into one "G" token.
        ''' </summary>
        Function Raggruppa(ByVal l As List(Of Tok), ByRef i As Integer) As List(Of Tok)
            Dim r As New List(Of Tok)
            While i < l.Count
                Dim t As Tok = l(i)
                i += 1
                If t.Kind = "O"c AndAlso t.Text = "(" Then
                    Dim g As New Tok("G"c, "")
                    g.Items = Raggruppa(l, i)
                    r.Add(g)
                ElseIf t.Kind = "O"c AndAlso t.Text = ")" Then
                    Return r
                Else
                    r.Add(t)
                End If
            End While
            Return r
        End Function

        Function Scrivi(ByVal l As List(Of Tok)) As String
            Dim sb As New Text.StringBuilder
            Dim prec As Tok = Nothing
            For Each t As Tok In l
                If prec IsNot Nothing AndAlso Not (t.Kind = "O"c AndAlso (t.Text = "." OrElse t.Text = ",")) AndAlso Not (prec.Kind = "O"c AndAlso prec.Text = ".") Then sb.Append(" ")
                If t.Kind = "G"c Then
                    sb.Append("(").Append(Scrivi(t.Items)).Append(")")
                Else
                    sb.Append(t.Text)
                End If
                prec = t
            Next
            Return sb.ToString()
        End Function

        ' ---------------------------------------------------------------- DML

        ''' <summary>
        ''' Translates one nesting level (and, recursively, the groups in it).
        ''' </summary>
        Sub Livello(ByVal l As List(Of Tok), ByVal conn As OleDbConnection)
            Dim i As Integer = 0
            While i < l.Count
                Dim t As Tok = l(i)
                Dim bFunzione As Boolean = t.Kind = "I"c AndAlso Not t.Text.StartsWith("[") AndAlso i + 1 < l.Count AndAlso l(i + 1).Kind = "G"c AndAlso Not (i > 0 AndAlso l(i - 1).Kind = "O"c AndAlso l(i - 1).Text = ".")
                If bFunzione Then
                    Select Case t.Text.ToUpperInvariant()
                        Case "LEFT" : t.Text = "JETLEFT"
                        Case "RIGHT" : t.Text = "JETRIGHT"
                        Case "MID" : t.Text = "substr"
                        Case "CSTR" : t.Text = "JETCSTR"
                        Case "CLNG" : t.Text = "JETCLNG"
                        Case "CDATE" : t.Text = "JETCDATE"
                        Case "UCASE" : t.Text = "upper"
                        Case "LCASE" : t.Text = "lower"
                        Case "LEN" : t.Text = "length"
                    End Select
                ElseIf t.Kind = "I"c AndAlso (t.Es("TRUE") OrElse t.Es("FALSE")) AndAlso Not (i > 0 AndAlso l(i - 1).Kind = "O"c AndAlso l(i - 1).Text = ".") Then
                    ' Jet's True is -1.
                    t.Text = If(t.Es("TRUE"), "-1", "0")
                    t.Kind = "N"c
                ElseIf t.Es("DISTINCTROW") Then
                    Distinctrow(l, i)
                    Continue While
                ElseIf t.Es("TOP") AndAlso i > 0 AndAlso (l(i - 1).Es("SELECT") OrElse l(i - 1).Es("DISTINCT")) AndAlso i + 1 < l.Count AndAlso l(i + 1).Kind = "N"c Then
                    ' SELECT TOP n ... -> SELECT ... LIMIT n, at the end of this level.
                    Dim sN As String = l(i + 1).Text
                    ' Jet's TOP n after an ORDER BY also returns every row tied with the nth one.
                    ' SQLite's LIMIT n stops at exactly n rows, so ties beyond the nth are cut
                    ' here.
                    l.RemoveRange(i, 2)
                    l.Add(New Tok("I"c, "LIMIT"))
                    l.Add(New Tok("N"c, sN))
                    Continue While
                End If
                If t.Kind = "G"c Then Livello(t.Items, conn)
                i += 1
            End While
            Operatori(l, conn)
            Ordinamenti(l)
            ' Text literals compare without regard to case, as Jet compares text.
            i = 0
            While i < l.Count
                ' SQLite's NOCASE folds only the ASCII letters A to Z. Accented letters such as
                ' "È" and "è" still compare as different here, while Jet treats them as equal. The
                ' same applies wherever this module adds COLLATE NOCASE: ORDER BY and GROUP BY
                ' terms, and text columns in CREATE TABLE.
                If l(i).Kind = "S"c AndAlso Not (i + 1 < l.Count AndAlso l(i + 1).Es("COLLATE")) Then
                    l.Insert(i + 1, New Tok("I"c, "COLLATE"))
                    l.Insert(i + 2, New Tok("I"c, "NOCASE"))
                End If
                i += 1
            End While
        End Sub

        ''' <summary>
        ''' SELECT DISTINCTROW drops the repeats that come only from joined tables none of whose
        ''' columns are output: GROUP BY the rowids of the output tables. With columns of every
        ''' table output it changes nothing and is dropped.
        ''' </summary>
        Private Sub Distinctrow(ByVal l As List(Of Tok), ByVal i As Integer)
            l.RemoveAt(i)
            Dim iFrom As Integer = l.FindIndex(i, Function(t) t.Es("FROM"))
            If iFrom < 0 Then Return
            Dim iFine As Integer = l.FindIndex(iFrom, Function(t) t.Es("WHERE") OrElse t.Es("GROUP") OrElse t.Es("ORDER") OrElse t.Es("HAVING") OrElse t.Es("UNION") OrElse t.Es("LIMIT"))
            If iFine < 0 Then iFine = l.Count
            If l.Skip(iFine).Any(Function(t) t.Es("GROUP")) Then Return
            Dim lTabelle As New List(Of String)
            TabelleFrom(l.GetRange(iFrom, iFine - iFrom), lTabelle)
            Dim uscita As New List(Of String)
            For k As Integer = i To iFrom - 1
                If l(k).Kind = "O"c AndAlso l(k).Text = "*" AndAlso Not (k > 0 AndAlso l(k - 1).Text = ".") Then Return
                If l(k).Kind = "I"c AndAlso k + 1 < iFrom AndAlso l(k + 1).Text = "." Then
                    Dim sNome As String = Nome(l(k).Text)
                    If Not uscita.Contains(sNome) Then uscita.Add(sNome)
                End If
            Next
            ' When the select list names no table-qualified column, uscita stays empty and
            ' DISTINCTROW is only removed. In a join, Jet would still drop the repeats that come
            ' from tables none of the output columns belong to, so those repeats stay in the
            ' result here.
            If uscita.Count = 0 OrElse lTabelle.All(Function(t) uscita.Contains(t)) OrElse Not uscita.All(Function(t) lTabelle.Contains(t)) Then Return
            Dim iGruppo As Integer = l.FindIndex(iFrom, Function(t) t.Es("ORDER") OrElse t.Es("HAVING") OrElse t.Es("UNION") OrElse t.Es("LIMIT"))
            If iGruppo < 0 Then iGruppo = l.Count
            Dim g As New List(Of Tok) From {New Tok("I"c, "GROUP"), New Tok("I"c, "BY")}
            For Each sTab As String In uscita
                If g.Count > 2 Then g.Add(New Tok("O"c, ","))
                g.AddRange({New Tok("I"c, sTab), New Tok("O"c, "."), New Tok("I"c, "rowid")})
            Next
            l.InsertRange(iGruppo, g)
        End Sub

        ''' <summary>
        ''' The tables (or their aliases) of a FROM clause, lower case.
        ''' </summary>
        Private Sub TabelleFrom(ByVal l As List(Of Tok), ByVal r As List(Of String))
            For k As Integer = 0 To l.Count - 1
                If l(k).Kind = "G"c Then
                    TabelleFrom(l(k).Items, r)
                ElseIf l(k).Kind = "I"c AndAlso Not Confini.Contains(l(k).Text) AndAlso (k = 0 OrElse l(k - 1).Es("FROM") OrElse l(k - 1).Es("JOIN") OrElse l(k - 1).Text = ",") Then
                    Dim sNome As String = Nome(l(k).Text)
                    If k + 1 < l.Count AndAlso l(k + 1).Es("AS") AndAlso k + 2 < l.Count Then
                        sNome = Nome(l(k + 2).Text)
                    ElseIf k + 1 < l.Count AndAlso l(k + 1).Kind = "I"c AndAlso Not Confini.Contains(l(k + 1).Text) Then
                        sNome = Nome(l(k + 1).Text)
                    End If
                    r.Add(sNome)
                End If
            Next
        End Sub

        ''' <summary>
        ''' ORDER BY and GROUP BY terms compare text without regard to case.
        ''' </summary>
        Sub Ordinamenti(ByVal l As List(Of Tok))
            Dim i As Integer = 0
            While i < l.Count - 1
                If (l(i).Es("ORDER") OrElse l(i).Es("GROUP")) AndAlso l(i + 1).Es("BY") Then
                    Dim j As Integer = i + 2
                    Dim inizio As Integer = j
                    While True
                        Dim bFine As Boolean = j >= l.Count OrElse l(j).Es("HAVING") OrElse l(j).Es("ORDER") OrElse l(j).Es("LIMIT") OrElse l(j).Es("UNION")
                        If bFine OrElse (l(j).Kind = "O"c AndAlso l(j).Text = ",") Then
                            Dim k As Integer = j
                            If k - 1 >= inizio AndAlso (l(k - 1).Es("ASC") OrElse l(k - 1).Es("DESC")) Then k -= 1
                            If k > inizio AndAlso Not (k - inizio = 1 AndAlso l(inizio).Kind = "N"c) AndAlso Not l(k - 1).Es("NOCASE") AndAlso Not l(k - 1).Es("rowid") Then
                                l.Insert(k, New Tok("I"c, "COLLATE"))
                                l.Insert(k + 1, New Tok("I"c, "NOCASE"))
                                j += 2
                            End If
                            If bFine Then Exit While
                            inizio = j + 1
                        End If
                        j += 1
                    End While
                    i = j
                Else
                    i += 1
                End If
            End While
        End Sub

        Private Function Confine(ByVal t As Tok) As Boolean
            If t.Kind = "I"c Then Return Confini.Contains(t.Text)
            If t.Kind = "O"c Then Return t.Text = "," OrElse t.Text = "=" OrElse t.Text = "<>" OrElse t.Text = "<" OrElse t.Text = ">" OrElse t.Text = "<=" OrElse t.Text = ">=" OrElse t.Text = "!=" OrElse t.Text = ";"
            Return False
        End Function

        ''' <summary>
        ''' Within each expression of the level: a &amp; b becomes JETCAT(a, b), and + joining text
        ''' becomes ||.
        ''' </summary>
        Sub Operatori(ByVal l As List(Of Tok), ByVal conn As OleDbConnection)
            Dim inizio As Integer = 0
            Dim i As Integer = 0
            While i <= l.Count
                If i = l.Count OrElse Confine(l(i)) Then
                    If i > inizio Then
                        Dim seg As List(Of Tok) = l.GetRange(inizio, i - inizio)
                        Dim nuovo As List(Of Tok) = Espressione(seg, conn)
                        If nuovo IsNot seg Then
                            l.RemoveRange(inizio, i - inizio)
                            l.InsertRange(inizio, nuovo)
                            i = inizio + nuovo.Count
                        End If
                    End If
                    inizio = i + 1
                End If
                i += 1
            End While
        End Sub

        Private Function Espressione(ByVal seg As List(Of Tok), ByVal conn As OleDbConnection) As List(Of Tok)
            If seg.Any(Function(t) t.Kind = "O"c AndAlso t.Text = "&") Then
                Dim g As New Tok("G"c, "")
                g.Items = New List(Of Tok)
                Dim parte As New List(Of Tok)
                For Each t As Tok In seg
                    If t.Kind = "O"c AndAlso t.Text = "&" Then
                        g.Items.AddRange(Somma(parte, conn))
                        g.Items.Add(New Tok("O"c, ","))
                        parte = New List(Of Tok)
                    Else
                        parte.Add(t)
                    End If
                Next
                g.Items.AddRange(Somma(parte, conn))
                Return New List(Of Tok) From {New Tok("I"c, "JETCAT"), g}
            End If
            Return Somma(seg, conn)
        End Function

        ''' <summary>
        ''' A chain a + b - c ...: a + whose running left side or right operand is text joins text (||).
        ''' </summary>
        Private Function Somma(ByVal seg As List(Of Tok), ByVal conn As OleDbConnection) As List(Of Tok)
            Dim operandi As New List(Of List(Of Tok))
            Dim segni As New List(Of Tok)
            Dim cur As New List(Of Tok)
            For Each t As Tok In seg
                Dim bBinario As Boolean = t.Kind = "O"c AndAlso (t.Text = "+" OrElse t.Text = "-") AndAlso cur.Count > 0 AndAlso Not (cur(cur.Count - 1).Kind = "O"c AndAlso cur(cur.Count - 1).Text <> ")")
                If bBinario Then
                    operandi.Add(cur)
                    segni.Add(t)
                    cur = New List(Of Tok)
                Else
                    cur.Add(t)
                End If
            Next
            operandi.Add(cur)
            If Not segni.Any(Function(t) t.Text = "+") Then Return seg
            Dim bTesto As Boolean = IsTesto(operandi(0), conn)
            For k As Integer = 0 To segni.Count - 1
                If segni(k).Text = "+" Then
                    If bTesto OrElse IsTesto(operandi(k + 1), conn) Then
                        segni(k).Text = "||"
                        bTesto = True
                    End If
                Else
                    bTesto = False
                End If
            Next
            Return seg
        End Function

        ''' <summary>
        ''' Whether an operand gives text: a literal, a text function, a text column, or (...) of such.
        ''' </summary>
        Private Function IsTesto(ByVal op As List(Of Tok), ByVal conn As OleDbConnection) As Boolean
            If op.Count = 0 Then Return False
            If op.Any(Function(t) t.Kind = "O"c AndAlso (t.Text = "*" OrElse t.Text = "/")) Then Return False
            If op.Any(Function(t) t.Kind = "O"c AndAlso t.Text = "||") Then Return True
            Dim t0 As Tok = op(0)
            Select Case t0.Kind
                Case "S"c
                    Return True
                Case "G"c
                    If op.Count <> 1 Then Return False
                    If t0.Items.Count > 0 AndAlso t0.Items(0).Es("SELECT") Then
                        Dim k As Integer = 1
                        Dim primo As New List(Of Tok)
                        While k < t0.Items.Count AndAlso Not Confine(t0.Items(k))
                            primo.Add(t0.Items(k))
                            k += 1
                        End While
                        Return IsTesto(primo, conn)
                    End If
                    Return IsTesto(t0.Items, conn)
                Case "I"c
                    If op.Count >= 2 AndAlso op(1).Kind = "G"c Then
                        If FunzioniTesto.Contains(t0.Text) Then Return True
                        If t0.Es("IIF") OrElse t0.Es("MAX") OrElse t0.Es("MIN") OrElse t0.Es("IFNULL") OrElse t0.Es("COALESCE") Then
                            Dim args As New List(Of List(Of Tok)) From {New List(Of Tok)}
                            For Each a As Tok In op(1).Items
                                If a.Kind = "O"c AndAlso a.Text = "," Then args.Add(New List(Of Tok)) Else args(args.Count - 1).Add(a)
                            Next
                            Return args.Skip(If(t0.Es("IIF"), 1, 0)).Any(Function(a) IsTesto(a, conn))
                        End If
                        Return False
                    End If
                    Dim sTab As String = ""
                    Dim sCol As String = Nome(t0.Text)
                    If op.Count = 3 AndAlso op(1).Text = "." AndAlso op(2).Kind = "I"c Then
                        sTab = sCol
                        sCol = Nome(op(2).Text)
                    ElseIf op.Count <> 1 Then
                        Return False
                    End If
                    ' Without an open connection, or for a column not found in the schema, the
                    ' operand counts as non-text and + is left as it is. SQLite's + turns text
                    ' into numbers, so two such text columns are added numerically instead of
                    ' joined as Jet would join them.
                    If conn Is Nothing OrElse conn.State <> ConnectionState.Open Then Return False
                    Dim d As Dictionary(Of String, String) = conn.GetSchema()
                    Dim sTipo As String = Nothing
                    If sTab <> "" AndAlso d.TryGetValue(sTab & "." & sCol, sTipo) Then Return JetTypes.Genere(sTipo) = "T"
                    If d.TryGetValue(sCol, sTipo) Then Return JetTypes.Genere(sTipo) = "T"
            End Select
            Return False
        End Function

        Private Function Nome(ByVal s As String) As String
            Return s.Trim("["c, "]"c).ToLowerInvariant()
        End Function

        ''' <summary>
        ''' DELETE * FROM t -> DELETE FROM t; DELETE t.*[, ...] FROM &lt;join&gt; WHERE c -> DELETE FROM t
        ''' WHERE rowid IN (SELECT t.rowid FROM &lt;join&gt; WHERE c).
        ''' </summary>
        Function TraduciDelete(ByVal l As List(Of Tok)) As List(Of Tok)
            Dim iFrom As Integer = l.FindIndex(Function(t) t.Es("FROM"))
            If iFrom < 0 Then Return l
            Dim bersagli As List(Of Tok) = l.GetRange(1, iFrom - 1)
            Dim resto As List(Of Tok) = l.GetRange(iFrom + 1, l.Count - iFrom - 1)
            Dim iWhere As Integer = resto.FindIndex(Function(t) t.Es("WHERE"))
            Dim sorgente As List(Of Tok) = If(iWhere < 0, resto, resto.GetRange(0, iWhere))
            Dim r As New List(Of Tok) From {New Tok("I"c, "DELETE"), New Tok("I"c, "FROM")}
            Dim bSemplice As Boolean = sorgente.Count = 1 AndAlso sorgente(0).Kind = "I"c
            If bersagli.Count = 0 OrElse (bersagli.Count = 1 AndAlso bersagli(0).Text = "*") OrElse bSemplice Then
                r.AddRange(resto)
                Return r
            End If
            Dim sTab As String = bersagli(0).Text
            Dim sub1 As New Tok("G"c, "")
            sub1.Items = New List(Of Tok) From {New Tok("I"c, "SELECT"), New Tok("I"c, sTab), New Tok("O"c, "."), New Tok("I"c, "rowid"), New Tok("I"c, "FROM")}
            sub1.Items.AddRange(resto)
            r.Add(New Tok("I"c, sTab))
            r.Add(New Tok("I"c, "WHERE"))
            r.Add(New Tok("I"c, "rowid"))
            r.Add(New Tok("I"c, "IN"))
            r.Add(sub1)
            Return r
        End Function

        ' ---------------------------------------------------------------- DDL

        Function TraduciDDL(ByVal l As List(Of Tok)) As List(Of Tok)
            If l(0).Es("CREATE") Then
                ' CREATE [UNIQUE] INDEX ... WITH PRIMARY | DISALLOW NULL | IGNORE NULL: SQLite has no WITH options.
                Dim iWith As Integer = l.FindIndex(Function(t) t.Es("WITH"))
                ' Everything from WITH to the end is dropped. An index declared WITH PRIMARY
                ' therefore does not become the table's primary key, and DISALLOW NULL does not
                ' reject Null values the way Jet does.
                If iWith > 0 AndAlso l.Any(Function(t) t.Es("INDEX")) Then l.RemoveRange(iWith, l.Count - iWith)
                Dim iTable As Integer = l.FindIndex(Function(t) t.Es("TABLE"))
                If iTable > 0 AndAlso l(l.Count - 1).Kind = "G"c Then
                    Dim cols As List(Of List(Of Tok)) = Dividi(l(l.Count - 1).Items)
                    Dim bChiave As Boolean = l(l.Count - 1).Items.Any(Function(t) t.Es("PRIMARY"))
                    Dim nuovi As New List(Of Tok)
                    For Each c As List(Of Tok) In cols
                        If nuovi.Count > 0 Then nuovi.Add(New Tok("O"c, ","))
                        nuovi.AddRange(Colonna(c, bChiave))
                    Next
                    l(l.Count - 1).Items = nuovi
                End If
            ElseIf l(0).Es("ALTER") Then
                ' ALTER TABLE t ADD [COLUMN] def
                Dim iAdd As Integer = l.FindIndex(Function(t) t.Es("ADD"))
                If iAdd > 0 Then
                    Dim k As Integer = iAdd + 1
                    If k < l.Count AndAlso l(k).Es("COLUMN") Then k += 1
                    Dim def As List(Of Tok) = Colonna(l.GetRange(k, l.Count - k), True)
                    l.RemoveRange(k, l.Count - k)
                    l.AddRange(def)
                End If
            ElseIf l(0).Es("DROP") AndAlso l.Count > 3 AndAlso l(1).Es("INDEX") AndAlso l(3).Es("ON") Then
                l.RemoveRange(3, l.Count - 3)
            End If
            Return l
        End Function

        Private Function Dividi(ByVal l As List(Of Tok)) As List(Of List(Of Tok))
            Dim r As New List(Of List(Of Tok)) From {New List(Of Tok)}
            For Each t As Tok In l
                If t.Kind = "O"c AndAlso t.Text = "," Then r.Add(New List(Of Tok)) Else r(r.Count - 1).Add(t)
            Next
            Return r
        End Function

        ''' <summary>
        ''' One column definition: COUNTER/AUTOINCREMENT becomes the autonumber SQLite has
        ''' (INTEGER PRIMARY KEY AUTOINCREMENT) unless the table has another key, text columns
        ''' compare without regard to case, and NOT NULL gets a default (SQLite wants one to add
        ''' such a column to a table).
        ''' </summary>
        Private Function Colonna(ByVal c As List(Of Tok), ByVal bChiave As Boolean) As List(Of Tok)
            If c.Count < 2 OrElse c(0).Es("PRIMARY") OrElse c(0).Es("CONSTRAINT") OrElse c(0).Es("UNIQUE") Then Return c
            Dim sTipo As String = c(1).Text
            If JetTypes.IsContatore(sTipo) Then
                ' If the table declares a primary key anywhere, even on this same column, the
                ' COUNTER or AUTOINCREMENT type word is kept as written. SQLite does not fill in
                ' such a column when a row is inserted without it, whereas Jet always numbers an
                ' autonumber column.
                If Not bChiave Then
                    c.RemoveAt(1)
                    c.InsertRange(1, {New Tok("I"c, "INTEGER"), New Tok("I"c, "PRIMARY"), New Tok("I"c, "KEY"), New Tok("I"c, "AUTOINCREMENT")})
                End If
                Return c
            End If
            Dim k As Integer = 2
            If k < c.Count AndAlso c(k).Kind = "G"c Then k += 1
            Dim sGenere As String = JetTypes.Genere(sTipo)
            If sGenere = "T" AndAlso Not c.Any(Function(t) t.Es("COLLATE")) Then
                c.InsertRange(k, {New Tok("I"c, "COLLATE"), New Tok("I"c, "NOCASE")})
            End If
            Dim iNot As Integer = c.FindIndex(Function(t) t.Es("NOT"))
            If iNot > 0 AndAlso iNot + 1 < c.Count AndAlso c(iNot + 1).Es("NULL") AndAlso Not c.Any(Function(t) t.Es("DEFAULT")) Then
                ' Jet rejects an insert that leaves a NOT NULL column out. With this default,
                ' SQLite stores '' for text columns or 0 for other columns instead of failing.
                c.AddRange({New Tok("I"c, "DEFAULT"), New Tok(If(sGenere = "T", "S"c, "N"c), If(sGenere = "T", "''", "0"))})
            End If
            Return c
        End Function
    End Module

End Namespace
