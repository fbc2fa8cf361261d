' Stands in for the COM data objects (ADODB), working over SQLite: rewrites the few pieces of Jet SQL
' that the program sends and SQLite lacks. Text inside quotes is left alone.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Friend Module JetSql
    Private ReadOnly TopPattern As New Regex("\GSelect\s+Top\s+(\d+)\s+", RegexOptions.IgnoreCase)
    Private ReadOnly LenPattern As New Regex("\GLen(?=\s*\()", RegexOptions.IgnoreCase)
    Private ReadOnly DatePattern As New Regex("\G#(\d{1,2}-[A-Za-z]{3}-\d{4})#")

    ''' <summary>
    ''' Select Top N ... becomes Select ... LIMIT N, the LIMIT put at the end of that select (before
    ''' the closing parenthesis of a subquery); #05-Mar-2024# becomes '2024-03-05'; Len( becomes
    ''' Length(.
    ''' </summary>
    Friend Function ToSqlite(ByVal Sql As String) As String
        Dim Out As New StringBuilder
        ' The LIMIT owed by each open parenthesis, the statement itself first.
        Dim Limits As New List(Of String) From {""}
        Dim I As Integer = 0
        Do While I < Sql.Length
            Dim C As Char = Sql(I)
            If C = "'"c OrElse C = """"c Then
                ' A doubled quote just reads as two literals side by side, which are copied alike.
                Dim Close As Integer = Sql.IndexOf(C, I + 1)
                If Close < 0 Then Close = Sql.Length - 1
                Out.Append(Sql, I, Close - I + 1)
                I = Close + 1
                Continue Do
            End If
            Dim M As Match = Nothing
            If I = 0 OrElse Not (Char.IsLetterOrDigit(Sql(I - 1)) OrElse Sql(I - 1) = "_"c) Then
                M = TopPattern.Match(Sql, I)
                If M.Success Then
                    Limits(Limits.Count - 1) = " LIMIT " & M.Groups(1).Value
                    Out.Append("Select ")
                    I += M.Length
                    Continue Do
                End If
                M = LenPattern.Match(Sql, I)
                If M.Success Then
                    Out.Append("Length")
                    I += M.Length
                    Continue Do
                End If
            End If
            M = DatePattern.Match(Sql, I)
            Dim D As Date
            If M.Success AndAlso Date.TryParseExact(M.Groups(1).Value, "d-MMM-yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, D) Then
                Out.Append("'" & D.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'")
                I += M.Length
                Continue Do
            End If
            If C = "("c Then
                Limits.Add("")
            ElseIf C = ")"c AndAlso Limits.Count > 1 Then
                Out.Append(Limits(Limits.Count - 1))
                Limits.RemoveAt(Limits.Count - 1)
            End If
            Out.Append(C)
            I += 1
        Loop
        Out.Append(Limits(0))
        Return Out.ToString()
    End Function
End Module
