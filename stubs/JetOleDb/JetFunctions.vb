' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): the Jet/VBA functions of the program's SQL as SQLite functions.
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Module JetFunctions
        Private bRegistrate As Boolean

        ''' <summary>
        ''' Registers the functions for every SQLite connection opened from now on.
        ''' </summary>
        Sub Registra()
            If bRegistrate Then Return
            For Each t As Type In {GetType(JetCat), GetType(JetLeft), GetType(JetRight), GetType(JetCStr), GetType(JetCLng), GetType(JetCDate)}
                SqliteFunction.RegisterFunction(t)
            Next
            bRegistrate = True
        End Sub

        ''' <summary>
        ''' A date from a DateTime, from ISO text (as SQLite stores it) or from Italian dd/MM/yyyy text.
        ''' </summary>
        Function ParseData(ByVal v As Object) As DateTime
            If TypeOf v Is DateTime Then Return CType(v, DateTime)
            Dim s As String = Convert.ToString(v, CultureInfo.InvariantCulture).Trim()
            Dim d As DateTime
            If DateTime.TryParseExact(s, {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-dd"}, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return DateTime.Parse(s, New CultureInfo("it-IT"))
        End Function

        ''' <summary>
        ''' Jet "&amp;": joins the operands as text, a Null one counting as ''; Null only when all are Null.
        ''' </summary>
        <SqliteFunction(Name:="JETCAT", Arguments:=-1, FuncType:=FunctionType.Scalar)>
        Public Class JetCat
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                Dim sb As New Text.StringBuilder
                Dim bValore As Boolean
                For Each a As Object In args
                    If a IsNot Nothing AndAlso Not TypeOf a Is DBNull Then
                        sb.Append(Testo(a))
                        bValore = True
                    End If
                Next
                If Not bValore Then Return DBNull.Value
                Return sb.ToString()
            End Function
        End Class

        <SqliteFunction(Name:="JETLEFT", Arguments:=2, FuncType:=FunctionType.Scalar)>
        Public Class JetLeft
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If TypeOf args(0) Is DBNull Then Return DBNull.Value
                Return Microsoft.VisualBasic.Left(Testo(args(0)), CInt(args(1)))
            End Function
        End Class

        <SqliteFunction(Name:="JETRIGHT", Arguments:=2, FuncType:=FunctionType.Scalar)>
        Public Class JetRight
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If TypeOf args(0) Is DBNull Then Return DBNull.Value
                Return Microsoft.VisualBasic.Right(Testo(args(0)), CInt(args(1)))
            End Function
        End Class

        <SqliteFunction(Name:="JETCSTR", Arguments:=1, FuncType:=FunctionType.Scalar)>
        Public Class JetCStr
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If TypeOf args(0) Is DBNull Then Return DBNull.Value
                Return Testo(args(0))
            End Function
        End Class

        ''' <summary>
        ''' CLng rounds halves to even, as VBA does.
        ''' </summary>
        <SqliteFunction(Name:="JETCLNG", Arguments:=1, FuncType:=FunctionType.Scalar)>
        Public Class JetCLng
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If TypeOf args(0) Is DBNull Then Return DBNull.Value
                Return CLng(args(0))
            End Function
        End Class

        ''' <summary>
        ''' CDate of Italian dd/MM/yyyy text (or of a stored date) as sortable ISO text
        ''' 'yyyy-MM-dd HH:mm:ss', the form #date# literals are written in; Null for Null or ''.
        ''' </summary>
        <SqliteFunction(Name:="JETCDATE", Arguments:=1, FuncType:=FunctionType.Scalar)>
        Public Class JetCDate
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If TypeOf args(0) Is DBNull OrElse Testo(args(0)).Trim() = "" Then Return DBNull.Value
                Return ParseData(args(0)).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            End Function
        End Class

        ''' <summary>
        ''' A value as Jet turns it into text: numbers in the regional format, as VB's CStr.
        ''' </summary>
        Function Testo(ByVal a As Object) As String
            If TypeOf a Is Byte() Then Return Text.Encoding.UTF8.GetString(CType(a, Byte()))
            Return CStr(a)
        End Function
    End Module

End Namespace
