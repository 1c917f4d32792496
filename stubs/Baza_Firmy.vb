' The company database of the stand-ins in stubs/: the SQLite file <name>.db in the folder named by the variable
' JK_OPTIMA_BAZY, attached under the name CDN. Compiled into the Optima stand-in and into the library.

Namespace Global

    Friend Module Baza_Firmy

        Public Function Plik_Firmy(Nazwa As String) As String
            Return Path.Combine(If(Environment.GetEnvironmentVariable("JK_OPTIMA_BAZY"), "."), Nazwa & ".db")
        End Function

        Public Function Polacz_Z_Firma(Plik As String) As SqliteConnection
            Dim conn As New SqliteConnection("Data Source=:memory:")
            conn.Open()
            Dim cmd As New SqliteCommand("ATTACH DATABASE @plik AS CDN", conn)
            cmd.Parameters.AddWithValue("@plik", Plik)
            cmd.ExecuteNonQuery()
            Return conn
        End Function

    End Module

End Namespace
