Namespace DaldeTro
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuFine = New System.Windows.Forms.MenuItem
        Me.MenuAnnulla = New System.Windows.Forms.MenuItem
        Me.pbSfondo = New System.Windows.Forms.PictureBox
        Me.tbOggetto = New System.Windows.Forms.TextBox
        Me.tbLuogo = New System.Windows.Forms.TextBox
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.lbInizio = New System.Windows.Forms.Label
        Me.lbRolGiorno = New System.Windows.Forms.Label
        Me.lbRolOra = New System.Windows.Forms.Label
        Me.lbRolMin = New System.Windows.Forms.Label
        Me.lbRolMese = New System.Windows.Forms.Label
        Me.lbRolAnno = New System.Windows.Forms.Label
        Me.lbRolDurata = New System.Windows.Forms.Label
        Me.pbUpGiorno = New System.Windows.Forms.PictureBox
        Me.pbDownGiorno = New System.Windows.Forms.PictureBox
        Me.pbUpMese = New System.Windows.Forms.PictureBox
        Me.pbDownMese = New System.Windows.Forms.PictureBox
        Me.pbUpOra = New System.Windows.Forms.PictureBox
        Me.pbUpMinuti = New System.Windows.Forms.PictureBox
        Me.pbUpDurata = New System.Windows.Forms.PictureBox
        Me.pbDownOra = New System.Windows.Forms.PictureBox
        Me.pbDownMinuti = New System.Windows.Forms.PictureBox
        Me.pbDownDurata = New System.Windows.Forms.PictureBox
        Me.pbUpAnno = New System.Windows.Forms.PictureBox
        Me.pbDownAnno = New System.Windows.Forms.PictureBox
        Me.lbOggetto = New System.Windows.Forms.Label
        Me.lbLuogo = New System.Windows.Forms.Label
        Me.lbStart = New System.Windows.Forms.Label
        Me.pbDettagli = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuFine)
        Me.mainMenu1.MenuItems.Add(Me.MenuAnnulla)
        '
        'MenuFine
        '
        Me.MenuFine.Text = "Ok"
        '
        'MenuAnnulla
        '
        Me.MenuAnnulla.Text = "Cancel"
        '
        'pbSfondo
        '
        Me.pbSfondo.Image = CType(resources.GetObject("pbSfondo.Image"), System.Drawing.Image)
        Me.pbSfondo.Location = New System.Drawing.Point(0, 0)
        Me.pbSfondo.Name = "pbSfondo"
        Me.pbSfondo.Size = New System.Drawing.Size(480, 536)
        '
        'tbOggetto
        '
        Me.tbOggetto.AcceptsTab = True
        Me.tbOggetto.BackColor = System.Drawing.Color.Black
        Me.tbOggetto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbOggetto.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.tbOggetto.ForeColor = System.Drawing.Color.Silver
        Me.tbOggetto.Location = New System.Drawing.Point(139, 72)
        Me.tbOggetto.MaxLength = 128
        Me.tbOggetto.Name = "tbOggetto"
        Me.tbOggetto.Size = New System.Drawing.Size(328, 45)
        Me.tbOggetto.TabIndex = 8
        '
        'tbLuogo
        '
        Me.tbLuogo.AcceptsTab = True
        Me.tbLuogo.BackColor = System.Drawing.Color.Black
        Me.tbLuogo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbLuogo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.tbLuogo.ForeColor = System.Drawing.Color.Silver
        Me.tbLuogo.Location = New System.Drawing.Point(139, 132)
        Me.tbLuogo.MaxLength = 64
        Me.tbLuogo.Name = "tbLuogo"
        Me.tbLuogo.Size = New System.Drawing.Size(328, 45)
        Me.tbLuogo.TabIndex = 9
        '
        'lbInizio
        '
        Me.lbInizio.BackColor = System.Drawing.Color.Black
        Me.lbInizio.ForeColor = System.Drawing.Color.Silver
        Me.lbInizio.Location = New System.Drawing.Point(139, 193)
        Me.lbInizio.Name = "lbInizio"
        Me.lbInizio.Size = New System.Drawing.Size(335, 35)
        '
        'lbRolGiorno
        '
        Me.lbRolGiorno.BackColor = System.Drawing.Color.Transparent
        Me.lbRolGiorno.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbRolGiorno.ForeColor = System.Drawing.Color.Black
        Me.lbRolGiorno.Location = New System.Drawing.Point(10, 402)
        Me.lbRolGiorno.Name = "lbRolGiorno"
        Me.lbRolGiorno.Size = New System.Drawing.Size(65, 30)
        Me.lbRolGiorno.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbRolOra
        '
        Me.lbRolOra.BackColor = System.Drawing.Color.Transparent
        Me.lbRolOra.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbRolOra.ForeColor = System.Drawing.Color.Black
        Me.lbRolOra.Location = New System.Drawing.Point(257, 402)
        Me.lbRolOra.Name = "lbRolOra"
        Me.lbRolOra.Size = New System.Drawing.Size(55, 30)
        Me.lbRolOra.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbRolMin
        '
        Me.lbRolMin.BackColor = System.Drawing.Color.Transparent
        Me.lbRolMin.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbRolMin.ForeColor = System.Drawing.Color.Black
        Me.lbRolMin.Location = New System.Drawing.Point(333, 402)
        Me.lbRolMin.Name = "lbRolMin"
        Me.lbRolMin.Size = New System.Drawing.Size(55, 30)
        Me.lbRolMin.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbRolMese
        '
        Me.lbRolMese.BackColor = System.Drawing.Color.Transparent
        Me.lbRolMese.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbRolMese.ForeColor = System.Drawing.Color.Black
        Me.lbRolMese.Location = New System.Drawing.Point(85, 402)
        Me.lbRolMese.Name = "lbRolMese"
        Me.lbRolMese.Size = New System.Drawing.Size(66, 30)
        Me.lbRolMese.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbRolAnno
        '
        Me.lbRolAnno.BackColor = System.Drawing.Color.Transparent
        Me.lbRolAnno.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbRolAnno.ForeColor = System.Drawing.Color.Black
        Me.lbRolAnno.Location = New System.Drawing.Point(163, 402)
        Me.lbRolAnno.Name = "lbRolAnno"
        Me.lbRolAnno.Size = New System.Drawing.Size(78, 30)
        Me.lbRolAnno.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbRolDurata
        '
        Me.lbRolDurata.BackColor = System.Drawing.Color.Transparent
        Me.lbRolDurata.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbRolDurata.ForeColor = System.Drawing.Color.Black
        Me.lbRolDurata.Location = New System.Drawing.Point(403, 402)
        Me.lbRolDurata.Name = "lbRolDurata"
        Me.lbRolDurata.Size = New System.Drawing.Size(68, 30)
        Me.lbRolDurata.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pbUpGiorno
        '
        Me.pbUpGiorno.Image = CType(resources.GetObject("pbUpGiorno.Image"), System.Drawing.Image)
        Me.pbUpGiorno.Location = New System.Drawing.Point(5, 312)
        Me.pbUpGiorno.Name = "pbUpGiorno"
        Me.pbUpGiorno.Size = New System.Drawing.Size(74, 80)
        '
        'pbDownGiorno
        '
        Me.pbDownGiorno.Image = CType(resources.GetObject("pbDownGiorno.Image"), System.Drawing.Image)
        Me.pbDownGiorno.Location = New System.Drawing.Point(5, 445)
        Me.pbDownGiorno.Name = "pbDownGiorno"
        Me.pbDownGiorno.Size = New System.Drawing.Size(74, 77)
        '
        'pbUpMese
        '
        Me.pbUpMese.Image = CType(resources.GetObject("pbUpMese.Image"), System.Drawing.Image)
        Me.pbUpMese.Location = New System.Drawing.Point(81, 312)
        Me.pbUpMese.Name = "pbUpMese"
        Me.pbUpMese.Size = New System.Drawing.Size(74, 80)
        '
        'pbDownMese
        '
        Me.pbDownMese.Image = CType(resources.GetObject("pbDownMese.Image"), System.Drawing.Image)
        Me.pbDownMese.Location = New System.Drawing.Point(81, 445)
        Me.pbDownMese.Name = "pbDownMese"
        Me.pbDownMese.Size = New System.Drawing.Size(74, 77)
        '
        'pbUpOra
        '
        Me.pbUpOra.Image = CType(resources.GetObject("pbUpOra.Image"), System.Drawing.Image)
        Me.pbUpOra.Location = New System.Drawing.Point(248, 312)
        Me.pbUpOra.Name = "pbUpOra"
        Me.pbUpOra.Size = New System.Drawing.Size(74, 80)
        '
        'pbUpMinuti
        '
        Me.pbUpMinuti.Image = CType(resources.GetObject("pbUpMinuti.Image"), System.Drawing.Image)
        Me.pbUpMinuti.Location = New System.Drawing.Point(324, 312)
        Me.pbUpMinuti.Name = "pbUpMinuti"
        Me.pbUpMinuti.Size = New System.Drawing.Size(74, 80)
        Me.pbUpMinuti.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pbUpDurata
        '
        Me.pbUpDurata.Image = CType(resources.GetObject("pbUpDurata.Image"), System.Drawing.Image)
        Me.pbUpDurata.Location = New System.Drawing.Point(400, 312)
        Me.pbUpDurata.Name = "pbUpDurata"
        Me.pbUpDurata.Size = New System.Drawing.Size(74, 80)
        '
        'pbDownOra
        '
        Me.pbDownOra.Image = CType(resources.GetObject("pbDownOra.Image"), System.Drawing.Image)
        Me.pbDownOra.Location = New System.Drawing.Point(248, 445)
        Me.pbDownOra.Name = "pbDownOra"
        Me.pbDownOra.Size = New System.Drawing.Size(74, 77)
        '
        'pbDownMinuti
        '
        Me.pbDownMinuti.Image = CType(resources.GetObject("pbDownMinuti.Image"), System.Drawing.Image)
        Me.pbDownMinuti.Location = New System.Drawing.Point(324, 445)
        Me.pbDownMinuti.Name = "pbDownMinuti"
        Me.pbDownMinuti.Size = New System.Drawing.Size(74, 77)
        '
        'pbDownDurata
        '
        Me.pbDownDurata.Image = CType(resources.GetObject("pbDownDurata.Image"), System.Drawing.Image)
        Me.pbDownDurata.Location = New System.Drawing.Point(400, 445)
        Me.pbDownDurata.Name = "pbDownDurata"
        Me.pbDownDurata.Size = New System.Drawing.Size(74, 77)
        '
        'pbUpAnno
        '
        Me.pbUpAnno.Image = CType(resources.GetObject("pbUpAnno.Image"), System.Drawing.Image)
        Me.pbUpAnno.Location = New System.Drawing.Point(157, 312)
        Me.pbUpAnno.Name = "pbUpAnno"
        Me.pbUpAnno.Size = New System.Drawing.Size(89, 80)
        '
        'pbDownAnno
        '
        Me.pbDownAnno.Image = CType(resources.GetObject("pbDownAnno.Image"), System.Drawing.Image)
        Me.pbDownAnno.Location = New System.Drawing.Point(157, 445)
        Me.pbDownAnno.Name = "pbDownAnno"
        Me.pbDownAnno.Size = New System.Drawing.Size(89, 77)
        '
        'lbOggetto
        '
        Me.lbOggetto.BackColor = System.Drawing.Color.Black
        Me.lbOggetto.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lbOggetto.ForeColor = System.Drawing.Color.White
        Me.lbOggetto.Location = New System.Drawing.Point(12, 72)
        Me.lbOggetto.Name = "lbOggetto"
        Me.lbOggetto.Size = New System.Drawing.Size(121, 40)
        Me.lbOggetto.Text = "Subject:"
        Me.lbOggetto.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbLuogo
        '
        Me.lbLuogo.BackColor = System.Drawing.Color.Black
        Me.lbLuogo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lbLuogo.ForeColor = System.Drawing.Color.White
        Me.lbLuogo.Location = New System.Drawing.Point(12, 132)
        Me.lbLuogo.Name = "lbLuogo"
        Me.lbLuogo.Size = New System.Drawing.Size(121, 40)
        Me.lbLuogo.Text = "Location:"
        Me.lbLuogo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbStart
        '
        Me.lbStart.BackColor = System.Drawing.Color.Black
        Me.lbStart.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lbStart.ForeColor = System.Drawing.Color.White
        Me.lbStart.Location = New System.Drawing.Point(12, 190)
        Me.lbStart.Name = "lbStart"
        Me.lbStart.Size = New System.Drawing.Size(121, 40)
        Me.lbStart.Text = "Start:"
        Me.lbStart.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'pbDettagli
        '
        Me.pbDettagli.Image = CType(resources.GetObject("pbDettagli.Image"), System.Drawing.Image)
        Me.pbDettagli.Location = New System.Drawing.Point(0, 237)
        Me.pbDettagli.Name = "pbDettagli"
        Me.pbDettagli.Size = New System.Drawing.Size(480, 58)
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(192.0!, 192.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(480, 536)
        Me.Controls.Add(Me.pbDettagli)
        Me.Controls.Add(Me.lbStart)
        Me.Controls.Add(Me.lbLuogo)
        Me.Controls.Add(Me.lbOggetto)
        Me.Controls.Add(Me.pbDownAnno)
        Me.Controls.Add(Me.pbUpAnno)
        Me.Controls.Add(Me.pbDownDurata)
        Me.Controls.Add(Me.pbDownMinuti)
        Me.Controls.Add(Me.pbDownOra)
        Me.Controls.Add(Me.pbUpDurata)
        Me.Controls.Add(Me.pbUpMinuti)
        Me.Controls.Add(Me.pbUpOra)
        Me.Controls.Add(Me.pbDownMese)
        Me.Controls.Add(Me.pbUpMese)
        Me.Controls.Add(Me.pbDownGiorno)
        Me.Controls.Add(Me.pbUpGiorno)
        Me.Controls.Add(Me.lbRolDurata)
        Me.Controls.Add(Me.lbRolAnno)
        Me.Controls.Add(Me.lbRolMese)
        Me.Controls.Add(Me.lbRolMin)
        Me.Controls.Add(Me.lbRolOra)
        Me.Controls.Add(Me.lbRolGiorno)
        Me.Controls.Add(Me.lbInizio)
        Me.Controls.Add(Me.tbOggetto)
        Me.Controls.Add(Me.tbLuogo)
        Me.Controls.Add(Me.pbSfondo)
        Me.Location = New System.Drawing.Point(0, 52)
        Me.Menu = Me.mainMenu1
        Me.Name = "MainForm"
        Me.Text = "DaldeTro"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MenuFine As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAnnulla As System.Windows.Forms.MenuItem
    Friend WithEvents pbSfondo As System.Windows.Forms.PictureBox
    Friend WithEvents tbOggetto As System.Windows.Forms.TextBox
    Friend WithEvents tbLuogo As System.Windows.Forms.TextBox
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents lbInizio As System.Windows.Forms.Label
    Friend WithEvents lbRolGiorno As System.Windows.Forms.Label
    Friend WithEvents lbRolOra As System.Windows.Forms.Label
    Friend WithEvents lbRolMin As System.Windows.Forms.Label
    Friend WithEvents lbRolMese As System.Windows.Forms.Label
    Friend WithEvents lbRolAnno As System.Windows.Forms.Label
    Friend WithEvents lbRolDurata As System.Windows.Forms.Label
    Friend WithEvents pbUpGiorno As System.Windows.Forms.PictureBox
    Friend WithEvents pbDownGiorno As System.Windows.Forms.PictureBox
    Friend WithEvents pbUpMese As System.Windows.Forms.PictureBox
    Friend WithEvents pbDownMese As System.Windows.Forms.PictureBox
    Friend WithEvents pbUpOra As System.Windows.Forms.PictureBox
    Friend WithEvents pbUpMinuti As System.Windows.Forms.PictureBox
    Friend WithEvents pbUpDurata As System.Windows.Forms.PictureBox
    Friend WithEvents pbDownOra As System.Windows.Forms.PictureBox
    Friend WithEvents pbDownMinuti As System.Windows.Forms.PictureBox
    Friend WithEvents pbDownDurata As System.Windows.Forms.PictureBox
    Friend WithEvents pbUpAnno As System.Windows.Forms.PictureBox
    Friend WithEvents pbDownAnno As System.Windows.Forms.PictureBox
    Friend WithEvents lbOggetto As System.Windows.Forms.Label
    Friend WithEvents lbLuogo As System.Windows.Forms.Label
    Friend WithEvents lbStart As System.Windows.Forms.Label
    Friend WithEvents pbDettagli As System.Windows.Forms.PictureBox

End Class
End Namespace
