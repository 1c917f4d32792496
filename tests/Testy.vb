' The program's jobs through Form1, each test with its own company database in a temporary folder.
Public Class Testy
    Implements IDisposable

    ''' <summary>
    ''' The exact name of the setting that offers Tak and Nie; it is the Tag that finds its
    ''' drop-down list in the options window.
    ''' </summary>
    Private Const Domyslna As String = "Czy ustawiać nową recepturę jako domyślną <Tak/Nie>"
    ''' <summary>
    ''' A random folder, so each test instance works on its own DEMO.db.
    ''' </summary>
    Private Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private Okno As Form1
    Private Komunikaty As New List(Of String)

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("JK_OPTIMA_BAZY", Folder)
        ' Removes saved settings so each test starts from the defaults; False means no error when
        ' the key is missing.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\JK", False)
        ' Builds the schema and then the goods in insert order, so STOL is ID 1, BLAT 2, NOGA 3
        ' and WKRET 4 (unit kg); MAGAZYN is warehouse 1 and PROD is 2.
        Baza(File.ReadAllText("Dane/Optima.sql") &
             "INSERT INTO Towary (Twr_Kod, Twr_Typ, Twr_Produkt, Twr_JM) VALUES ('STOL', 1, 1, 'szt'), ('BLAT', 1, 0, 'szt'), ('NOGA', 1, 0, 'szt'), ('WKRET', 1, 0, 'kg');" &
             "INSERT INTO Magazyny (Mag_Symbol) VALUES ('MAGAZYN'), ('PROD');")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Okno is set only once a test opens Form1.
        Okno?.Close()
    End Sub

    Private Function Baza(Sql As String) As DataTable
        Dim dt As New DataTable
        ' Opens DEMO.db directly; Fill runs every statement, inserts included, and returns the
        ' rows of any SELECT.
        Using conn As New SqliteConnection("Data Source=" & Path.Combine(Folder, "DEMO.db"))
            Call New SqliteDataAdapter(Sql, conn).Fill(dt)
        End Using
        Return dt
    End Function

    Private Function Wiersze(Sql As String) As String()
        ' Joins each row with ";"; values are formatted in the current culture, so expectations
        ' such as 2,5 assume a comma as the decimal separator.
        Return Baza(Sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join(";", r.ItemArray)).ToArray()
    End Function

    ' Runs Akcja and answers the modal windows it opens, in order, one handler each. A message window is
    ' answered by default: its text goes to Komunikaty.
    Private Sub Odpowiedz(Akcja As Action, ParamArray Odpowiedzi() As Action(Of Form))
        ' The handlers are used up in order, one per dialog.
        Dim kolejka As New Queue(Of Action(Of Form))(Odpowiedzi)
        Dim ostatnie As Form = Nothing
        ' The timer ticks on the UI thread while a modal loop started inside Akcja is running, so
        ' dialogs are answered while Akcja is blocked.
        Dim zegar As New Timer With {.Interval = 100}
        AddHandler zegar.Tick, Sub()
                                   ' Picks the most recently opened visible modal window, which is
                                   ' the topmost dialog.
                                   Dim modalne As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                   ' Remembering the last window keeps one dialog from being
                                   ' answered again on later ticks while it closes.
                                   If modalne Is Nothing OrElse modalne Is ostatnie Then Return
                                   ostatnie = modalne
                                   ' A plain Form is a JK_Komunikat window and is always answered
                                   ' as a message; once the queue is empty, any modal window takes
                                   ' that path.
                                   If kolejka.Count > 0 AndAlso modalne.GetType.Name <> "Form" Then
                                       kolejka.Dequeue()(modalne)
                                   Else
                                       ' The message text is the window's only Label.
                                       Komunikaty.Add(modalne.Controls.OfType(Of Label).First.Text)
                                       Kliknij(modalne, "OK")
                                   End If
                               End Sub
        zegar.Start()
        Akcja()
        ' Disposing stops the ticks; windows opened after Akcja returns are not answered.
        zegar.Dispose()
    End Sub

    Private Shared Sub Kliknij(Okno As Form, Tekst As String)
        Okno.Controls.OfType(Of Button).First(Function(b) b.Text = Tekst).PerformClick()
    End Sub

    Private Shared Function Plik(Nazwa As String) As Action(Of Form)
        Return Sub(dialog)
                   ' Types the full path of the workbook in Dane into the dialog's combo box whose
                   ' text starts with "*", then presses Open.
                   dialog.Controls.OfType(Of ComboBox).First(Function(c) c.Text.StartsWith("*")).Text = Path.GetFullPath("Dane/" & Nazwa)
                   Kliknij(dialog, "Open")
               End Sub
    End Function

    Private Sub Otworz()
        Okno = New Form1
        Okno.Show()
    End Sub

    Private Sub Wczytaj(Nazwa As String)
        Odpowiedz(AddressOf Okno.Button_Wczytaj.PerformClick, Plik(Nazwa))
    End Sub

    Private Function Log() As RichTextBox
        ' The log window's only control is its RichTextBox.
        Return Application.OpenForms.OfType(Of JK_Bibliotekax_4.JK_Form_Status).First.Controls(0)
    End Function

    <Fact>
    Public Sub Start_laczy_sie_z_baza_i_pokazuje_okno()
        Otworz()
        Assert.True(Okno.Tag)
        Assert.Equal("Import Receptur [Demo ver.1.0.0.0]", Okno.Text)
        Assert.True(Okno.SS_Gorny.Visible And Okno.SS_Dolny.Visible)
    End Sub

    <Fact>
    Public Sub Start_ze_zla_baza_mowi_dlaczego_i_daje_poprawic_ustawienia()
        ' No BRAK.db exists, so opening the connection fails, the message is shown and then the
        ' options window opens.
        JK_Bibliotekax_4.Rejestr_Zapisz("Baza", "BRAK", False)
        ' The handler sets the Baza field, found by its Tag, back to DEMO and saves; the retry
        ' connects, so exactly one message has been collected.
        Odpowiedz(Sub() Okno = New Form1, Sub(opcje)
                                               ' Controls(0) is the field panel, the first control
                                               ' the options window adds.
                                               opcje.Controls(0).Controls.Cast(Of Control).First(Function(c) "Baza".Equals(c.Tag)).Text = "DEMO"
                                               Kliknij(opcje, "Zapisz")
                                           End Sub)
        Assert.Contains("Nie można połączyć się z bazą BRAK", Komunikaty.Single)
        Assert.True(Okno.Tag)
    End Sub

    <Fact>
    Public Sub Anulowanie_ustawien_przy_zlej_bazie_nie_pozwala_na_start()
        JK_Bibliotekax_4.Rejestr_Zapisz("Baza", "BRAK", False)
        Dim forma As New JK_Bibliotekax_4.Form_Pusta
        ' Cancel returns non-OK, so Ustal_Connection sets Tag to False and stops after one
        ' message.
        Odpowiedz(Sub() JK_Bibliotekax_4.Ustal_Connection(forma), Sub(opcje) Kliknij(opcje, "Anuluj"))
        Assert.False(forma.Tag)
    End Sub

    <Fact>
    Public Sub Przycisk_pod_kursorem_ma_niebieska_ramke()
        Otworz()
        Dim przycisk As Button = Okno.Button_Eksportuj
        Dim obraz As New Bitmap(przycisk.Width, przycisk.Height)
        For Each zdarzenie As String In {"OnMouseEnter", "OnMouseLeave"}
            ' The protected OnMouseEnter and OnMouseLeave are called through reflection to raise
            ' the events without a real mouse.
            GetType(Control).GetMethod(zdarzenie, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(przycisk, {EventArgs.Empty})
            przycisk.DrawToBitmap(obraz, przycisk.ClientRectangle)
            ' Pixel (1, 20) lies on the frame's left edge, so it should be blue only after
            ' MouseEnter.
            Assert.Equal(zdarzenie = "OnMouseEnter", obraz.GetPixel(1, 20).ToArgb = Color.Blue.ToArgb)
        Next
    End Sub

    <Fact>
    Public Sub Wczytanie_skoroszytu_liczy_receptury_i_pozycje()
        Otworz()
        Wczytaj("Receptury.xlsx")
        Assert.Equal("Rozpocznij import (4 / 5)", Okno.Button_Zapisz.Text)
        Wczytaj("Receptury_Duzo.xlsx")
        Assert.Equal("Rozpocznij import (5 / 5)", Okno.Button_Zapisz.Text)
    End Sub

    <Fact>
    Public Sub Anulowanie_wyboru_pliku_nic_nie_wczytuje()
        Otworz()
        Odpowiedz(AddressOf Okno.Button_Wczytaj.PerformClick, Sub(dialog) Kliknij(dialog, "Cancel"))
        ' Cancelling loads no rows, shows no message and leaves import disabled.
        Assert.Equal(0, Okno._DataTable.Rows.Count)
        Assert.Empty(Komunikaty)
        Assert.False(Okno.Button_Zapisz.Enabled)
    End Sub

    <Fact>
    Public Sub Skoroszyt_bez_arkusza_Receptury_pokazuje_blad()
        Otworz()
        Wczytaj("Bez_Receptur.xlsx")
        ' The missing sheet makes Fill throw, and Obsluga_Bledu_Microsoft_ACE_OLEDB_12_0 shows
        ' this message.
        Assert.Contains("Nie można odczytać pliku XLS", Komunikaty.Single)
        Assert.False(Okno.Button_Zapisz.Enabled)
    End Sub

    <Fact>
    Public Sub Import_dodaje_receptury_ze_skladnikami_i_loguje_braki_na_czerwono()
        Otworz()
        Wczytaj("Receptury.xlsx")
        Okno.Button_Zapisz.PerformClick()
        ' Both recipes belong to good 1, STOL.
        Assert.Equal({"1;R1;STÓŁ ZWYKŁY;szt;1;1", "1;R2;STÓŁ MAŁY;szt;2,5;1"}, Wiersze("SELECT PdR_TwrId, PdR_Kod, PdR_Nazwa, PdR_JM, PdR_Ilosc, PdR_Domyslna FROM ProdReceptury ORDER BY PdR_Kod"))
        ' The LEFT JOIN keeps R2's component without a warehouse, which ends with an empty field;
        ' WKRET's unit is empty.
        Assert.Equal({"R1;BLAT;1;szt;MAGAZYN", "R1;NOGA;4;szt;MAGAZYN", "R1;WKRET;0,5;;MAGAZYN", "R2;NOGA;2,5;szt;"},
                     Wiersze("SELECT PdR_Kod, Twr_Kod, PdS_Ilosc, PdS_Jm, Mag_Symbol FROM ProdSkladniki JOIN ProdReceptury ON PdS_PdRId = PdR_PdRId JOIN Towary ON PdS_TwrId = Twr_TwrId LEFT JOIN Magazyny ON PdS_MagId = Mag_MagId ORDER BY 1, 2"))
        Dim opis As RichTextBox = Log()
        ' Each problem is logged with #C, which Form_Status_Dodaj_Opis colours red; the prefix
        ' stays in the text, so IndexOf finds the whole line.
        For Each brak As String In {"#C          Brak jednostki szt ustawionej na towarze WKRET", "#C          Brak magazynu o symbolu BRAKMAG", "#C          Brak towaru BRAK", "#CBrak towaru (BLAT) lub towar nie jest złożony!"}
            opis.Select(opis.Text.IndexOf(brak), brak.Length)
            Assert.Equal(Color.Red, opis.SelectionColor)
        Next
        Assert.False(Okno.Button_Zapisz.Enabled)
    End Sub

    <Fact>
    Public Sub Ponowny_import_pomija_istniejaca_recepture_a_z_aktualizacja_ja_zmienia()
        Otworz()
        Wczytaj("Receptury.xlsx")
        Okno.Button_Zapisz.PerformClick()
        Wczytaj("Receptury_Zmiana.xlsx")
        Okno.Button_Zapisz.PerformClick()
        ' Without the update box, an existing recipe is logged with #P (blue) and left as it was.
        Assert.Contains("#P     Receptura R1 do towau: STOL już istnieje - pomijam ją.", Log().Text)
        Assert.Equal({"STÓŁ ZWYKŁY;1"}, Wiersze("SELECT PdR_Nazwa, PdR_Ilosc FROM ProdReceptury WHERE PdR_Kod = 'R1'"))

        ' The checkbox is found by name among the form's direct controls.
        CType(Okno.Controls("CheckBox_Aktualizuj_Receptury"), CheckBox).Checked = True
        Wczytaj("Receptury_Zmiana.xlsx")
        Okno.Button_Zapisz.PerformClick()
        ' With the update box, components missing from the new workbook are deleted; the inner
        ' join on Magazyny needs every remaining component to have a warehouse.
        Assert.Contains("#S     Kasowanie zbędnej pozycji receptury WKRET", Log().Text)
        Assert.Equal({"STÓŁ NOWY;2"}, Wiersze("SELECT PdR_Nazwa, PdR_Ilosc FROM ProdReceptury WHERE PdR_Kod = 'R1'"))
        Assert.Equal({"BLAT;2;szt;MAGAZYN", "NOGA;4;szt;PROD"},
                     Wiersze("SELECT Twr_Kod, PdS_Ilosc, PdS_Jm, Mag_Symbol FROM ProdSkladniki JOIN ProdReceptury ON PdS_PdRId = PdR_PdRId JOIN Towary ON PdS_TwrId = Twr_TwrId JOIN Magazyny ON PdS_MagId = Mag_MagId WHERE PdR_Kod = 'R1' ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub Opcje_oferuja_Tak_i_Nie_a_import_bierze_wybor()
        Otworz()
        ' Item 0 of the top strip is Form_Pusta's Opcje button.
        Odpowiedz(AddressOf Okno.SS_Gorny.Items(0).PerformClick, Sub(opcje)
                                                                    Dim lista As ComboBox = opcje.Controls(0).Controls.Cast(Of Control).First(Function(c) Domyslna.Equals(c.Tag))
                                                                    Assert.Equal({"Tak", "Nie"}, lista.Items.Cast(Of String))
                                                                    lista.SelectedItem = "Nie"
                                                                    Kliknij(opcje, "Zapisz")
                                                                End Sub)
        Wczytaj("Receptury.xlsx")
        Okno.Button_Zapisz.PerformClick()
        ' Choosing Nie makes both imported recipes non-default.
        Assert.Equal({"0", "0"}, Wiersze("SELECT PdR_Domyslna FROM ProdReceptury"))
    End Sub

    <Fact>
    Public Sub Import_bez_logowania_do_Optimy_nic_nie_zapisuje()
        JK_Bibliotekax_4.Rejestr_Zapisz("Firma", "BRAK", False)
        Otworz()
        Wczytaj("Receptury.xlsx")
        ' No handlers are passed, so the login message is answered by default.
        Odpowiedz(AddressOf Okno.Button_Zapisz.PerformClick)
        Assert.Contains("Nie można zalogować się do Optimy", Komunikaty.Single)
        Assert.Empty(Wiersze("SELECT * FROM ProdReceptury"))
    End Sub

    <Fact>
    Public Sub Eksport_zapisuje_5_receptur_aktywnych_towarow_do_plikow_CSV()
        ' Good 9 is inactive and owns recipe S; good 1, STOL, owns six recipes R1 to R6;
        ' components point at goods 2 (BLAT) and 3 (NOGA) and warehouse 2 (PROD), one with no
        ' warehouse.
        Baza("INSERT INTO Towary (Twr_TwrId, Twr_Kod, Twr_NieAktywny) VALUES (9, 'A_STARY', 1);" &
             "INSERT INTO ProdReceptury (PdR_PdRId, PdR_TwrId, PdR_Kod, PdR_Nazwa, PdR_JM, PdR_Ilosc, PdR_Domyslna) VALUES (1, 9, 'S', 'Stary', 'szt', 1, 1), (2, 1, 'R1', 'Stół', 'szt', 2.5, 1), (3, 1, 'R2', 'S2', 'szt', 1, 0), (4, 1, 'R3', 'S3', 'szt', 1, 0), (5, 1, 'R4', 'S4', 'szt', 1, 0), (6, 1, 'R5', 'S5', 'szt', 1, 0), (7, 1, 'R6', 'S6', 'szt', 1, 0);" &
             "INSERT INTO ProdSkladniki (PdS_PdRId, PdS_TwrId, PdS_Ilosc, PdS_Jm, PdS_MagId) VALUES (2, 3, 4, 'szt', 2), (2, 2, 1, 'szt', NULL), (1, 3, 1, 'szt', 1);")
        Otworz()
        Odpowiedz(AddressOf Okno.Button_Eksportuj.PerformClick, Sub(dialog)
                                                                  ' The dialog object is read from the modal window's
                                                                  ' private field owner, and its SelectedPath is set
                                                                  ' to the test folder before pressing OK.
                                                                  CType(dialog.GetType.GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog), FolderBrowserDialog).SelectedPath = Folder
                                                                  Kliknij(dialog, "OK")
                                                              End Sub)
        ' Single requires exactly one header file; the components file has the same name with
        ' _Elem_.
        Dim naglowki As String = Directory.GetFiles(Folder, "Eksport_Nag_*.csv").Single
        Assert.Equal({"STOL;R1;Stół;szt;2,5;1", "STOL;R2;S2;szt;1;0", "STOL;R3;S3;szt;1;0", "STOL;R4;S4;szt;1;0", "STOL;R5;S5;szt;1;0"}, File.ReadAllLines(naglowki))
        Assert.Equal({"STOL;NOGA;4;szt;PROD"}, File.ReadAllLines(naglowki.Replace("_Nag_", "_Elem_")))
        ' The closing message names the file written.
        Assert.Contains(Path.GetFileName(naglowki), Komunikaty.Single)
    End Sub

End Class
