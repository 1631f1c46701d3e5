' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): the .NET types Jet gives for its column types, and the values converted to them.
Imports System.Globalization

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Maps Jet type names to .NET types, ignoring case and any size in parentheses, and sorts them
    ''' as text, number or date. It infers an expression column's type from the values that column
    ''' holds. It also converts a value to a target type and wraps any failure in an
    ''' InvalidCastException. Converti reads numbers in strings with the invariant culture first and
    ''' falls back to the current culture.
    ''' </summary>
    Friend Module JetTypes

        ''' <summary>
        ''' The type Jet returns for a declared (Jet) type name; Nothing for an expression column.
        ''' </summary>
        Function TipoDichiarato(ByVal sTipo As String) As Type
            Dim s As String = sTipo.ToUpperInvariant()
            Dim i As Integer = s.IndexOf("("c)
            If i >= 0 Then s = s.Substring(0, i)
            Select Case s.Trim()
                Case "COUNTER", "AUTOINCREMENT", "IDENTITY", "LONG", "INTEGER", "INT", "INTEGER4", "INT4", "LONG INTEGER"
                    Return GetType(Integer)
                Case "SHORT", "SMALLINT", "INTEGER2", "INT2"
                    Return GetType(Short)
                Case "BYTE", "TINYINT", "INTEGER1"
                    Return GetType(Byte)
                Case "DOUBLE", "FLOAT", "FLOAT8", "REAL", "NUMBER", "NUMERIC"
                    Return GetType(Double)
                Case "SINGLE", "FLOAT4", "IEEESINGLE"
                    Return GetType(Single)
                Case "CURRENCY", "MONEY", "DECIMAL"
                    Return GetType(Decimal)
                Case "YESNO", "BIT", "BOOLEAN", "LOGICAL", "LOGICAL1", "YES/NO"
                    Return GetType(Boolean)
                Case "DATETIME", "DATE", "TIME", "TIMESTAMP"
                    Return GetType(DateTime)
                Case "TEXT", "CHAR", "VARCHAR", "NVARCHAR", "NCHAR", "STRING", "MEMO", "LONGTEXT", "LONGCHAR", "NOTE", "NTEXT", "ALPHANUMERIC", "CHARACTER"
                    Return GetType(String)
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' "T" text, "N" number or Yes/No, "D" date, "" not known.
        ''' </summary>
        Function Genere(ByVal sTipo As String) As String
            Dim t As Type = TipoDichiarato(sTipo)
            If t Is Nothing Then Return ""
            If t Is GetType(String) Then Return "T"
            If t Is GetType(DateTime) Then Return "D"
            Return "N"
        End Function

        Function IsContatore(ByVal sTipo As String) As Boolean
            Dim s As String = (sTipo & "").ToUpperInvariant()
            Return s = "COUNTER" OrElse s = "AUTOINCREMENT" OrElse s = "IDENTITY"
        End Function

        ''' <summary>
        ''' The type of an expression column, from its values: whole numbers give Integer (Long when
        ''' they do not fit), any fraction Double, text String.
        ''' </summary>
        Function TipoDaiValori(ByVal lRighe As List(Of Object()), ByVal i As Integer) As Type
            Dim bInt, bLong, bDouble, bText As Boolean
            Dim tAltro As Type = Nothing
            For Each v As Object() In lRighe
                Dim o As Object = v(i)
                If TypeOf o Is DBNull Then Continue For
                If TypeOf o Is Long OrElse TypeOf o Is Integer Then
                    Dim l As Long = CLng(o)
                    If l > Integer.MaxValue OrElse l < Integer.MinValue Then bLong = True Else bInt = True
                ElseIf TypeOf o Is Double OrElse TypeOf o Is Single OrElse TypeOf o Is Decimal Then
                    bDouble = True
                ElseIf TypeOf o Is String Then
                    bText = True
                Else
                    tAltro = o.GetType()
                End If
            Next
            If bText Then Return GetType(String)
            If tAltro IsNot Nothing AndAlso Not (bInt Or bLong Or bDouble) Then Return tAltro
            If bDouble Then Return GetType(Double)
            If bLong Then Return GetType(Long)
            If bInt Then Return GetType(Integer)
            Return GetType(Object)
        End Function

        Function Converti(ByVal v As Object, ByVal t As Type) As Object
            If TypeOf v Is DBNull OrElse t Is GetType(Object) OrElse v.GetType() Is t Then Return v
            Try
                If t Is GetType(Boolean) Then
                    If TypeOf v Is String Then
                        Dim d As Double
                        If Double.TryParse(CStr(v), NumberStyles.Any, CultureInfo.InvariantCulture, d) Then Return d <> 0
                        Return Boolean.Parse(CStr(v))
                    End If
                    Return Convert.ToDouble(v) <> 0
                ElseIf t Is GetType(DateTime) Then
                    Return JetFunctions.ParseData(v)
                ElseIf t Is GetType(String) Then
                    Return Convert.ToString(v, CultureInfo.CurrentCulture)
                ElseIf TypeOf v Is String Then
                    Dim d As Double
                    If Not Double.TryParse(CStr(v), NumberStyles.Any, CultureInfo.InvariantCulture, d) Then d = Double.Parse(CStr(v), CultureInfo.CurrentCulture)
                    Return Convert.ChangeType(d, t, CultureInfo.InvariantCulture)
                Else
                    Return Convert.ChangeType(v, t, CultureInfo.InvariantCulture)
                End If
            Catch ex As Exception
                Throw New InvalidCastException("Tipo di dati non corrispondente: '" & v.ToString() & "' in un campo " & t.Name & ".", ex)
            End Try
        End Function
    End Module

End Namespace
