' Stand-in for the Microsoft.ACE.OLEDB.12.0 provider, a Windows driver (Mono's System.Data.OleDb is not
' implemented): the System.Data.OleDb members that Form1 calls, compiled into the program. It reads the .xlsx or
' .xls file of the Data Source through ExcelDataReader; SELECT [TOP n] * FROM [Sheet$] gives that sheet's rows,
' the first row naming the columns (HDR=YES) and every value as text (IMEX=1).

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection

        Private Plik As String
        Friend Arkusze As New Dictionary(Of String, List(Of Object()))(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ConnectionString As String)
            Plik = New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}("Data Source")
        End Sub

        ' Reads every sheet of the workbook; a file that can't be read throws.
        Public Sub Open()
            Using strumien As FileStream = File.OpenRead(Plik), czytnik As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateReader(strumien)
                Do
                    Dim wiersze As New List(Of Object())
                    While czytnik.Read()
                        wiersze.Add(Enumerable.Range(0, czytnik.FieldCount).Select(Function(i) czytnik.GetValue(i)).ToArray())
                    End While
                    Arkusze(czytnik.Name) = wiersze
                Loop While czytnik.NextResult()
            End Using
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose()
        End Sub

    End Class

    Public Class OleDbCommand

        Friend Sql As String
        Friend Polaczenie As OleDbConnection

        Public Sub New(Sql As String, Polaczenie As OleDbConnection)
            Me.Sql = Sql
            Me.Polaczenie = Polaczenie
        End Sub

        Public Sub Dispose()
        End Sub

    End Class

    Public Class OleDbDataAdapter

        Private Polecenie As OleDbCommand

        Public Sub New(Polecenie As OleDbCommand)
            Me.Polecenie = Polecenie
        End Sub

        ' A sheet that isn't there throws.
        Public Function Fill(Tabela As DataTable) As Integer
            Dim m As Match = Regex.Match(Polecenie.Sql, "^\s*SELECT\s+(TOP\s+(\d+)\s+)?\*\s+FROM\s+\[(.+)\$\]\s*$", RegexOptions.IgnoreCase)
            Dim wiersze As List(Of Object()) = Nothing
            If Not m.Success OrElse Not Polecenie.Polaczenie.Arkusze.TryGetValue(m.Groups(3).Value, wiersze) Then Throw New Exception("Brak arkusza w zapytaniu: " & Polecenie.Sql)
            For Each naglowek As Object In wiersze(0)
                Tabela.Columns.Add(Convert.ToString(naglowek))
            Next
            For Each w As Object() In wiersze.Skip(1).Take(If(m.Groups(2).Success, CInt(m.Groups(2).Value), Integer.MaxValue))
                Tabela.Rows.Add(w.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)).ToArray())
            Next
            Return Tabela.Rows.Count
        End Function

        Public Sub Dispose()
        End Sub

    End Class

End Namespace
