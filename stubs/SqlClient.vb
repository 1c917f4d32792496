' Stand-in for the System.Data.SqlClient members that JK_Bibliotekax_4 calls, compiled into the library: SQL Server
' can't be had here. The company database is the SQLite file <Initial Catalog>.db in the folder named by the
' variable JK_OPTIMA_BAZY, attached under the name CDN. The SQL goes on unchanged but for SELECT TOP n, which
' becomes LIMIT n.

Namespace Global.System.Data.SqlClient

    Public Class SqlConnection

        Private Baza As String
        Friend Polaczenie As SqliteConnection

        Public Sub New(ConnectionString As String)
            Baza = New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}("Initial Catalog")
        End Sub

        Public Sub Open()
            Dim plik As String = Path.Combine(If(Environment.GetEnvironmentVariable("JK_OPTIMA_BAZY"), "."), Baza & ".db")
            If Not File.Exists(plik) Then Throw New Exception("Nie można otworzyć bazy danych " & Baza)
            Polaczenie = New SqliteConnection("Data Source=:memory:")
            Polaczenie.Open()
            Dim cmd As New SqliteCommand("ATTACH DATABASE @plik AS CDN", Polaczenie)
            cmd.Parameters.AddWithValue("@plik", plik)
            cmd.ExecuteNonQuery()
        End Sub

    End Class

    Public Class SqlCommand

        Friend Sql As String
        Friend Polaczenie As SqlConnection

        Public Sub New(Sql As String, Polaczenie As SqlConnection)
            Me.Sql = Regex.Replace(Sql, "^\s*SELECT\s+TOP\s+(\d+)\s+(.*)$", "SELECT $2 LIMIT $1", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Me.Polaczenie = Polaczenie
        End Sub

    End Class

    Public Class SqlDataAdapter

        Private Polecenie As SqlCommand

        Public Sub New(Polecenie As SqlCommand)
            Me.Polecenie = Polecenie
        End Sub

        Public Function Fill(Tabela As DataTable) As Integer
            Return New SqliteDataAdapter(New SqliteCommand(Polecenie.Sql, Polecenie.Polaczenie.Polaczenie)).Fill(Tabela)
        End Function

    End Class

End Namespace
