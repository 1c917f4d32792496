' The base form, the settings window, the log, the progress window and the messages.

Public Class Form_Pusta
    Inherits Form

    ''' <summary>
    ''' Both strips start hidden, so a form built on this one has to set Visible itself before the
    ''' options button or the status label appears.
    ''' </summary>
    Public SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top, .Visible = False}
    Public SS_Dolny As New StatusStrip With {.Visible = False}
    Public TSL_Status As New ToolStripStatusLabel
    ''' <summary>
    ''' One options window per form, made with the form and reused by every ShowDialog;
    ''' Ustal_Connection shows this same instance when the connection fails.
    ''' </summary>
    Public _Form_Opcje As New Form_Opcje

    Public Sub New()
        ' The button opens the options window as a modal dialog owned by this form.
        SS_Gorny.Items.Add(New ToolStripButton("Opcje", Nothing, Sub() _Form_Opcje.ShowDialog(Me)))
        SS_Dolny.Items.Add(TSL_Status)
        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub

    Private Sub Form_Pusta_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The maker's licence service can't be reached: the check always refuses, and the program stays a demo.
        If _Sprawdzac_Wersje Then _Czy_Wersja_Demo = True
    End Sub

End Class

Public Class Form_Opcje
    Inherits Form

    ''' <summary>
    ''' With two columns the panel places controls row by row, so each label and field pair added in
    ''' OnVisibleChanged fills one row.
    ''' </summary>
    Private Pola As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}

    Public Sub New()
        Text = "Opcje"
        Size = New Size(600, 330)
        StartPosition = FormStartPosition.Manual
        ' The Click handler saves before ShowDialog returns OK to the caller, so a caller that
        ' retries on OK reads the new values.
        Dim zapisz As New Button With {.Text = "Zapisz", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        AddHandler zapisz.Click, Sub()
                                     For Each pole As Control In Pola.Controls
                                         ' Only the fields carry a Tag (the setting's name);
                                         ' labels have none and are skipped, and a drop-down list
                                         ' saves its selected item as its Text.
                                         If pole.Tag IsNot Nothing Then Rejestr_Zapisz(pole.Tag, pole.Text, False)
                                     Next
                                 End Sub
        Controls.Add(Pola)
        Controls.Add(zapisz)
        ' Cancel saves nothing and makes ShowDialog return Cancel, which Ustal_Connection treats
        ' as giving up.
        Controls.Add(New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom})
    End Sub

    ' The fields are filled from the settings each time the window shows.
    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        MyBase.OnVisibleChanged(e)
        ' Hiding the window also raises VisibleChanged; the fields are rebuilt only when it is
        ' shown.
        If Not Visible Then Return
        ' Clearing first keeps rows from piling up when the window is opened again.
        Pola.Controls.Clear()
        ' The Optima login rows appear only when _Wspolpraca_Z_Optima is set; the empty list keeps
        ' the Concat chain intact in the other case.
        For Each p As JK_Parametr In MyApp_Par.Concat(If(_Wspolpraca_Z_Optima, MyApp_Par_Optima, New JK_Parametry)).Concat(MyApp_Par_Dodatkowe)
            Pola.Controls.Add(New Label With {.Text = p.Nazwa, .AutoSize = True})
            Dim pole As Control = New TextBox With {.Width = 200}
            ' A parameter with Tablica gets a drop-down list, so only listed values can be picked;
            ' for example, the test's default-recipe setting offers Tak and Nie.
            If p.Tablica IsNot Nothing Then
                Dim lista As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
                lista.Items.AddRange(p.Tablica)
                pole = lista
            End If
            pole.Text = Rejestr_Odczytaj(p.Nazwa, False)
            ' The Tag links the field back to its setting for the Zapisz handler, and the tests
            ' use it to find a field.
            pole.Tag = p.Nazwa
            Pola.Controls.Add(pole)
        Next
    End Sub

End Class

Public Class JK_Form_Status
    Inherits Form

    ''' <summary>
    ''' Friend, so Module_JK can append coloured lines to it and clear it.
    ''' </summary>
    Friend Opis As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}

    Public Sub New()
        Text = "Status"
        Size = New Size(700, 400)
        Controls.Add(Opis)
    End Sub

End Class

Public Class JK_Progress
    Inherits Form

    Public Sub New()
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        ' A manual start position lets JK_Progres_Pokaz_Center_Form place the bar itself.
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False
        Size = New Size(300, 30)
        Controls.Add(New ProgressBar With {.Dock = DockStyle.Fill, .Style = ProgressBarStyle.Marquee})
    End Sub

End Class

Public Module module_jk_progres

    Public Sub JK_Progres_Pokaz_Center_Form(Forma As Form, Progres As JK_Progress)
        ' Centres on the form with integer division: a form at Left 100 and Width 800 with the
        ' 300-wide bar gives 100 + 250 = 350.
        Progres.Location = New Point(Forma.Left + (Forma.Width - Progres.Width) \ 2, Forma.Top + (Forma.Height - Progres.Height) \ 2)
        Progres.Show()
        ' Refresh paints the bar at once, so it is drawn even if the caller keeps the UI thread
        ' busy right after.
        Progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(Progres As JK_Progress)
        Progres.Hide()
    End Sub

End Module

Public Module JK_Funkcje_Graficzne

    Public Enum _Tlo
        Zielony
        Czerwony
    End Enum

    Public Enum _Ikona
        Ok
        Blad
    End Enum

    ''' <summary>
    ''' Shared by every form hooked up here; it holds the one button under the mouse.
    ''' </summary>
    Private Pod_Kursorem As Control

    ' Hovering a button of the form draws its border in the colour of its FlatAppearance.
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(Forma As Form)
        ' Only buttons placed directly on the form are hooked, not those inside panels; calling
        ' this twice for one form adds every handler twice.
        For Each przycisk As Button In Forma.Controls.OfType(Of Button)()
            AddHandler przycisk.MouseEnter, Sub(s, e)
                                                Pod_Kursorem = s
                                                s.Invalidate()
                                            End Sub
            AddHandler przycisk.MouseLeave, Sub(s, e)
                                                Pod_Kursorem = Nothing
                                                s.Invalidate()
                                            End Sub
            AddHandler przycisk.Paint, Sub(s, e)
                                           ' Only the hovered button draws a 2-pixel frame from
                                           ' (1, 1); on leave, Invalidate repaints it without the
                                           ' frame.
                                           If przycisk Is Pod_Kursorem Then e.Graphics.DrawRectangle(New Pen(przycisk.FlatAppearance.BorderColor, 2), 1, 1, przycisk.Width - 2, przycisk.Height - 2)
                                       End Sub
        Next
    End Sub

    ' A message window; "|" in the text starts a new line.
    Public Sub JK_Komunikat(Tlo As _Tlo, Ikona As _Ikona, Tytul As String, Tekst As String)
        ' Zielony gives pale green; any other value gives coral.
        Dim okno As New Form With {.Text = Tytul, .BackColor = If(Tlo = _Tlo.Zielony, Color.PaleGreen, Color.LightCoral), .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen}
        ' The text starts at x 60, right of the 32-pixel icon placed at x 12.
        Dim opis As New Label With {.Text = Tekst.Replace("|", vbNewLine), .AutoSize = True, .Location = New Point(60, 12)}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .BackColor = SystemColors.Control}
        okno.Controls.AddRange({New PictureBox With {.Image = If(Ikona = _Ikona.Ok, SystemIcons.Information, SystemIcons.Error).ToBitmap, .Bounds = New Rectangle(12, 12, 32, 32)}, opis, ok})
        ' The width is the text plus 72 (60 on the left, 12 on the right), at least 250; a
        ' 100-pixel text gives max(172, 250) = 250. The extra 60 in height leaves room for OK
        ' below.
        okno.ClientSize = New Size(Math.Max(opis.PreferredWidth + 72, 250), opis.PreferredHeight + 60)
        ' Places OK in the bottom-right corner with a 12-pixel margin.
        ok.Location = New Point(okno.ClientSize.Width - ok.Width - 12, okno.ClientSize.Height - ok.Height - 12)
        ' Enter presses OK; ShowDialog without an owner blocks the caller until the window is
        ' closed.
        okno.AcceptButton = ok
        okno.ShowDialog()
    End Sub

End Module
