' The library's shared state, settings, log and small helpers.

Public Module Module_JK

    Public _Wspolpraca_Z_Optima As Boolean
    ' Check the licence version at the start.
    Public _Sprawdzac_Wersje As Boolean
    Public _Czy_Wersja_Demo As Boolean = True
    Public _Licencja_Wersja As String = "Demo"

    ' The connection, the Optima login (shown when the program works with Optima) and the program's extra parameters.
    Public MyApp_Par As New JK_Parametry From {{"Serwer", "localhost"}, {"Baza", "DEMO"}}
    Public MyApp_Par_Optima As New JK_Parametry From {{"Operator", "ADMIN"}, {"Hasło", ""}, {"Firma", "DEMO"}}
    Public MyApp_Par_Dodatkowe As New JK_Parametry

    Private Okno_Status As JK_Form_Status

    ' Encrypts the text with the key ("" = the library's own), as Base64.
    Public Function JK_Kr(Tekst As String, Szyfruj As Boolean, Klucz As String) As String
        Using aes As Security.Cryptography.Aes = Security.Cryptography.Aes.Create()
            aes.Key = Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(If(Klucz = "", "JK_Bibliotekax_4", Klucz)))
            aes.IV = New Byte(15) {}
            Dim dane As Byte() = Text.Encoding.UTF8.GetBytes(Tekst)
            Return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(dane, 0, dane.Length))
        End Using
    End Function

    ' The text, ending in Znak once.
    Public Function JK_LastChar(Tekst As String, Znak As String) As String
        Return Tekst.TrimEnd(Znak) & Znak
    End Function

    ' The author's markers in the code: nothing for the user.
    Public Sub JK_Stop(Opis As String)
        Debug.WriteLine("JK_Stop: " & Opis)
    End Sub

    Public Sub oo()
    End Sub

    ' Adds a line to the log window. A leading #C (red), #P (blue) or #S (grey) sets its colour and stays in the text.
    Public Sub Form_Status_Dodaj_Opis(Opis As String)
        Dim okno As JK_Form_Status = Okno_Statusu()
        okno.Show()
        With okno.Opis
            .SelectionStart = .TextLength
            .SelectionColor = If(Opis.StartsWith("#C"), Color.Red, If(Opis.StartsWith("#P"), Color.Blue, If(Opis.StartsWith("#S"), Color.Gray, Color.Black)))
            .AppendText(Opis & vbNewLine)
            .Refresh()
        End With
    End Sub

    ' For the author, not for the user.
    Public Sub Form_Status_Dodaj_Opis_Debug(Opis As String)
        Debug.WriteLine(Opis)
    End Sub

    ' Marks an operation's start, with a fresh log, and its end.
    Public Sub JK_Powiedz(Start As Boolean)
        If Start Then Okno_Statusu().Opis.Clear()
        Cursor.Current = If(Start, Cursors.WaitCursor, Cursors.Default)
        Form_Status_Dodaj_Opis("#S" & If(Start, "Początek: ", "Koniec: ") & Now)
    End Sub

    ' The log window, made anew when the user has closed it.
    Private Function Okno_Statusu() As JK_Form_Status
        If Okno_Status Is Nothing OrElse Okno_Status.IsDisposed Then Okno_Status = New JK_Form_Status
        Return Okno_Status
    End Function

    Public Sub Obsluga_Bledu_Microsoft_ACE_OLEDB_12_0(Komunikat As String)
        JK_Komunikat(_Tlo.Czerwony, _Ikona.Blad, "Błąd odczytu pliku", "Nie można odczytać pliku XLS.||" & Komunikat)
    End Sub

End Module

Public Class JK_Parametr
    Public Nazwa, Domyslna, Opis As String
    Public Tablica As String()
End Class

Public Class JK_Parametry
    Inherits List(Of JK_Parametr)

    ' Tablica_Dodatkowe: the values the settings window offers.
    Public Sub AddNew(Nazwa As String, Domyslna As String, Opis As String, Optional Tablica_Dodatkowe As String() = Nothing)
        Add(New JK_Parametr With {.Nazwa = Nazwa, .Domyslna = Domyslna, .Opis = Opis, .Tablica = Tablica_Dodatkowe})
    End Sub

    Public Overloads Sub Add(Nazwa As String, Domyslna As String)
        AddNew(Nazwa, Domyslna, "")
    End Sub

End Class

' Settings kept for the user, under the program's own key.
Public Module JK_Rejestry

    Private Function Klucz() As String
        Return "Software\JK\" & Application.ProductName
    End Function

    Public Sub Rejestr_Zapisz(Nazwa As String, Wartosc As String, Globalny As Boolean)
        ' Closing the key writes it at once; Mono keeps it in memory until then.
        Using wpis As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Klucz())
            wpis.SetValue(Nazwa, Wartosc)
        End Using
    End Sub

    ' A setting never saved reads back as the default it was registered with.
    Public Function Rejestr_Odczytaj(Nazwa As String, Globalny As Boolean) As String
        Dim parametr As JK_Parametr = MyApp_Par.Concat(MyApp_Par_Optima).Concat(MyApp_Par_Dodatkowe).FirstOrDefault(Function(p) p.Nazwa = Nazwa)
        Return If(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\" & Klucz(), Nazwa, Nothing), parametr?.Domyslna)
    End Function

End Module
