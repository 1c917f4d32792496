' The connection to the Optima company database and the library's queries.

Public Module Module_JK_Tabele

    Public JK_Polaczenie As SqlClient.SqlConnection

    ' Opens the connection to the company database in the settings and sets the form's Tag to True. When it can't,
    ' the user sees why and may correct the settings; on cancel the Tag is False.
    Public Sub Ustal_Connection(Forma As Form_Pusta, Optional ConnectionList As String = "")
        Do
            Try
                JK_Polaczenie = New SqlClient.SqlConnection("Data Source=" & Rejestr_Odczytaj("Serwer", False) & ";Initial Catalog=" & Rejestr_Odczytaj("Baza", False) & ";Integrated Security=True")
                JK_Polaczenie.Open()
                Forma.Tag = True
                Return
            Catch ex As Exception
                JK_Komunikat(_Tlo.Czerwony, _Ikona.Blad, "Brak połączenia", "Nie można połączyć się z bazą " & Rejestr_Odczytaj("Baza", False) & ".||" & ex.Message)
                If Forma._Form_Opcje.ShowDialog() <> DialogResult.OK Then
                    Forma.Tag = False
                    Return
                End If
            End Try
        Loop
    End Sub

    ' SELECT Pola FROM Tabele, with WHERE and ORDER BY when they are given.
    Public Function Tabela_Select(Pola As String, Tabele As String, Warunek As String, Sortowanie As String) As DataTable
        Dim dt As New DataTable
        Dim sql As String = "SELECT " & Pola & " FROM " & Tabele & If(Warunek.Trim = "", "", " WHERE " & Warunek) & If(Sortowanie.Trim = "", "", " ORDER BY " & Sortowanie)
        Call New SqlClient.SqlDataAdapter(New SqlClient.SqlCommand(sql, JK_Polaczenie)).Fill(dt)
        Return dt
    End Function

End Module

' Login to Optima.
Public Module JK_Module_Optima

    Public JK_OPT_Login As CDNBase.LoginClass
    Public JK_OPT_Sesja As CDNBase.SessionClass

    ' Logs in through the application object with the operator, password and company in the settings, asking for
    ' the modules listed in Moduly (KB Kasa/Bank, HA Handel), and hands the login back. The owner form, silent mode,
    ' login data and its keeping are not passed by this program.
    Public Function JK_CDN_Logowanie_OPT(Moduly As String, Forma As Form, Aplikacja As CDNBase.ApplicationClass, ByRef Login As CDNBase.LoginClass, Cicho As Boolean, Dane_Logowania As Object, Zapamietaj As Boolean) As Boolean
        Try
            Login = Aplikacja.Login(Rejestr_Odczytaj("Operator", False), Rejestr_Odczytaj("Hasło", False), Rejestr_Odczytaj("Firma", False), Moduly)
            Return True
        Catch ex As Exception
            JK_Komunikat(_Tlo.Czerwony, _Ikona.Blad, "Logowanie do Optimy", "Nie można zalogować się do Optimy.||" & ex.Message)
            Return False
        End Try
    End Function

    ' Ends the session and the login.
    Public Sub Wylogowanie()
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
    End Sub

End Module
