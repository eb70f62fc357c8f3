' Collects a new calendar appointment and saves it to the device's Pocket Outlook store. Load
' applies the texts from settings.txt (or built-in Italian defaults), sets the date to today with
' a 9:00 start and a one-hour duration, and loads the images beside the assembly. Each arrow
' picture box steps one field with wrap-around and then calls ComponiStringhe, which recomputes
' the duration split, the end time and the summary label. The Ok menu checks the subject and the
' day, then writes the appointment, while the details button opens DetailsForm modally. The
' resHide setting decides whether each exit closes or only hides the form.
Imports System
Imports System.Drawing
Imports System.Windows.Forms


Imports Microsoft.WindowsMobile.PocketOutlook


Namespace DaldeTro
Public Class MainForm

    Private StringaInizio, StringaFine As String

    ''' <summary>
    ''' Mese is zero-based (0 to 11), so every DateTime or DaysInMonth call adds 1 to it, and
    ''' MeseTesto is indexed by it directly.
    ''' </summary>
    Public Giorno, Mese As Integer
    Public MeseTestoSingolo As String
    Public Anno, Ora, Minuti As Integer
    ''' <summary>
    ''' DurataOra and DurataMinuti are filled only by ComponiStringhe, so the saved duration is
    ''' right only after that method has run at least once, which Load ensures.
    ''' </summary>
    Public DurataOra, DurataMinuti As Integer
    Public txtOggetto, txtLuogo As String
    ''' <summary>
    ''' Duration in hours, stepped by 0.5 between 0.5 and 12 by the duration arrows.
    ''' </summary>
    Private Durata As Double
    ''' <summary>
    ''' End of the appointment, wrapped past midnight, used only for the summary label.
    ''' </summary>
    Private OraFine, MinutiFine As Integer

    ''' <summary>
    ''' Image shown on the details button while it is held down.
    ''' </summary>
    Private imgBarraVerde As Bitmap

    Private Titolo As String

    ' Opzioni
    Public setDetailsOK As Boolean = False

    ''' <summary>
    ''' When True, leaving the form hides it instead of closing it.
    ''' </summary>
    Private resHide As Boolean
    Public resOkButton, resCancelButton As String
    Private resMainTitle, resSubject, resLocation, resStart, resDetails As String
    Private resDescrDetails As String
    Public resDetailsTitle, resRecurrence, resOneTime, resWeekly, resMonthly, resYearly, resAlarm, resAlarmActive, resAlarmDeactive, resMinute, resMinutes, resMsgSubject As String
    ''' <summary>
    ''' Short month names indexed by Mese; settings keys resJanuary to resDecember can overwrite
    ''' single entries.
    ''' </summary>
    Private MeseTesto() As String = New String() {"Gen", "Feb", "Mar", "Apr", "Mag", "Giu", "Lug", "Ago", "Set", "Ott", "Nov", "Dic"}
    Public resSunday, resMonday, resTuesday, resWednesday, resThursday, resFriday, resSaturday As String

    ' Bitmap
    Public bg1_set, bw1_set, bw1_unset As Bitmap
    Public bg2_set, bw2_set, bw2_unset As Bitmap
    Public bg3_set, bw3_set, bw3_unset As Bitmap
    Public bg4_set, bw4_set, bw4_unset As Bitmap

    'Necessarie per associarle alle etichette della seconda maschera
    Public chk_on, chk_off As Bitmap


    ''' <summary>
    ''' Settings are loaded before the labels are filled, so month names read from settings.txt
    ''' already show in lbRolMese. ComponiStringhe must then run so that the summary label and the
    ''' duration split are ready before the user can press Ok.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        LoadSettings()

        Giorno = System.DateTime.Now.Day
        Mese = System.DateTime.Now.Month - 1
        Anno = System.DateTime.Now.Year
        Ora = 9
        Minuti = 0
        ' One hour by default, which ComponiStringhe splits into DurataOra 1 and DurataMinuti 0.
        Durata = 1

        Me.setDetailsOK = False

        Me.lbRolGiorno.Text = Giorno.ToString
        Me.lbRolMese.Text = Me.MeseTesto(Mese)
        Me.lbRolAnno.Text = Anno.ToString
        Me.lbRolOra.Text = Ora.ToString
        Me.lbRolMin.Text = Minuti.ToString
        Me.lbRolDurata.Text = Durata.ToString & "h"

        ComponiStringhe()

        Dim path As String
        ' Images and settings are looked up in the folder that holds the running assembly.
        path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

        ' Each image is loaded only if its file exists; a missing file leaves its field Nothing
        ' and raises no error.
        If path <> "" Then
            Dim filename As String
            filename = path & "/bv_on.bmp"
            If System.IO.File.Exists(filename) Then
                Me.imgBarraVerde = New Bitmap(filename)
            End If

            filename = path & "/bg1_set.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bg1_set = New Bitmap(filename)
            End If
            filename = path & "/bw1_set.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bw1_set = New Bitmap(filename)
            End If
            filename = path & "/bw1_unset.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bw1_unset = New Bitmap(filename)
            End If

            filename = path & "/bg2_set.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bg2_set = New Bitmap(filename)
            End If
            filename = path & "/bw2_set.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bw2_set = New Bitmap(filename)
            End If
            filename = path & "/bw2_unset.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bw2_unset = New Bitmap(filename)
            End If

            filename = path & "/bg3_set.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bg3_set = New Bitmap(filename)
            End If
            filename = path & "/bw3_set.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bw3_set = New Bitmap(filename)
            End If
            filename = path & "/bw3_unset.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bw3_unset = New Bitmap(filename)
            End If

            filename = path & "/bg4_set.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bg4_set = New Bitmap(filename)
            End If
            filename = path & "/bw4_set.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bw4_set = New Bitmap(filename)
            End If
            filename = path & "/bw4_unset.bmp"
            If System.IO.File.Exists(filename) Then
                Me.bw4_unset = New Bitmap(filename)
            End If

            filename = path & "/chk_on.bmp"
            If System.IO.File.Exists(filename) Then
                Me.chk_on = New Bitmap(filename)
            End If
            filename = path & "/chk_off.bmp"
            If System.IO.File.Exists(filename) Then
                Me.chk_off = New Bitmap(filename)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Cancel saves nothing; with resHide set, the form instance and the values typed into it stay
    ''' alive.
    ''' </summary>
    Private Sub MenuAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAnnulla.Click

        If Me.resHide = False Then
            Me.Close()
        Else
            Me.Hide()
        End If

    End Sub

    Private Sub MenuFine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFine.Click

        ' An empty subject shows resMsgSubject and leaves the form open.
        If Me.tbOggetto.Text = "" Then
            MessageBox.Show(resMsgSubject, "GecoNewCal")
            Exit Sub
        End If
        ' A day that the month does not have, such as 31 April, saves nothing and keeps the form
        ' open.
        If Me.Giorno > DateTime.DaysInMonth(Me.Anno, Me.Mese + 1) Then
            Exit Sub
        End If

        ' The start is built from the spinner fields, and the duration from the split that
        ' ComponiStringhe made. The reminder is switched off, and Update writes the new item to
        ' the store.
        Dim session As New OutlookSession()
        Dim app As Appointment
        app = session.Appointments.Items.AddNew()
        app.Subject = Me.tbOggetto.Text
        app.Location = Me.tbLuogo.Text
        app.Start = New DateTime(Me.Anno, Me.Mese + 1, Me.Giorno, Me.Ora, Me.Minuti, 0)
        app.Duration = New TimeSpan(Me.DurataOra, Me.DurataMinuti, 0)
        app.ReminderSet = False
        app.Update()

        If Me.resHide = False Then
            Me.Close()
        Else
            Me.Hide()
        End If

    End Sub

    ''' <summary>
    ''' The soft input panel is enabled only while the subject or location box has focus, and the
    ''' LostFocus handlers disable it again.
    ''' </summary>
    Private Sub tbOggetto_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbOggetto.GotFocus

        Me.InputPanel1.Enabled = True

    End Sub

    Private Sub tbOggetto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbOggetto.KeyDown

        ' Up from the subject wraps round to the day arrow, and Down moves to the location box.
        If e.KeyCode = Keys.Up Then
            Me.pbUpGiorno.Focus()
        End If

        If e.KeyCode = Keys.Down Then
            Me.tbLuogo.Focus()
        End If

    End Sub

    Private Sub tbOggetto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbOggetto.LostFocus

        Me.InputPanel1.Enabled = False

    End Sub

    Private Sub tbLuogo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLuogo.GotFocus

        Me.InputPanel1.Enabled = True

    End Sub

    Private Sub tbLuogo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbLuogo.KeyDown

        ' Down from the location moves on to the day arrow, and Up goes back to the subject.
        If e.KeyCode = Keys.Down Then
            Me.pbUpGiorno.Focus()
        End If

        If e.KeyCode = Keys.Up Then
            Me.tbOggetto.Focus()
        End If

    End Sub

    Private Sub tbLuogo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLuogo.LostFocus

        Me.InputPanel1.Enabled = False

    End Sub

    ''' <summary>
    ''' Rebuilds the summary shown in lbInizio from the current fields. Every spinner calls it after
    ''' changing a value.
    ''' </summary>
    Private Sub ComponiStringhe()

        Dim MinString As String
        ' Minutes move in steps of 5 from 0 to 55, so only 0 and 5 have a single digit and need
        ' padding.
        If Me.Minuti = 0 Then
            MinString = "00"
        Else
            If Me.Minuti = 5 Then
                MinString = "05"
            Else
                MinString = Me.Minuti.ToString
            End If
        End If

        Dim MeseString As String
        If Mese + 1 < 10 Then
            ' Str puts a leading space before a positive number, so Trim is needed before padding.
            ' For example, Mese 2 gives "03".
            MeseString = "0" & Trim(Str(Mese + 1))
        Else
            MeseString = Trim(Str(Mese + 1))
        End If

        ' Splits the half-hour duration into whole hours and minutes. For example, Durata 1.5
        ' gives DurataOra 1 and DurataMinuti 30, which is the TimeSpan that MenuFine saves.
        Me.DurataOra = Int(Me.Durata)
        Me.DurataMinuti = (Me.Durata - Me.DurataOra) * 60
        Me.OraFine = Me.Ora + Me.DurataOra
        Me.MinutiFine = Me.Minuti + Me.DurataMinuti

        ' Carries minutes into the hour. For example, 23:45 plus 1.5 hours gives OraFine 24 and
        ' MinutiFine 75, then 15 and 25, and the next step turns that into 1, so the label reads
        ' 1:15.
        If Me.MinutiFine >= 60 Then
            Me.MinutiFine = Me.MinutiFine - 60
            Me.OraFine = Me.OraFine + 1
        End If

        If Me.OraFine >= 24 Then Me.OraFine = Me.OraFine - 24

        Dim MinStringFine As String
        ' MinutiFine is a start minute plus 0 or 30, so it is also a multiple of 5 below 60, and
        ' the same two padding cases are enough.
        If Me.MinutiFine = 0 Then
            MinStringFine = "00"
        Else
            If Me.MinutiFine = 5 Then
                MinStringFine = "05"
            Else
                MinStringFine = Me.MinutiFine.ToString
            End If
        End If

        Me.MeseTestoSingolo = Me.MeseTesto(Mese)

        ' The text has the form day/month/year, start - end. For example, day 5 of the third month
        ' from 9:00 for one hour shows "5/03/…, 9:00 - 10:00".
        Me.StringaInizio = Me.Giorno.ToString & "/" & MeseString & "/" & _
                            Me.Anno.ToString & ", " & _
                            Me.Ora.ToString & ":" & MinString & " - " & _
                            Me.OraFine.ToString & ":" & MinStringFine

        Me.lbInizio.Text = Me.StringaInizio

    End Sub

    ''' <summary>
    ''' The day wraps between 1 and 31 whatever the month, so an impossible day such as 30 in the
    ''' second month can be chosen here. It is caught only when saving or opening the details.
    ''' </summary>
    Private Sub pbDownGiorno_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbDownGiorno.MouseDown

        If Me.Giorno > 1 Then
            Me.Giorno -= 1
        Else
            Me.Giorno = 31
        End If
        Me.lbRolGiorno.Text = Me.Giorno.ToString

        ComponiStringhe()

    End Sub

    Private Sub pbUpGiorno_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbUpGiorno.MouseDown

        If Me.Giorno <= 30 Then
            Me.Giorno += 1
        Else
            Me.Giorno = 1
        End If
        Me.lbRolGiorno.Text = Me.Giorno.ToString

        ComponiStringhe()

    End Sub

    ''' <summary>
    ''' Steps the month index from 0 to 11, wrapping at both ends, and shows the name from
    ''' MeseTesto.
    ''' </summary>
    Private Sub pbUpMese_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbUpMese.MouseDown

        If Me.Mese <= 10 Then
            Me.Mese += 1
        Else
            Me.Mese = 0
        End If
        Me.lbRolMese.Text = Me.MeseTesto(Me.Mese)

        ComponiStringhe()

    End Sub

    Private Sub pbDownMese_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbDownMese.MouseDown

        If Me.Mese > 0 Then
            Me.Mese -= 1
        Else
            Me.Mese = 11
        End If
        Me.lbRolMese.Text = Me.MeseTesto(Me.Mese)

        ComponiStringhe()

    End Sub

    ''' <summary>
    ''' The year arrows cycle only through 2000 to 2015. A year loaded from the clock that lies
    ''' above the range jumps to 2000 on the first up press.
    ''' </summary>
    Private Sub pbUpAnno_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbUpAnno.MouseDown

        If Me.Anno < 2015 Then
            Me.Anno += 1
        Else
            Me.Anno = 2000
        End If
        Me.lbRolAnno.Text = Me.Anno.ToString

        ComponiStringhe()

    End Sub

    Private Sub pbDownAnno_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbDownAnno.MouseDown

        If Me.Anno > 2000 Then
            Me.Anno -= 1
        Else
            Me.Anno = 2015
        End If
        Me.lbRolAnno.Text = Me.Anno.ToString

        ComponiStringhe()

    End Sub

    ''' <summary>
    ''' The hour wraps from 23 back to 0, and the down arrow goes from 0 to 23.
    ''' </summary>
    Private Sub pbUpOra_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbUpOra.MouseDown

        If Me.Ora <= 22 Then
            Me.Ora += 1
        Else
            Me.Ora = 0
        End If
        Me.lbRolOra.Text = Me.Ora.ToString

        ComponiStringhe()

    End Sub

    Private Sub pbDownOra_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbDownOra.MouseDown

        If Me.Ora >= 1 Then
            Me.Ora -= 1
        Else
            Me.Ora = 23
        End If
        Me.lbRolOra.Text = Me.Ora.ToString

        ComponiStringhe()

    End Sub

    ''' <summary>
    ''' Minutes rise by 5 and wrap from 55 to 0. The padded text goes to the spinner label, and
    ''' ComponiStringhe rebuilds the summary.
    ''' </summary>
    Private Sub pbUpMinuti_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbUpMinuti.MouseDown

        If Me.Minuti <= 50 Then
            Me.Minuti += 5
        Else
            Me.Minuti = 0
        End If
        Dim MinString As String
        If Me.Minuti = 0 Then
            MinString = "00"
        Else
            If Me.Minuti = 5 Then
                MinString = "05"
            Else
                MinString = Me.Minuti.ToString
            End If
        End If
        Me.lbRolMin.Text = MinString

        ComponiStringhe()

    End Sub

    ''' <summary>
    ''' Minutes fall by 5 and wrap from 0 to 55.
    ''' </summary>
    Private Sub pbDownMinuti_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbDownMinuti.MouseDown

        If Me.Minuti >= 5 Then
            Me.Minuti = Me.Minuti - 5
        Else
            Me.Minuti = 55
        End If
        Dim MinString As String
        If Me.Minuti = 0 Then
            MinString = "00"
        Else
            If Me.Minuti = 5 Then
                MinString = "05"
            Else
                MinString = Me.Minuti.ToString
            End If
        End If
        Me.lbRolMin.Text = MinString

        ComponiStringhe()

    End Sub

    ''' <summary>
    ''' Above 11.5 hours the duration wraps to 0.5, so 12 is the largest value.
    ''' </summary>
    Private Sub pbUpDurata_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbUpDurata.MouseDown

        If Me.Durata <= 11.5 Then
            Me.Durata += 0.5
        Else
            Me.Durata = 0.5
        End If
        Me.lbRolDurata.Text = Me.Durata.ToString & "h"

        ComponiStringhe()

    End Sub

    ''' <summary>
    ''' Below 1 hour the duration wraps to 12, so pressing down at 0.5 gives 12.
    ''' </summary>
    Private Sub pbDownDurata_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbDownDurata.MouseDown

        If Me.Durata >= 1 Then
            Me.Durata -= 0.5
        Else
            Me.Durata = 12
        End If
        Me.lbRolDurata.Text = Me.Durata.ToString & "h"

        ComponiStringhe()

    End Sub

    ''' <summary>
    ''' Press half of the details button: it requires a subject, copies the subject and location
    ''' into the public txtOggetto and txtLuogo, and shows the pressed image. MouseUp then opens the
    ''' dialog.
    ''' </summary>
    Private Sub pbDettagli_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbDettagli.MouseDown

        If Me.tbOggetto.Text = "" Then
            MessageBox.Show(resMsgSubject, "GecoNewCal")
            Me.tbOggetto.Focus()
            Exit Sub
        End If

        Me.txtOggetto = Me.tbOggetto.Text
        Me.txtLuogo = Me.tbLuogo.Text

        Me.pbDettagli.Focus()
        Me.pbDettagli.Image = Me.imgBarraVerde

    End Sub

    ''' <summary>
    ''' After the modal dialog returns, the form leaves as if Ok had been pressed, but only when
    ''' setDetailsOK is True. The unpressed image bn_off.bmp is reloaded from disk each time.
    ''' </summary>
    Private Sub pbDettagli_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbDettagli.MouseUp

        ' The details build the start date too, so a day that the month does not have keeps them
        ' closed.
        If Me.Giorno <= DateTime.DaysInMonth(Me.Anno, Me.Mese + 1) Then
            DetailsForm.ShowDialog()
        End If

        If Me.setDetailsOK = True Then
            If Me.resHide = False Then
                Me.Close()
            Else
                Me.Hide()
            End If
        End If

        Dim path As String
        path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

        If path <> "" Then
            Dim filename As String
            filename = path & "/bn_off.bmp"
            If System.IO.File.Exists(filename) Then
                Me.pbDettagli.Image = New Bitmap(filename)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws the localized title and its smaller description over the button image, with 25 pixels
    ''' of space on the left.
    ''' </summary>
    Private Sub pbDettagli_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbDettagli.Paint

        Dim g As Graphics = e.Graphics
        Dim font As Font
        Dim brush As SolidBrush

        font = New Font("Tahoma", 10, FontStyle.Regular)
        brush = New SolidBrush(Color.White)
        g.DrawString(Me.resDetails, font, brush, 25.0F, 2.0F)
        font.Dispose()
        brush.Dispose()

        font = New Font("Tahoma", 7, FontStyle.Regular)
        brush = New SolidBrush(Color.Silver)
        g.DrawString(Me.resDescrDetails, font, brush, 25.0F, 32.0F)
        font.Dispose()
        brush.Dispose()

    End Sub

    ''' <summary>
    ''' Centres the title on x = 240. For example, a title 100 pixels wide is drawn from x = 190.
    ''' </summary>
    Private Sub pbSfondo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbSfondo.Paint

        Dim g As Graphics = e.Graphics
        Dim font As Font
        Dim brush As SolidBrush

        font = New Font("HelveticaNeue LT 35 Thin", 15, FontStyle.Regular)
        brush = New SolidBrush(Color.White)
        Dim dimStringa As SizeF = g.MeasureString(Me.Titolo, font)
        g.DrawString(Me.Titolo, font, brush, 240.0F - dimStringa.Width / 2, 7.0F)
        font.Dispose()
        brush.Dispose()

    End Sub

    ''' <summary>
    ''' Fills the res* texts either from settings.txt, one key per line, or from the built-in
    ''' Italian defaults when the file is absent. With a file, any key that the file lacks keeps its
    ''' earlier value. In both cases the form's fixed labels, menu texts and title are then set from
    ''' those fields.
    ''' </summary>
    Private Sub LoadSettings()

        Dim path As String
        path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

        If path <> "" Then

            Dim filename As String
            filename = path & "/settings.txt"

            If System.IO.File.Exists(filename) Then
                Dim objReader As System.IO.StreamReader = System.IO.File.OpenText(filename)
                Dim record As Object

                Try
                    ' Blank lines are skipped here, and each other line goes to ParseKeys.
                    While objReader.Peek() >= 0
                        record = objReader.ReadLine()
                        If record <> "" Then
                            Me.ParseKeys(record)
                        End If
                    End While
                Finally
                    ' The reader is closed in Finally, so an exception while parsing still
                    ' releases the file.
                    objReader.Close()
                End Try
            Else
                ' Defaults used only when no settings file exists. A file that exists replaces all
                ' of them with what it contains.
                Me.resHide = False
                Me.resOkButton = "Ok"
                Me.resCancelButton = "Annulla"
                Me.resMainTitle = "Nuovo appuntamento"
                Me.resSubject = "Oggetto:"
                Me.resLocation = "Luogo:"
                Me.resStart = "Inizio:"
                Me.resDetails = "Dettagli"
                Me.resDescrDetails = "Ricorrenza, allarme"
                Me.resDetailsTitle = "Impostazioni"
                Me.resRecurrence = "Ricorrenza"
                Me.resOneTime = "Una volta"
                Me.resWeekly = "Ogni settimana"
                Me.resMonthly = "Ogni mese, il giorno"
                Me.resYearly = "Ogni anno, il giorno"
                Me.resAlarm = "Allarme"
                Me.resAlarmActive = "Attivato"
                Me.resAlarmDeactive = "Disattivato"
                Me.resMinute = "minuto"
                Me.resMinutes = "minuti"
                Me.resMsgSubject = "Inserire l'oggetto dell'appuntamento."
            End If
        End If

        Me.lbOggetto.Text = Me.resSubject
        Me.lbLuogo.Text = Me.resLocation
        Me.lbStart.Text = Me.resStart
        Me.MenuFine.Text = Me.resOkButton
        Me.MenuAnnulla.Text = Me.resCancelButton
        Me.Titolo = Me.resMainTitle

    End Sub

    ''' <summary>
    ''' Handles one settings line of the form key = value. Lines starting with # are skipped, and
    ''' unknown keys change nothing. A repeated key overwrites the earlier value, so the last line
    ''' wins.
    ''' </summary>
    Private Sub ParseKeys(ByVal [record] As String)

        If record(0) = "#" Or record(0) = "" Then Return

        [record].Trim()

        ' Begin parsing the record text and find the key name
        Dim i As Integer
        Dim keyName As String = ""
        Dim keyValue As String = ""
        ' The key name is every non-space character before the first equal sign. For example, "res
        ' Ok Button = x" gives resOkButton.
        For i = 0 To [record].Length - 1
            ' if we find an equal sign then the key name has been found
            If [record](i) = "=" Then
                Exit For
            End If
            ' any character other than a space is a component of the key name
            If [record](i) <> " " Then
                keyName = keyName & [record](i)
            End If
        Next

        ' A line without an equal sign holds no key and is skipped.
        If i = [record].Length Then Return

        ' Retrieve the substring that follows the equal sign and parse and load its value
        keyValue = LoadKeyValue([record].Substring(i + 1))

        ' Map the value to a property
        Select Case keyName
            Case "resHide"
                ' Only "false" in any letter case turns hiding off; every other value, including
                ' an empty one, turns it on.
                If keyValue.ToLower = "false" Then
                    Me.resHide = False
                Else
                    Me.resHide = True
                End If
            Case "resOkButton"
                resOkButton = keyValue
            Case "resCancelButton"
                resCancelButton = keyValue
            Case "resMainTitle"
                resMainTitle = keyValue
            Case "resSubject"
                resSubject = keyValue
            Case "resLocation"
                resLocation = keyValue
            Case "resStart"
                resStart = keyValue
            Case "resDetails"
                resDetails = keyValue
            Case "resDescrDetails"
                resDescrDetails = keyValue

            Case "resDetailsTitle"
                resDetailsTitle = keyValue

            Case "resRecurrence"
                resRecurrence = keyValue
            Case "resOneTime"
                resOneTime = keyValue
            Case "resWeekly"
                resWeekly = keyValue
            Case "resMonthly"
                resMonthly = keyValue
            Case "resYearly"
                resYearly = keyValue

            Case "resAlarm"
                resAlarm = keyValue
            Case "resAlarmActive"
                resAlarmActive = keyValue
            Case "resAlarmDeactive"
                resAlarmDeactive = keyValue
            Case "resMinute"
                resMinute = keyValue
            Case "resMinutes"
                resMinutes = keyValue

            Case "resMsgSubject"
                resMsgSubject = keyValue


            ' Month keys replace single entries of MeseTesto, which feeds the month label and
            ' MeseTestoSingolo.
            Case "resJanuary"
                Me.MeseTesto(0) = keyValue
            Case "resFebruary"
                Me.MeseTesto(1) = keyValue
            Case "resMarch"
                Me.MeseTesto(2) = keyValue
            Case "resApril"
                Me.MeseTesto(3) = keyValue
            Case "resMay"
                Me.MeseTesto(4) = keyValue
            Case "resJune"
                Me.MeseTesto(5) = keyValue
            Case "resJuly"
                Me.MeseTesto(6) = keyValue
            Case "resAugust"
                Me.MeseTesto(7) = keyValue
            Case "resSeptember"
                Me.MeseTesto(8) = keyValue
            Case "resOctober"
                Me.MeseTesto(9) = keyValue
            Case "resNovember"
                Me.MeseTesto(10) = keyValue
            Case "resDecember"
                Me.MeseTesto(11) = keyValue

            Case "resSunday"
                resSunday = keyValue
            Case "resMonday"
                resMonday = keyValue
            Case "resTuesday"
                resTuesday = keyValue
            Case "resWednesday"
                resWednesday = keyValue
            Case "resThursday"
                resThursday = keyValue
            Case "resFriday"
                resFriday = keyValue
            Case "resSaturday"
                resSaturday = keyValue

        End Select

    End Sub

    ''' <summary>
    ''' Drops every double quote anywhere in the text, not only the outer ones, and then trims the
    ''' ends; spaces inside the value stay. For example, the text after "=" in ` resOkButton = "Ok
    ''' go" ` gives Ok go.
    ''' </summary>
    Private Function LoadKeyValue(ByVal subRecord As String) As String
        ' subrecord contains the substring following the equals sign, which is the key value
        ' as literal text it's probably enclosed within double quotes, which we don't want
        ' and we also need to carefully remove any spaces and other leading/trailing cruft

        Dim i As Integer
        Dim keyValue As String = ""
        For i = 0 To subRecord.Length - 1
            If subRecord(i) <> """" Then
                keyValue = keyValue & subRecord(i)
            End If
        Next
        Return keyValue.Trim()
    End Function

End Class
End Namespace
