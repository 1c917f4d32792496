' Imports recipes for composite products into Optima from an Excel workbook, and exports existing
' recipes to CSV files. Wczytaj_XLS reads the "Receptury" sheet into _DataTable (one row per
' recipe header) and the "Pozycje" sheet into _DataTable2 (component rows), then enables the
' import button. Zapisz_XLS logs in to Optima and calls Dodaj_Twr_Recepture, which creates or
' updates each recipe and its components. The components are matched to their header through the
' "Kod receptury" column. Both the read and the export take at most five header rows when the demo
' flag is set. Eksportuj_Receptury works on its own: it queries the recipe and component tables
' and writes two semicolon-separated files.
Imports System.Data.OleDb
Imports JK_Bibliotekax_4.module_jk_progres
Imports System.IO
Imports JK_Bibliotekax_4



Public Class Form1

    Public GenerujDokumenty_BLAD As Boolean = False
    Public Form_Status As New JK_Form_Status()
    Public JK_Progres As New JK_Progress
    ''' <summary>
    ''' Starts True and is replaced in Form1_Load by _Czy_Wersja_Demo. While True, each sheet read
    ''' and the export's header query are limited with TOP 5.
    ''' </summary>
    Public demo As Boolean = True

    ''' <summary>
    ''' Filled by Wczytaj_XLS from the Receptury sheet, one row per recipe. Columns are addressed by
    ''' header text such as "Kod towaru złożonego" and "Kod receptury".
    ''' </summary>
    Public _DataTable As New DataTable
    ''' <summary>
    ''' Filled by Wczytaj_XLS from the Pozycje sheet. Each row is one component, and its "Kod
    ''' receptury" column links it to a row of _DataTable.
    ''' </summary>
    Public _DataTable2 As New DataTable

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Dodaj_Handler_MouseEnter_Leave(Me)

        ' Registers the Tak/Nie setting with default "Tak". Dodaj_Twr_Recepture reads it back
        ' under the same caption text to decide the Domyslna flag of imported recipes.
        MyApp_Par_Dodatkowe.AddNew("Czy ustawiać nową recepturę jako domyślną <Tak/Nie>", "Tak", "", Tablica_Dodatkowe:={"Tak", "Nie"})

        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = True
        JK_Bibliotekax_4.Module_JK_Tabele.Ustal_Connection(Me, ConnectionList:="KB;KP")
        ' Ustal_Connection leaves its outcome in Tag. When Tag is False, End ends the whole
        ' process before the form is ever shown.
        If Me.Tag = False Then End

    End Sub


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        SS_Dolny.Visible = True
        SS_Gorny.Visible = True

        ' Load runs after the constructor, so the demo limit only takes effect from here on.
        demo = _Czy_Wersja_Demo

        JK_Rejestry.Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)
        Me.Text = "Import Receptur [" & _Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"


        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

#Region "Dodawanie"

    ''' <summary>
    ''' Works through the header rows in order. Each row gets a fresh Optima session, and that
    ''' session is saved only when the row finishes without an unhandled error. A recipe found under
    ''' the same code on the product is updated only when CheckBox_Aktualizuj_Receptury is ticked;
    ''' otherwise it is skipped. A missing recipe is created together with its components. Missing
    ''' components, units or warehouses are logged and skipped, so they do not abort the row.
    ''' </summary>
    Private Sub Dodaj_Twr_Recepture()

        Dim ile_receptur As Integer = _DataTable.Rows.Count
        Dim nr_receptury As Integer = 0
        ' The comparison trims and uppercases the stored value, so " tak " gives 1 and "Nie", or
        ' anything else, gives 0. The value is read once and applies to every recipe in the run.
        Dim ust_domyslna As Integer = IIf(JK_Rejestry.Rejestr_Odczytaj("Czy ustawiać nową recepturę jako domyślną <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK", 1, 0)
        Dim rezultat As Boolean = False
        For Each row As System.Data.DataRow In _DataTable.Rows

            nr_receptury += 1
            ' With 10 header rows, the third pass shows "(3 z 10)".
            TSL_Status.Text = "Status - import receptur (" & nr_receptury & " z " & ile_receptur & ")"


            Try

                rezultat = False
                ' A new session per row keeps one row's changes apart from the next. A row that
                ' fails leaves its session unsaved.
                JK_OPT_Sesja = JK_OPT_Login.CreateSession()

                Try

                    ' Only a product with Twr_Typ = 1 and Twr_Produkt = 1 matches. Single quotes
                    ' are doubled so the code stays inside the filter literal. A failed lookup
                    ' lands in the catch that logs "Brak towaru ... lub towar nie jest złożony"
                    ' and marks the row as not saved.
                    Dim Towar As CDNTwrb1.Towar = JK_OPT_Sesja.CreateObject("CDN.Towary").Item("Twr_Kod = '" & row("Kod towaru złożonego").ToString.Trim.ToUpper.Replace("'", "''") & "' and Twr_Typ = 1 and Twr_Produkt = 1 ")
                    Form_Status_Dodaj_Opis("Dodaję recepturę do towau: " & Towar.Kod & " - " & Towar.Nazwa)
                    Dim RecepturyColl As CDNBase.ClientCollectionClass = Towar.RecepturyColl
                    Dim NowaReceptura As New CDNTwrb1.RecepturaClass

                    JK_Stop("kasować ustawienie domyślna dla pozostałych receptur")
                    JK_Stop("sprawdzić komunikat:  Brak jednostki kg ustawionej na towarze WR 1")

                    Dim NowaRecepturaBool As Boolean = False
                    Try
                        ' The lookup throwing is taken to mean the product has no recipe with this
                        ' code. The catch then adds a new recipe and sets NowaRecepturaBool, which
                        ' selects the create branch below.
                        NowaReceptura = RecepturyColl.Item("PdR_Kod = '" & row("Kod receptury").ToString.Trim.ToUpper.Replace("'", "''") & "'")

                    Catch ex As Exception

                        NowaReceptura = RecepturyColl.AddNew
                        ' Dots are turned into commas before assignment, so a sheet value of "2.5"
                        ' is assigned as "2,5". The same conversion is applied to every quantity
                        ' in this method.
                        NowaReceptura.Ilosc = row("Ilość").ToString.Trim.ToUpper.Replace(".", ",")
                        NowaReceptura.Kod = row("Kod receptury").ToString.Trim.ToUpper
                        NowaReceptura.Nazwa = row("Nazwa receptury").ToString.Trim.ToUpper
                        NowaReceptura.JM = row("JM").ToString.Trim
                        NowaReceptura.Domyslna = ust_domyslna

                        NowaRecepturaBool = True
                    End Try
                    ' Update mode rewrites the header fields and then brings the component list
                    ' into line with the sheet: matching components are updated, new ones added,
                    ' and ones not listed are deleted.
                    If NowaRecepturaBool = False Then
                        If CheckBox_Aktualizuj_Receptury.Checked = True Then
                            Form_Status_Dodaj_Opis("     Aktualizuję recepturę " & row("Kod receptury").ToString.Trim.ToUpper & " do towau: " & Towar.Kod)

                            NowaReceptura.Kod = row("Kod receptury").ToString.Trim.ToUpper
                            NowaReceptura.Ilosc = row("Ilość").ToString.Trim.ToUpper.Replace(".", ",")
                            NowaReceptura.Nazwa = row("Nazwa receptury").ToString.Trim.ToUpper
                            NowaReceptura.JM = row("JM").ToString.Trim
                            NowaReceptura.Domyslna = ust_domyslna

                            Dim selected_row() As DataRow
                            ' Component rows are taken from _DataTable2 by recipe code, with
                            ' quotes doubled for the Select expression. A code with no component
                            ' rows leaves TwrList empty, so the cleanup loop below deletes every
                            ' existing component.
                            selected_row = _DataTable2.Select("[Kod receptury] = '" & row("Kod receptury").ToString.Trim.ToUpper.Replace("'", "''") & "'")


                            ' Collects the product IDs that the sheet lists for this recipe. The
                            ' cleanup loop uses it as the set of components to keep.
                            Dim TwrList As New List(Of Integer)
                            For Each row_skladnik As System.Data.DataRow In selected_row

                                Try
                                    Form_Status_Dodaj_Opis("          Aktualizuję towar " & row_skladnik("Kod Towaru prostego").ToString.Trim.ToUpper)
                                    ' Components are looked up by code alone, without the type
                                    ' filter used for the composite product.
                                    Dim Towar_skladnik As CDNTwrb1.Towar = JK_OPT_Sesja.CreateObject("CDN.Towary").Item("Twr_Kod = '" & row_skladnik("Kod Towaru prostego").ToString.Trim.ToUpper.Replace("'", "''") & "'")

                                    Dim NowySkladnik As CDNTwrb1.ISkladnikReceptury
                                    Try
                                        ' An existing component is matched by product ID. When
                                        ' there is none, Item throws and the catch adds the
                                        ' component instead.
                                        NowySkladnik = NowaReceptura.Skladniki.Item(" PdS_TwrId = " & Towar_skladnik.ID & " ")
                                        NowySkladnik.IloscJM = row_skladnik("Ilość").ToString.Trim.ToUpper.Replace(".", ",")
                                        Try
                                            ' A unit the component product does not have makes the
                                            ' assignment throw. The failure is logged and the
                                            ' component keeps its quantity.
                                            NowySkladnik.JM = row_skladnik("JM").ToString.Trim
                                        Catch ex As Exception
                                            Form_Status_Dodaj_Opis_Debug("Brak jednostki " & row_skladnik("JM").ToString.Trim & " ustawionej na towarze " & row_skladnik("Kod Towaru prostego").ToString.Trim.ToUpper & " => " & ex.Message)
                                            Form_Status_Dodaj_Opis("#C          Brak jednostki " & row_skladnik("JM").ToString.Trim & " ustawionej na towarze " & row_skladnik("Kod Towaru prostego").ToString.Trim.ToUpper)
                                        End Try
                                        Form_Status_Dodaj_Opis_Debug("#S          ustawiono: IlośćJM = " & NowySkladnik.IloscJM)
                                    Catch ex As Exception

                                        NowySkladnik = NowaReceptura.Skladniki.AddNew
                                        NowySkladnik.TwrID = Towar_skladnik.ID
                                        NowySkladnik.IloscJM = row_skladnik("Ilość").ToString.Trim.ToUpper.Replace(".", ",")
                                        Try
                                            NowySkladnik.JM = row_skladnik("JM").ToString.Trim
                                        Catch ex2 As Exception
                                            Form_Status_Dodaj_Opis_Debug("Brak jednostki " & row_skladnik("JM").ToString.Trim & " ustawionej na towarze " & row_skladnik("Kod Towaru prostego").ToString.Trim.ToUpper & " => " & ex2.Message)
                                            Form_Status_Dodaj_Opis("#C          Brak jednostki " & row_skladnik("JM").ToString.Trim & " ustawionej na towarze " & row_skladnik("Kod Towaru prostego").ToString.Trim.ToUpper)
                                        End Try
                                        Form_Status_Dodaj_Opis_Debug("#S          ustawiono: TwrID = " & NowySkladnik.TwrID & " , IlośćJM = " & NowySkladnik.IloscJM & " , JM = " & NowySkladnik.JM)

                                    End Try
                                    ' The ID is recorded only after a successful product lookup. A
                                    ' component whose product is missing is therefore not
                                    ' protected from deletion in the cleanup loop.
                                    If Not TwrList.Contains(Towar_skladnik.ID) Then
                                        TwrList.Add(Towar_skladnik.ID)
                                    End If

                                    Try
                                        ' A missing warehouse symbol is logged, and the component
                                        ' stays without this assignment.
                                        NowySkladnik.Magazyn = JK_OPT_Sesja.CreateObject("CDN.Magazyny").Item("Mag_Symbol = '" & row_skladnik("Magazyn").ToString.Trim.ToUpper.Replace("'", "''") & "'")
                                    Catch ex As Exception
                                        Form_Status_Dodaj_Opis_Debug("Brak magazynu o symbolu " & row_skladnik("Magazyn").ToString.Trim.ToUpper & " => " & ex.Message)
                                        Form_Status_Dodaj_Opis("#C          Brak magazynu o symbolu " & row_skladnik("Magazyn").ToString.Trim.ToUpper)
                                    End Try

                                Catch ex As Exception

                                    ' A missing component product skips only that component, and
                                    ' the loop goes on with the next row.
                                    Form_Status_Dodaj_Opis_Debug("Brak towaru " & row_skladnik("Kod Towaru prostego").ToString.Trim.ToUpper & " => " & ex.Message)
                                    Form_Status_Dodaj_Opis("#C          Brak towaru " & row_skladnik("Kod Towaru prostego").ToString.Trim.ToUpper)

                                End Try

                            Next
                            ' Iterates from the last index down, so deleting item n never shifts
                            ' an index still to be visited.
                            For n As Integer = NowaReceptura.Skladniki.Count - 1 To 0 Step -1
                                Dim NowySkladnik As CDNTwrb1.ISkladnikReceptury = NowaReceptura.Skladniki.Item(n)
                                If Not TwrList.Contains(NowySkladnik.TwrID) Then
                                    Form_Status_Dodaj_Opis("#S     Kasowanie zbędnej pozycji receptury " & NowySkladnik.Towar.Akronim)
                                    NowaReceptura.Skladniki.Delete(NowaReceptura.Skladniki.Item(n))
                                End If
                            Next
                        Else
                            ' The recipe is left unchanged, but rezultat still becomes True, so
                            ' the session is saved.
                            Form_Status_Dodaj_Opis("#P     Receptura " & row("Kod receptury").ToString.Trim.ToUpper & " do towau: " & Towar.Kod & " już istnieje - pomijam ją.")

                        End If
                    Else

                        If NowaRecepturaBool = True Then

                            Form_Status_Dodaj_Opis("     Dodaję recepturę " & row("Kod receptury").ToString.Trim.ToUpper & " do towau: " & Towar.Kod)


                            Dim selected_row() As DataRow
                            selected_row = _DataTable2.Select("[Kod receptury] = '" & row("Kod receptury").ToString.Trim.ToUpper.Replace("'", "''") & "'")

                            For Each row_skladnik2 As System.Data.DataRow In selected_row
                                Try
                                    Form_Status_Dodaj_Opis("          Dodaję towar " & row_skladnik2("Kod Towaru prostego").ToString.Trim.ToUpper)
                                    Dim Towar_skladnik As CDNTwrb1.Towar = JK_OPT_Sesja.CreateObject("CDN.Towary").Item("Twr_Kod = '" & row_skladnik2("Kod Towaru prostego").ToString.Trim.ToUpper.Replace("'", "''") & "'")

                                    Dim NowySkladnik As CDNTwrb1.ISkladnikReceptury
                                    ' In the create branch every sheet row is added as a new
                                    ' component, and none are matched or deleted.
                                    NowySkladnik = NowaReceptura.Skladniki.AddNew
                                    NowySkladnik.TwrID = Towar_skladnik.ID
                                    NowySkladnik.IloscJM = row_skladnik2("Ilość").ToString.Trim.ToUpper.Replace(".", ",")

                                    Try
                                        NowySkladnik.JM = row_skladnik2("JM").ToString.Trim
                                    Catch ex As Exception
                                        Form_Status_Dodaj_Opis_Debug("Brak jednostki " & row_skladnik2("JM").ToString.Trim & " ustawionej na towarze " & row_skladnik2("Kod Towaru prostego").ToString.Trim.ToUpper & " => " & ex.Message)
                                        Form_Status_Dodaj_Opis("#C          Brak jednostki " & row_skladnik2("JM").ToString.Trim & " ustawionej na towarze " & row_skladnik2("Kod Towaru prostego").ToString.Trim.ToUpper)
                                    End Try
                                    Try
                                        NowySkladnik.Magazyn = JK_OPT_Sesja.CreateObject("CDN.Magazyny").Item("Mag_Symbol = '" & row_skladnik2("Magazyn").ToString.Trim.ToUpper.Replace("'", "''") & "'")
                                    Catch ex As Exception
                                        Form_Status_Dodaj_Opis_Debug("Brak magazynu o symbolu " & row_skladnik2("Magazyn").ToString.Trim.ToUpper & " => " & ex.Message)
                                        Form_Status_Dodaj_Opis("#C          Brak magazynu o symbolu " & row_skladnik2("Magazyn").ToString.Trim.ToUpper)
                                    End Try
                                    Form_Status_Dodaj_Opis_Debug("#S          ustawiono: TwrID = " & NowySkladnik.TwrID & " , IlośćJM = " & NowySkladnik.IloscJM & " , JM = " & NowySkladnik.JM & " , Magazyn = " & NowySkladnik.Magazyn.Symbol)

                                Catch ex As Exception

                                    Form_Status_Dodaj_Opis_Debug("Brak towaru " & row_skladnik2("Kod Towaru prostego").ToString.Trim.ToUpper & " => " & ex.Message)
                                    Form_Status_Dodaj_Opis("#C          Brak towaru " & row_skladnik2("Kod Towaru prostego").ToString.Trim.ToUpper)

                                End Try
                            Next
                        Else
                            oo()
                        End If


                    End If

                    ' Reached only when the whole row ran without an exception escaping the inner
                    ' handlers. Only then is the session saved below.
                    rezultat = True
                Catch ex As Exception
                    Form_Status_Dodaj_Opis_Debug("Brak towaru (" & row("Kod towaru złożonego") & ") lub towar nie jest złożony! " & " => " & ex.Message)
                    Form_Status_Dodaj_Opis("#CBrak towaru (" & row("Kod towaru złożonego") & ") lub towar nie jest złożony!")
                    rezultat = False

                End Try

                ' A failed save is caught by the outer handler, logged, and the loop moves on to
                ' the next row.
                If rezultat Then JK_OPT_Sesja.Save()

            Catch ex As Exception
                Form_Status_Dodaj_Opis("#CBłąd zapisu sesji ! " & vbNewLine & vbNewLine & ex.Message)
            End Try

        Next

        ' Saves the session left from the last row once more, only when that row got through. An
        ' error here is only logged.
        Try
            If rezultat Then JK_OPT_Sesja.Save()

        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CBłąd zapisu sesji ! " & vbNewLine & vbNewLine & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Logs the text in full, but shows it in the status label without the "#C" and "#P" markers.
    ''' </summary>
    Sub Komun(_opis As String)

        Form_Status_Dodaj_Opis(_opis)
        TSL_Status.Text = _opis.Replace("#C", "").Replace("#P", "")

    End Sub

#End Region

    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click
        Wczytaj_XLS()
    End Sub


#Region "Wczytywanie i zapis do bazy"

    ''' <summary>
    ''' Clears both tables and disables the import button first, so a failed or cancelled load
    ''' cannot import earlier data.
    ''' </summary>
    Private Sub Wczytaj_XLS()

        _DataTable = New DataTable
        _DataTable2 = New DataTable
        Button_Zapisz.Enabled = False
        OpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        ' The filename is preset to "*.xlsx". If the dialog is cancelled it keeps that value,
        ' which the check below treats as "no file chosen".
        OpenFileDialog1.FileName = "*.xlsx"
        OpenFileDialog1.ShowDialog()
        Me.Refresh()

        ' Both wildcard names are tested, so the load is skipped for either filter's placeholder.
        If Not OpenFileDialog1.FileName = "*.xls" And Not OpenFileDialog1.FileName = "*.xlsx" Then

            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

            Dim conn As OleDbConnection = Nothing
            Try
                ' HDR=YES makes the first sheet row the column names used elsewhere, such as
                ' "Ilość" and "JM". IMEX=1 makes the ACE provider read mixed-type columns as text.
                Dim connstring As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & OpenFileDialog1.FileName & ";Extended Properties='Excel 12.0;HDR=YES;IMEX=1';"

                conn = New OleDbConnection(connstring)
                conn.Open()


                ' In demo mode each sheet is limited separately, so the five component rows may
                ' not belong to the five recipes read.
                Dim sqlquery As String = "SELECT " & IIf(demo, " TOP  5 ", "") & " * FROM [Receptury$]"

                Dim oledbcmd As OleDbCommand = New OleDbCommand(sqlquery, conn)
                Dim oleda As OleDbDataAdapter = New OleDbDataAdapter(oledbcmd)
                oleda.Fill(_DataTable)
                oleda.Dispose()
                oledbcmd.Dispose()
                ' Lets the form repaint between the two reads.
                My.Application.DoEvents()


                Dim sqlquery2 As String = "SELECT " & IIf(demo, " TOP  5 ", "") & " * FROM [Pozycje$]"

                Dim oledbcmd2 As OleDbCommand = New OleDbCommand(sqlquery2, conn)
                Dim oleda2 As OleDbDataAdapter = New OleDbDataAdapter(oledbcmd2)
                oleda2.Fill(_DataTable2)
                oleda2.Dispose()
                oledbcmd2.Dispose()

                conn.Close()
                conn.Dispose()

                Button_Zapisz.Enabled = True
                ' The caption shows the header and component counts, for example "(3 / 12)" for 3
                ' recipes and 12 component rows.
                Button_Zapisz.Text = "Rozpocznij import (" & _DataTable.Rows.Count & " / " & _DataTable2.Rows.Count & ")"

            Catch ex As Exception
                ' A missing sheet or a failed Fill must not leave the workbook open.
                If conn IsNot Nothing Then conn.Dispose()
                JK_Progres_Ukryj(JK_Progres)
                ' Any failure, such as a missing sheet or a missing ACE provider, goes to this
                ' handler, and the import button stays disabled.
                Obsluga_Bledu_Microsoft_ACE_OLEDB_12_0(ex.Message)

            End Try
            JK_Progres_Ukryj(JK_Progres)
        End If
        JK_Progres_Ukryj(JK_Progres)

    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click

        JK_Powiedz(True)
        Zapisz_XLS()
        JK_Powiedz(False)

    End Sub


    ''' <summary>
    ''' The import runs only after a successful login with group "KB;HA". Any exception from the
    ''' import is swallowed, so the logout below always follows. The button is then disabled, so
    ''' importing again needs a fresh load.
    ''' </summary>
    Private Sub Zapisz_XLS()
        Dim _grupa As String = "KB;HA"

        If JK_CDN_Logowanie_OPT(_grupa, Nothing, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False) = True Then

            Try
                Dodaj_Twr_Recepture()

            Catch ex As Exception

            End Try

            JK_Module_Optima.Wylogowanie()
            Button_Zapisz.Enabled = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Writes two files to a chosen folder, both sharing one timestamp suffix. The Nag file has one
    ''' line per recipe of an active product: product code, recipe code, name, unit, quantity and
    ''' default flag. The Elem file has one line per component: the parent product code, then
    ''' component code, quantity, unit and warehouse symbol.
    ''' </summary>
    Private Sub Eksportuj_Receptury()
        Dim FBD As New FolderBrowserDialog

        FBD.ShowNewFolderButton = True
        FBD.Description = "Wskaż lokalizację folderu z plikami eksportu"
        FBD.SelectedPath = "c:\"
        If FBD.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The timestamp format uses only underscores and digits, so it is valid in a file
            ' name.
            Dim d As String = Format(Now, "yyyy_MM_dd HH_mm_ss")

            ' The True argument opens in append mode, so writing to an existing file of the same
            ' name adds to it.
            Dim SWd As New StreamWriter(JK_LastChar(FBD.SelectedPath, "\") & "Eksport_Nag_" & d & ".csv", True)
            Dim SWs As New StreamWriter(JK_LastChar(FBD.SelectedPath, "\") & "Eksport_Elem_" & d & ".csv", True)
            Try

                ' The demo limit applies only to this header query. The component query reads all
                ' rows and is filtered per recipe below.
                Dim dt As DataTable = Tabela_Select(IIf(demo, " TOP  5 ", "") & "PdR_PdRId, Twr_Kod, PdR_Kod, PdR_Nazwa, PdR_JM, PdR_Ilosc, PdR_Domyslna", "CDN.ProdReceptury INNER JOIN CDN.Towary ON CDN.ProdReceptury.PdR_TwrId = CDN.Towary.Twr_TwrId", " (CDN.Towary.Twr_NieAktywny = 0) ", "Twr_Kod, PdR_Kod")
                ' The inner join with Magazyny leaves out components that have no matching
                ' warehouse row.
                Dim dt2 As DataTable = Tabela_Select("Twr_Kod, PdS_Ilosc, PdS_Jm, Mag_Symbol, PdS_PdRId", "CDN.ProdSkladniki INNER JOIN CDN.Towary ON CDN.ProdSkladniki.PdS_TwrId = CDN.Towary.Twr_TwrId INNER JOIN CDN.Magazyny ON CDN.ProdSkladniki.PdS_MagId = CDN.Magazyny.Mag_MagId", "", "Twr_Kod")

                Dim s As Object
                For Each row As DataRow In dt.Rows

                    s = row("Twr_Kod") & ";"
                    s &= row("PdR_Kod") & ";"
                    s &= row("PdR_Nazwa") & ";"
                    s &= row("PdR_JM") & ";"
                    s &= row("PdR_Ilosc") & ";"
                    s &= row("PdR_Domyslna")

                    SWd.WriteLine(s)
                    SWd.Flush()
                    Dim ss As Object


                    ' Picks the components of the current recipe by its internal ID, which is not
                    ' written to either file.
                    For Each row2 As DataRow In dt2.Select(" (PdS_PdRId = " & row("PdR_PdRId") & ") ")
                        ss = row("Twr_Kod") & ";"
                        ss &= row2("Twr_Kod") & ";"
                        ss &= row2("PdS_Ilosc") & ";"
                        ss &= row2("PdS_Jm") & ";"
                        ss &= row2("Mag_Symbol")
                        ' Flushing after each line keeps everything written so far on disk, even
                        ' if a later row throws.
                        SWs.WriteLine(ss)
                        SWs.Flush()
                    Next
                Next
            Finally
                ' Closed also when the query or a write throws, so the files are not left open.
                SWd.Close()
                SWs.Close()
            End Try
            ' The message appears only when the export loop finished. An exception skips it and
            ' propagates after the Finally block has closed both files.
            JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Zielony, JK_Funkcje_Graficzne._Ikona.Ok, "", "||Koniec eksportu danych.||Dane zapisane w plikach:|" & JK_LastChar(FBD.SelectedPath, "\") & "Eksport_Nag_" & d & ".csv|" & JK_LastChar(FBD.SelectedPath, "\") & "Eksport_Elem_" & d & ".csv")
        End If


    End Sub


    Private Sub Button_Eksportuj_Click(sender As Object, e As EventArgs) Handles Button_Eksportuj.Click
        JK_Powiedz(True)
        Eksportuj_Receptury()
        JK_Powiedz(False)
    End Sub
End Class
