<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    'Form zastępuje metodę dispose, aby wyczyścić listę składników.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wymagane przez Projektanta formularzy systemu Windows
    Private components As System.ComponentModel.IContainer

    'UWAGA: następująca procedura jest wymagana przez Projektanta formularzy systemu Windows
    'Możesz to modyfikować, używając Projektanta formularzy systemu Windows.  
    'Nie należy tego modyfikować za pomocą edytora kodu.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Button_Wczytaj = New System.Windows.Forms.Button()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.CheckBox_TylkoNowe = New System.Windows.Forms.CheckBox()
        Me.Button_Eksportuj = New System.Windows.Forms.Button()
        Me.CheckBox_Aktualizuj_Receptury = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(66, 66)
        '
        'Button_Wczytaj
        '
        Me.Button_Wczytaj.BackgroundImage = CType(resources.GetObject("Button_Wczytaj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Wczytaj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Wczytaj.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Wczytaj.Image = CType(resources.GetObject("Button_Wczytaj.Image"), System.Drawing.Image)
        Me.Button_Wczytaj.Location = New System.Drawing.Point(12, 44)
        Me.Button_Wczytaj.Name = "Button_Wczytaj"
        Me.Button_Wczytaj.Size = New System.Drawing.Size(319, 58)
        Me.Button_Wczytaj.TabIndex = 84
        Me.Button_Wczytaj.Text = "Otwórz plik XLS z recepturami"
        Me.Button_Wczytaj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Wczytaj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Wczytaj.UseVisualStyleBackColor = True
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.Enabled = False
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"), System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(12, 152)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(319, 58)
        Me.Button_Zapisz.TabIndex = 83
        Me.Button_Zapisz.Text = "Rozpocznij import"
        Me.Button_Zapisz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "*.xls"
        Me.OpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        '
        'CheckBox_TylkoNowe
        '
        Me.CheckBox_TylkoNowe.AutoSize = True
        Me.CheckBox_TylkoNowe.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_TylkoNowe.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_TylkoNowe.Location = New System.Drawing.Point(22, 129)
        Me.CheckBox_TylkoNowe.Name = "CheckBox_TylkoNowe"
        Me.CheckBox_TylkoNowe.Size = New System.Drawing.Size(161, 17)
        Me.CheckBox_TylkoNowe.TabIndex = 85
        Me.CheckBox_TylkoNowe.Text = "Importuj tylko nowe receptury"
        Me.CheckBox_TylkoNowe.UseVisualStyleBackColor = False
        Me.CheckBox_TylkoNowe.Visible = False
        '
        'Button_Eksportuj
        '
        Me.Button_Eksportuj.BackgroundImage = CType(resources.GetObject("Button_Eksportuj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Eksportuj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Eksportuj.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Eksportuj.Image = CType(resources.GetObject("Button_Eksportuj.Image"), System.Drawing.Image)
        Me.Button_Eksportuj.Location = New System.Drawing.Point(12, 227)
        Me.Button_Eksportuj.Name = "Button_Eksportuj"
        Me.Button_Eksportuj.Size = New System.Drawing.Size(319, 58)
        Me.Button_Eksportuj.TabIndex = 86
        Me.Button_Eksportuj.Text = "Eksportuj receptury do pliku CSV"
        Me.Button_Eksportuj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Eksportuj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Eksportuj.UseVisualStyleBackColor = True
        '
        'CheckBox_Aktualizuj_Receptury
        '
        Me.CheckBox_Aktualizuj_Receptury.AutoSize = True
        Me.CheckBox_Aktualizuj_Receptury.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Aktualizuj_Receptury.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_Aktualizuj_Receptury.Location = New System.Drawing.Point(192, 129)
        Me.CheckBox_Aktualizuj_Receptury.Name = "CheckBox_Aktualizuj_Receptury"
        Me.CheckBox_Aktualizuj_Receptury.Size = New System.Drawing.Size(115, 17)
        Me.CheckBox_Aktualizuj_Receptury.TabIndex = 87
        Me.CheckBox_Aktualizuj_Receptury.Text = "Aktualizuj receptury"
        Me.CheckBox_Aktualizuj_Receptury.UseVisualStyleBackColor = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(349, 323)
        Me.Controls.Add(Me.CheckBox_Aktualizuj_Receptury)
        Me.Controls.Add(Me.Button_Eksportuj)
        Me.Controls.Add(Me.CheckBox_TylkoNowe)
        Me.Controls.Add(Me.Button_Wczytaj)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "JK_Import_TWR_Receptury"
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.Button_Wczytaj, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_TylkoNowe, 0)
        Me.Controls.SetChildIndex(Me.Button_Eksportuj, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_Aktualizuj_Receptury, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Button_Wczytaj As System.Windows.Forms.Button
    Public WithEvents Button_Zapisz As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CheckBox_TylkoNowe As System.Windows.Forms.CheckBox
    Public WithEvents Button_Eksportuj As System.Windows.Forms.Button
    Friend WithEvents CheckBox_Aktualizuj_Receptury As System.Windows.Forms.CheckBox

End Class
