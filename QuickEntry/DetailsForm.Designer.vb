Namespace DaldeTro
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DetailsForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DetailsForm))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuOk = New System.Windows.Forms.MenuItem()
        Me.MenuCancel = New System.Windows.Forms.MenuItem()
        Me.pbSfondo = New System.Windows.Forms.PictureBox()
        Me.pbOpt1 = New System.Windows.Forms.PictureBox()
        Me.pbOpt2 = New System.Windows.Forms.PictureBox()
        Me.pbOpt3 = New System.Windows.Forms.PictureBox()
        Me.pbOpt4 = New System.Windows.Forms.PictureBox()
        Me.comboAllarme = New System.Windows.Forms.ComboBox()
        Me.pbCheck = New System.Windows.Forms.PictureBox()
        Me.lbTextAllarme = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuOk)
        Me.mainMenu1.MenuItems.Add(Me.MenuCancel)
        '
        'MenuOk
        '
        Me.MenuOk.Text = "Ok"
        '
        'MenuCancel
        '
        Me.MenuCancel.Text = "Cancel"
        '
        'pbSfondo
        '
        Me.pbSfondo.Image = CType(resources.GetObject("pbSfondo.Image"), System.Drawing.Image)
        Me.pbSfondo.Location = New System.Drawing.Point(0, 0)
        Me.pbSfondo.Name = "pbSfondo"
        Me.pbSfondo.Size = New System.Drawing.Size(480, 536)
        '
        'pbOpt1
        '
        Me.pbOpt1.Location = New System.Drawing.Point(0, 97)
        Me.pbOpt1.Name = "pbOpt1"
        Me.pbOpt1.Size = New System.Drawing.Size(480, 81)
        '
        'pbOpt2
        '
        Me.pbOpt2.Location = New System.Drawing.Point(0, 177)
        Me.pbOpt2.Name = "pbOpt2"
        Me.pbOpt2.Size = New System.Drawing.Size(480, 81)
        '
        'pbOpt3
        '
        Me.pbOpt3.Location = New System.Drawing.Point(0, 257)
        Me.pbOpt3.Name = "pbOpt3"
        Me.pbOpt3.Size = New System.Drawing.Size(480, 81)
        '
        'pbOpt4
        '
        Me.pbOpt4.Location = New System.Drawing.Point(0, 337)
        Me.pbOpt4.Name = "pbOpt4"
        Me.pbOpt4.Size = New System.Drawing.Size(480, 81)
        '
        'comboAllarme
        '
        Me.comboAllarme.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Bold)
        Me.comboAllarme.Location = New System.Drawing.Point(239, 472)
        Me.comboAllarme.Name = "comboAllarme"
        Me.comboAllarme.Size = New System.Drawing.Size(225, 48)
        Me.comboAllarme.TabIndex = 5
        '
        'pbCheck
        '
        Me.pbCheck.Location = New System.Drawing.Point(14, 468)
        Me.pbCheck.Name = "pbCheck"
        Me.pbCheck.Size = New System.Drawing.Size(60, 54)
        '
        'lbTextAllarme
        '
        Me.lbTextAllarme.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.lbTextAllarme.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lbTextAllarme.Location = New System.Drawing.Point(82, 478)
        Me.lbTextAllarme.Name = "lbTextAllarme"
        Me.lbTextAllarme.Size = New System.Drawing.Size(135, 37)
        '
        'DetailsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(192.0!, 192.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 536)
        Me.Controls.Add(Me.lbTextAllarme)
        Me.Controls.Add(Me.pbCheck)
        Me.Controls.Add(Me.comboAllarme)
        Me.Controls.Add(Me.pbOpt4)
        Me.Controls.Add(Me.pbOpt3)
        Me.Controls.Add(Me.pbOpt2)
        Me.Controls.Add(Me.pbOpt1)
        Me.Controls.Add(Me.pbSfondo)
        Me.Location = New System.Drawing.Point(0, 52)
        Me.Menu = Me.mainMenu1
        Me.Name = "DetailsForm"
        Me.Text = "DaldeTro"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pbSfondo As System.Windows.Forms.PictureBox
    Private mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuOk As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents pbOpt1 As System.Windows.Forms.PictureBox
    Friend WithEvents pbOpt2 As System.Windows.Forms.PictureBox
    Friend WithEvents pbOpt3 As System.Windows.Forms.PictureBox
    Friend WithEvents pbOpt4 As System.Windows.Forms.PictureBox
    Friend WithEvents comboAllarme As System.Windows.Forms.ComboBox
    Friend WithEvents pbCheck As System.Windows.Forms.PictureBox
    Friend WithEvents lbTextAllarme As System.Windows.Forms.Label
End Class
End Namespace
