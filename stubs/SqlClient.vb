' Stand-in for the System.Data.SqlClient members that JK_Bibliotekax_4 calls, compiled into the library: SQL Server
' can't be had here. The database of the Initial Catalog is the stand-ins' company database (see Baza_Firmy.vb).
' The SQL goes on unchanged but for SELECT TOP n, which becomes LIMIT n.

Namespace Global.System.Data.SqlClient

    Public Class SqlConnection

        Private Baza As String
        Friend Polaczenie As SqliteConnection

        Public Sub New(ConnectionString As String)
            Baza = New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}("Initial Catalog")
        End Sub

        Public Sub Open()
            Dim plik As String = Plik_Firmy(Baza)
            If Not File.Exists(plik) Then Throw New Exception("Nie można otworzyć bazy danych " & Baza)
            Polaczenie = Polacz_Z_Firma(plik)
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
