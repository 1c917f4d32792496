' Stand-in for the Optima ERP's COM objects CDNBase and CDNTwrb1 (Optima, a host program, and COM can't be had
' here): only the members that Form1 and JK_Bibliotekax_4 call. The data lives in the company database (see
' Baza_Firmy.vb); Save writes what the session added, changed and deleted.

Namespace CDNBase

    Public Class ApplicationClass

        ' Logs the operator in to the company; the modules asked for are taken as given.
        Public Function Login(Operator_Akronim As String, Haslo As String, Firma As String, Moduly As String) As LoginClass
            Dim plik As String = Plik_Firmy(Firma)
            If Not File.Exists(plik) Then Throw New Exception("Brak firmy " & Firma)
            ' The operator acronym and password are never checked in this stub, so any operator
            ' with any password logs in once the company file exists, unlike Optima, which rejects
            ' an unknown operator or a wrong password.
            Return New LoginClass With {.Plik = plik}
        End Function

    End Class

    Public Class LoginClass

        Friend Plik As String

        Public Function CreateSession() As SessionClass
            Return New SessionClass With {.Plik = Plik}
        End Function

    End Class

    Public Class SessionClass

        Friend Plik As String
        Private Tabele As New List(Of DataTable)
        Private Ostatnie_Id As New Dictionary(Of String, Long)

        Public Function CreateObject(Nazwa As String) As ClientCollectionClass
            Select Case Nazwa
                Case "CDN.Towary" : Return New ClientCollectionClass(Me, "Towary", Nothing, Nothing, GetType(CDNTwrb1.Towar))
                Case "CDN.Magazyny" : Return New ClientCollectionClass(Me, "Magazyny", Nothing, Nothing, GetType(CDNTwrb1.Magazyn))
            End Select
            Throw New ArgumentException("Nieznany obiekt " & Nazwa)
        End Function

        ' Writes the rows added, changed and deleted in this session, in one transaction.
        Public Sub Save()
            Using conn As SqliteConnection = Polacz_Z_Firma(Plik), tr As SqliteTransaction = conn.BeginTransaction()
                For Each dt As DataTable In Tabele
                    Dim kolumny = dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray()
                    Dim klucz As String = kolumny(0) & " = @" & kolumny(0)
                    For Each r As DataRow In dt.Rows
                        Dim sql As String = Nothing
                        Select Case r.RowState
                            Case DataRowState.Added : sql = "INSERT INTO CDN." & dt.TableName & " (" & String.Join(", ", kolumny) & ") VALUES (@" & String.Join(", @", kolumny) & ")"
                            Case DataRowState.Modified : sql = "UPDATE CDN." & dt.TableName & " SET " & String.Join(", ", kolumny.Select(Function(k) k & " = @" & k)) & " WHERE " & klucz
                            Case DataRowState.Deleted : sql = "DELETE FROM CDN." & dt.TableName & " WHERE " & klucz
                        End Select
                        If sql Is Nothing Then Continue For
                        Dim cmd As New SqliteCommand(sql, conn, tr)
                        For Each k As String In kolumny
                            cmd.Parameters.AddWithValue("@" & k, r(k, If(r.RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Current)))
                        Next
                        cmd.ExecuteNonQuery()
                    Next
                Next
                tr.Commit()
            End Using
            Tabele.ForEach(Sub(dt) dt.AcceptChanges())
        End Sub

        Friend Function Pobierz(sql As String, ParamArray Wartosci() As Object) As DataTable
            Dim dt As New DataTable
            Using conn As SqliteConnection = Polacz_Z_Firma(Plik), cmd As New SqliteCommand(sql, conn)
                For i As Integer = 0 To Wartosci.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, Wartosci(i))
                Next
                Call New SqliteDataAdapter(cmd).Fill(dt)
            End Using
            Return dt
        End Function

        ' Loads a table's rows for a collection; Save writes their changes.
        Friend Function Wczytaj(Tabela As String, Warunek As String, Id_Wlasciciela As Object) As DataTable
            Dim dt As DataTable = Pobierz("SELECT * FROM CDN." & Tabela & " WHERE " & Warunek, Id_Wlasciciela)
            dt.TableName = Tabela
            Tabele.Add(dt)
            Return dt
        End Function

        ' The next free ID of a table, counting the rows this session added.
        Friend Function Nowe_Id(dt As DataTable) As Long
            Dim id As Long = Pobierz("SELECT IFNULL(MAX(" & dt.Columns(0).ColumnName & "), 0) + 1 FROM CDN." & dt.TableName).Rows(0)(0)
            Dim ostatnie As Long
            If Ostatnie_Id.TryGetValue(dt.TableName, ostatnie) Then id = Math.Max(id, ostatnie + 1)
            Ostatnie_Id(dt.TableName) = id
            Return id
        End Function

    End Class

    ' The rows of one table, all of them or those of one owner (a good's recipes, a recipe's components).
    Public Class ClientCollectionClass

        Private Sesja As SessionClass
        Private Dane As DataTable
        Private Typ As Type
        Private Wlasciciel As String
        Private Id_Wlasciciela As Object
        Private Warunek As String
        Private Obiekty As New List(Of Obiekt)

        Friend Sub New(Sesja As SessionClass, Tabela As String, Wlasciciel As String, Id_Wlasciciela As Object, Typ As Type)
            Me.Sesja = Sesja
            Me.Typ = Typ
            Me.Wlasciciel = Wlasciciel
            Me.Id_Wlasciciela = Id_Wlasciciela
            Warunek = If(Wlasciciel Is Nothing, "1 = 1", Wlasciciel & " = @p0")
            Dane = Sesja.Wczytaj(Tabela, Warunek, Id_Wlasciciela)
            For Each r As DataRow In Dane.Rows
                Obiekty.Add(Nowy(r))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Obiekty.Count
            End Get
        End Property

        ' By index, or the one object that the filter (SQL, as given) matches; none throws.
        Public Function Item(Indeks As Object) As Object
            If Not TypeOf Indeks Is String Then Return Obiekty(Indeks)
            Dim id As DataTable = Sesja.Pobierz("SELECT " & Dane.Columns(0).ColumnName & " FROM CDN." & Dane.TableName & " WHERE " & Warunek & " AND (" & Indeks & ")", Id_Wlasciciela)
            If id.Rows.Count = 0 Then Throw New Exception("Brak obiektu: " & Indeks)
            Return Obiekty.First(Function(o) o.Wiersz(0) = id.Rows(0)(0))
        End Function

        Public Function AddNew() As Object
            Dim r As DataRow = Dane.NewRow()
            r(0) = Sesja.Nowe_Id(Dane)
            If Wlasciciel IsNot Nothing Then r(Wlasciciel) = Id_Wlasciciela
            Dane.Rows.Add(r)
            Dim o As Obiekt = Nowy(r)
            Obiekty.Add(o)
            Return o
        End Function

        Public Sub Delete(Element As Object)
            Dim o As Obiekt = Element
            Obiekty.Remove(o)
            o.Wiersz.Delete()
        End Sub

        Private Function Nowy(r As DataRow) As Obiekt
            Dim o As Obiekt = Activator.CreateInstance(Typ)
            o.Sesja = Sesja
            o.Wiersz = r
            Return o
        End Function

    End Class

    ' An object of a collection: one row of its table, the ID first.
    Public Class Obiekt

        Friend Sesja As SessionClass
        Friend Wiersz As DataRow
        Private Elementy As ClientCollectionClass

        ' The object's own collection of rows that name it in Kolumna.
        Protected Function Kolekcja(Tabela As String, Kolumna As String, Typ As Type) As ClientCollectionClass
            If Elementy Is Nothing Then Elementy = New ClientCollectionClass(Sesja, Tabela, Kolumna, Wiersz(0), Typ)
            Return Elementy
        End Function

    End Class

End Namespace

Namespace CDNTwrb1

    Public Class Towar
        Inherits CDNBase.Obiekt

        Public ReadOnly Property ID As Integer
            Get
                Return Wiersz("Twr_TwrId")
            End Get
        End Property

        Public ReadOnly Property Kod As String
            Get
                Return Wiersz("Twr_Kod")
            End Get
        End Property

        Public ReadOnly Property Akronim As String
            Get
                Return Kod
            End Get
        End Property

        Public ReadOnly Property Nazwa As String
            Get
                Return Wiersz("Twr_Nazwa").ToString
            End Get
        End Property

        Public ReadOnly Property RecepturyColl As CDNBase.ClientCollectionClass
            Get
                Return Kolekcja("ProdReceptury", "PdR_TwrId", GetType(RecepturaClass))
            End Get
        End Property

    End Class

    Public Class RecepturaClass
        Inherits CDNBase.Obiekt

        Public Property Kod As String
            Get
                Return Wiersz("PdR_Kod")
            End Get
            Set(value As String)
                Wiersz("PdR_Kod") = value
            End Set
        End Property

        Public Property Nazwa As String
            Get
                Return Wiersz("PdR_Nazwa")
            End Get
            Set(value As String)
                Wiersz("PdR_Nazwa") = value
            End Set
        End Property

        Public Property Ilosc As Double
            Get
                Return Wiersz("PdR_Ilosc")
            End Get
            Set(value As Double)
                Wiersz("PdR_Ilosc") = value
            End Set
        End Property

        Public Property JM As String
            Get
                Return Wiersz("PdR_JM")
            End Get
            Set(value As String)
                Wiersz("PdR_JM") = value
            End Set
        End Property

        Public Property Domyslna As Integer
            Get
                Return Wiersz("PdR_Domyslna")
            End Get
            Set(value As Integer)
                Wiersz("PdR_Domyslna") = value
            End Set
        End Property

        Public ReadOnly Property Skladniki As CDNBase.ClientCollectionClass
            Get
                Return Kolekcja("ProdSkladniki", "PdS_PdRId", GetType(ISkladnikReceptury))
            End Get
        End Property

    End Class

    ' A recipe's component.
    Public Class ISkladnikReceptury
        Inherits CDNBase.Obiekt

        Public Property TwrID As Integer
            Get
                Return Wiersz("PdS_TwrId")
            End Get
            Set(value As Integer)
                Wiersz("PdS_TwrId") = value
            End Set
        End Property

        Public Property IloscJM As Double
            Get
                Return Wiersz("PdS_Ilosc")
            End Get
            Set(value As Double)
                Wiersz("PdS_Ilosc") = value
            End Set
        End Property

        ' Only a unit of the component's good is taken.
        Public Property JM As String
            Get
                Return Wiersz("PdS_Jm").ToString
            End Get
            Set(value As String)
                If Sesja.Pobierz("SELECT 1 FROM CDN.Towary WHERE Twr_TwrId = @p0 AND Twr_JM = @p1", TwrID, value).Rows.Count = 0 Then Throw New ArgumentException("Towar nie ma jednostki " & value)
                Wiersz("PdS_Jm") = value
            End Set
        End Property

        ' A component without a warehouse gives an empty one.
        Public Property Magazyn As Magazyn
            Get
                If IsDBNull(Wiersz("PdS_MagId")) Then Return New Magazyn
                Return Sesja.CreateObject("CDN.Magazyny").Item("Mag_MagId = " & Wiersz("PdS_MagId"))
            End Get
            Set(value As Magazyn)
                Wiersz("PdS_MagId") = value.Wiersz("Mag_MagId")
            End Set
        End Property

        Public ReadOnly Property Towar As Towar
            Get
                Return Sesja.CreateObject("CDN.Towary").Item("Twr_TwrId = " & TwrID)
            End Get
        End Property

    End Class

    Public Class Magazyn
        Inherits CDNBase.Obiekt

        Public ReadOnly Property Symbol As String
            Get
                Return If(Wiersz Is Nothing, "", Wiersz("Mag_Symbol"))
            End Get
        End Property

    End Class

End Namespace
