' This dialog finishes creating a Pocket Outlook appointment. The subject, location, date, time
' and duration come from shared members of MainForm, and the recurrence and reminder are chosen
' here. Four picture boxes behave as a radio group: MouseDown shows a pressed image, and MouseUp
' shows the set image, resets the previously chosen box and records the choice in
' OptRecSelezionata. A fifth picture box toggles the reminder and enables its minutes combo. OK
' builds and saves the appointment with Update, raises MainForm.setDetailsOK and closes; Cancel
' only closes.
Imports Microsoft.WindowsMobile.PocketOutlook

Namespace DaldeTro
Public Class DetailsForm

    ''' <summary>
    ''' Pixel positions used by the Paint handlers: the X of the background headings, the X and Y of
    ''' the text inside each option box, and the base Y that the background headings are offset
    ''' from.
    ''' </summary>
    Private Const lbTitolo_X As Integer = 16
    Private Const lbCampi_X As Integer = 85
    Private Const lbIntervallo_Y As Integer = 25
    Private Const lbOffset_Y As Integer = 37

    ''' <summary>
    ''' Pause in every MouseUp handler that keeps the pressed image on screen before the set image
    ''' replaces it; the sleep blocks the UI thread for that time.
    ''' </summary>
    Private Const DURATA_SELEZIONE_OFF As Integer = 150 'ms

    Private lbRicorrenza, lbUnaVolta, lbOgniSettimana, lbOgniMese, lbOgniAnno As String
    Private lbAllarme, lbTitolo As String
    Private txtAllarmeON, txtAllarmeOFF As String

    ''' <summary>
    ''' Chosen recurrence, 1 once, 2 weekly, 3 monthly, 4 yearly. MenuOk_Click reads it to pick the
    ''' pattern, and each MouseUp handler reads it to know which previous box to switch back to its
    ''' unset image.
    ''' </summary>
    Private OptRecSelezionata As Integer = 1
    ''' <summary>
    ''' Reminder toggle flipped by pbCheck_MouseDown; while False the combo stays disabled and
    ''' MenuOk_Click clears ReminderSet.
    ''' </summary>
    Private chkAllarme As Boolean = False

    ''' <summary>
    ''' Every load restores the defaults: option 1 shown as set, the reminder off with its combo
    ''' disabled, and the first combo entry selected.
    ''' </summary>
    Private Sub DetailsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        pbOpt1.Image = MainForm.bw1_set
        pbOpt2.Image = MainForm.bw2_unset
        pbOpt3.Image = MainForm.bw3_unset
        pbOpt4.Image = MainForm.bw4_unset

        pbCheck.Image = MainForm.chk_off

        ' Items are added only while the combo is empty, so loading the form again does not
        ' duplicate them; their order must match the index-to-minutes mapping in MenuOk_Click.
        If comboAllarme.Items.Count = 0 Then
            comboAllarme.Items.Add("1 " + MainForm.resMinute)
            comboAllarme.Items.Add("5 " + MainForm.resMinutes)
            comboAllarme.Items.Add("15 " + MainForm.resMinutes)
            comboAllarme.Items.Add("30 " + MainForm.resMinutes)
            comboAllarme.Items.Add("45 " + MainForm.resMinutes)
        End If

        pbOpt1.Focus()
        OptRecSelezionata = 1
        chkAllarme = False
        comboAllarme.Enabled = False

        'seleziono il primo valore (1 minuto)
        comboAllarme.SelectedIndex = 0

        'carico le risorse
        lbRicorrenza = MainForm.resRecurrence
        lbAllarme = MainForm.resAlarm
        lbTitolo = MainForm.resDetailsTitle

        txtAllarmeON = MainForm.resAlarmActive
        txtAllarmeOFF = MainForm.resAlarmDeactive

        'Modifichiamo i testi dei pulsanti del menu
        MenuOk.Text = MainForm.resOkButton
        MenuCancel.Text = MainForm.resCancelButton
        ' The label starts with the deactivated text so that it agrees with chkAllarme being
        ' False.
        lbTextAllarme.Text = MainForm.resAlarmDeactive
    End Sub

    Private Sub MenuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds the appointment in the order start, duration, recurrence, reminder, then saves it;
    ''' any exception thrown before Update leaves the calendar, the flag and the form unchanged.
    ''' </summary>
    Private Sub MenuOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOk.Click

        Dim MeetingOutlook As OutlookSession
        Dim NewAppointment As Appointment

        MeetingOutlook = New OutlookSession
        ' AddNew only creates the item; nothing is stored in the calendar until Update is called
        ' after all fields are set.
        NewAppointment = MeetingOutlook.Appointments.Items.AddNew

        NewAppointment.Subject = MainForm.txtOggetto
        NewAppointment.Location = MainForm.txtLuogo

        With NewAppointment
            ' MainForm.Mese is used as zero-based, so Mese 0 becomes January; an impossible date
            ' such as day 31 in a 30-day month makes this constructor throw
            ' ArgumentOutOfRangeException.
            .Start = New DateTime(MainForm.Anno, MainForm.Mese + 1, MainForm.Giorno, MainForm.Ora, MainForm.Minuti, 0)
            .Duration = New TimeSpan(MainForm.DurataOra, _
                                    MainForm.DurataMinuti, 0)

            ' Scelta Ricorrenza
            Dim NewAppointmentRecurrence As AppointmentRecurrence

            ' Case 1 leaves RecurrencePattern untouched, so the appointment occurs only once.
            Select Case OptRecSelezionata
                Case 1
                    ' Non specificare una Ricorrenza

                Case 2
                    ' Evento Settimanale
                    NewAppointmentRecurrence = .RecurrencePattern
                    NewAppointmentRecurrence.RecurrenceType = RecurrenceType.Weekly

                    ' DayOfWeek numbers run from Sunday = 0 to Saturday = 6, so each case sets the
                    ' one-day mask matching the start; for example, a start on a Wednesday repeats
                    ' every Wednesday.
                    Select Case .Start.DayOfWeek
                        Case 0
                            NewAppointmentRecurrence.DaysOfWeekMask = DaysOfWeek.Sunday
                        Case 1
                            NewAppointmentRecurrence.DaysOfWeekMask = DaysOfWeek.Monday
                        Case 2
                            NewAppointmentRecurrence.DaysOfWeekMask = DaysOfWeek.Tuesday
                        Case 3
                            NewAppointmentRecurrence.DaysOfWeekMask = DaysOfWeek.Wednesday
                        Case 4
                            NewAppointmentRecurrence.DaysOfWeekMask = DaysOfWeek.Thursday
                        Case 5
                            NewAppointmentRecurrence.DaysOfWeekMask = DaysOfWeek.Friday
                        Case 6
                            NewAppointmentRecurrence.DaysOfWeekMask = DaysOfWeek.Saturday

                    End Select

                    NewAppointmentRecurrence.NoEndDate = True
                Case 3
                    ' Evento Mensile
                    NewAppointmentRecurrence = .RecurrencePattern
                    NewAppointmentRecurrence.RecurrenceType = RecurrenceType.Monthly
                    ' Monthly repeats fall on the start's day of the month and have no end date.
                    NewAppointmentRecurrence.DayOfMonth = MainForm.Giorno
                    'Nessuna data di termine per la ricorrenza.
                    NewAppointmentRecurrence.NoEndDate = True

                Case 4
                    ' Evento Annuale
                    NewAppointmentRecurrence = .RecurrencePattern
                    NewAppointmentRecurrence.RecurrenceType = RecurrenceType.Yearly
                    NewAppointmentRecurrence.DayOfMonth = MainForm.Giorno
                    ' MonthOfYear is one-based like DateTime, hence the same +1 used for Start.
                    NewAppointmentRecurrence.MonthOfYear = MainForm.Mese + 1
                    'Nessuna data di termine per la ricorrenza.
                    NewAppointmentRecurrence.NoEndDate = True
            End Select


            'Scelta Promemoria (allarme)
            If chkAllarme = True Then
                .ReminderSet = True
                ' minuti stays 0 if no combo entry is selected (index -1), which puts the reminder
                ' at the start time itself.
                Dim minuti = 0

                ' Indexes follow the entries added in Load; for example, index 2 gives a reminder
                ' 15 minutes before the start.
                Select Case comboAllarme.SelectedIndex
                    Case 0
                        minuti = 1
                    Case 1
                        minuti = 5
                    Case 2
                        minuti = 15
                    Case 3
                        minuti = 30
                    Case 4
                        minuti = 45
                End Select

                .ReminderMinutesBeforeStart = minuti

            Else
                .ReminderSet = False
            End If

        End With

        ' Inserisci e salva il nuovo appuntamento nel calendario.
        NewAppointment.Update()

        'Comunica alla pagina di MainForm che la parte di Dettagli è stata completata
        MainForm.setDetailsOK = True

        ' Reached only after Update has succeeded and MainForm.setDetailsOK has been set to True.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Draws the recurrence and alarm headings at the left, and the title horizontally centred near
    ''' the top, onto the background picture box.
    ''' </summary>
    Private Sub pbSfondo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbSfondo.Paint
        Dim tmpGiorno = CStr(DateTime.Now.Day)
        Dim tmpMese = CStr(DateTime.Now.Month() - 1)

        Dim BackBrush As SolidBrush
        Dim Font As Drawing.Font
        Dim gz As Drawing.Graphics

        gz = e.Graphics
        Font = New Font("Tahoma", 10, Drawing.FontStyle.Regular)
        BackBrush = New SolidBrush(Color.Black)

        'scrivo la ricorrenza ed allarme
        gz.DrawString(lbRicorrenza, Font, BackBrush, lbTitolo_X, lbOffset_Y + 21)
        ' With lbOffset_Y at 37, the recurrence heading lands at y = 58 and the alarm heading at y
        ' = 417.
        gz.DrawString(lbAllarme, Font, BackBrush, lbTitolo_X, lbOffset_Y + 380)
        Font.Dispose()

        ' The title font replaces the disposed heading font; the same brush is kept until the
        ' title has been drawn.
        Font = New Font("HelveticaNeue LT 35 Thin", 15, Drawing.FontStyle.Regular)
        Dim mysize = gz.MeasureString(lbTitolo, Font)


        'cerco il centro dello schermo
        gz.DrawString(lbTitolo, Font, BackBrush, 240 - mysize.Width / 2, 7)
        Font.Dispose()
        BackBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Shows only the pressed look; the choice is committed on MouseUp.
    ''' </summary>
    Private Sub pbOpt1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbOpt1.MouseDown
        pbOpt1.Image = MainForm.bg1_set
        pbOpt1.Focus()
    End Sub

    ''' <summary>
    ''' Commits option 1. Only the box that was set before is switched back to its unset image and
    ''' invalidated so its label is redrawn; pressing the option that is already chosen matches no
    ''' case and resets nothing.
    ''' </summary>
    Private Sub pbOpt1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbOpt1.MouseUp
        System.Threading.Thread.Sleep(DURATA_SELEZIONE_OFF) 'ritardo in ms 
        pbOpt1.Image = MainForm.bw1_set
        Select Case OptRecSelezionata
            Case 2
                pbOpt2.Image = MainForm.bw2_unset
                pbOpt2.Invalidate()
            Case 3
                pbOpt3.Image = MainForm.bw3_unset
                pbOpt3.Invalidate()
            Case 4
                pbOpt4.Image = MainForm.bw4_unset
                pbOpt4.Invalidate()
        End Select
        OptRecSelezionata = 1
    End Sub

    ''' <summary>
    ''' Text is drawn over the box image on every repaint, so it is redrawn whenever MouseUp changes
    ''' the image and invalidates the box.
    ''' </summary>
    Private Sub pbOpt1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbOpt1.Paint
        Dim gz = e.Graphics
        Dim Font = New Font("Tahoma", 10, Drawing.FontStyle.Regular)
        Dim BackBrush = New SolidBrush(Color.Black)

        ' mostro la scelta: UNA VOLTA
        lbUnaVolta = MainForm.resOneTime
        gz.DrawString(lbUnaVolta, Font, BackBrush, lbCampi_X, lbIntervallo_Y)
        Font.Dispose()
        BackBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the pressed look for option 2; the choice is committed on MouseUp.
    ''' </summary>
    Private Sub pbOpt2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbOpt2.MouseDown
        pbOpt2.Image = MainForm.bg2_set
        pbOpt2.Focus()
    End Sub

    ''' <summary>
    ''' Commits weekly recurrence in the same way as option 1, resetting whichever other box was
    ''' set.
    ''' </summary>
    Private Sub pbOpt2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbOpt2.MouseUp
        System.Threading.Thread.Sleep(DURATA_SELEZIONE_OFF) 'ritardo in ms 
        pbOpt2.Image = MainForm.bw2_set
        Select Case OptRecSelezionata
            Case 1
                pbOpt1.Image = MainForm.bw1_unset
                pbOpt1.Invalidate()
            Case 3
                pbOpt3.Image = MainForm.bw3_unset
                pbOpt3.Invalidate()
            Case 4
                pbOpt4.Image = MainForm.bw4_unset
                pbOpt4.Invalidate()
        End Select
        OptRecSelezionata = 2
    End Sub

    ''' <summary>
    ''' Draws only the weekly caption, with no weekday.
    ''' </summary>
    Private Sub pbOpt2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbOpt2.Paint
        Dim gz = e.Graphics
        Dim Font = New Font("Tahoma", 10, Drawing.FontStyle.Regular)
        Dim BackBrush = New SolidBrush(Color.Black)

        Dim MeseTestoSingolo As String = ""
        Dim myDate As New DateTime(MainForm.Anno, MainForm.Mese + 1, MainForm.Giorno, MainForm.Ora, MainForm.Minuti, 0)

        ' mostro la scelta: WEEKLY (settimanalmente)
        lbOgniSettimana = MainForm.resWeekly
        gz.DrawString(lbOgniSettimana, Font, BackBrush, lbCampi_X, lbIntervallo_Y)
        Font.Dispose()
        BackBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Shows the pressed look for option 3; the choice is committed on MouseUp.
    ''' </summary>
    Private Sub pbOpt3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbOpt3.MouseDown
        pbOpt3.Image = MainForm.bg3_set
        pbOpt3.Focus()
    End Sub

    ''' <summary>
    ''' Commits monthly recurrence, resetting whichever other box was set.
    ''' </summary>
    Private Sub pbOpt3_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbOpt3.MouseUp
        System.Threading.Thread.Sleep(DURATA_SELEZIONE_OFF) 'ritardo in ms 
        pbOpt3.Image = MainForm.bw3_set
        Select Case OptRecSelezionata
            Case 1
                pbOpt1.Image = MainForm.bw1_unset
                pbOpt1.Invalidate()
            Case 2
                pbOpt2.Image = MainForm.bw2_unset
                pbOpt2.Invalidate()
            Case 4
                pbOpt4.Image = MainForm.bw4_unset
                pbOpt4.Invalidate()
        End Select
        OptRecSelezionata = 3
    End Sub

    Private Sub pbOpt3_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbOpt3.Paint
        Dim gz = e.Graphics
        Dim Font = New Font("Tahoma", 10, Drawing.FontStyle.Regular)
        Dim BackBrush = New SolidBrush(Color.Black)

        ' mostro la scelta: lbOgniMese (MONTHLY, ad esempio 5 giorno di ogni mese)
        lbOgniMese = MainForm.resMonthly + " " + MainForm.Giorno.ToString
        gz.DrawString(lbOgniMese, Font, BackBrush, lbCampi_X, lbIntervallo_Y)
        Font.Dispose()
        BackBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the pressed look for option 4; the choice is committed on MouseUp.
    ''' </summary>
    Private Sub pbOpt4_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbOpt4.MouseDown
        pbOpt4.Image = MainForm.bg4_set
        pbOpt4.Focus()
    End Sub

    ''' <summary>
    ''' Commits yearly recurrence, resetting whichever other box was set.
    ''' </summary>
    Private Sub pbOpt4_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbOpt4.MouseUp
        System.Threading.Thread.Sleep(DURATA_SELEZIONE_OFF) 'ritardo in ms 
        pbOpt4.Image = MainForm.bw4_set
        Select Case OptRecSelezionata
            Case 1
                pbOpt1.Image = MainForm.bw1_unset
                pbOpt1.Invalidate()
            Case 2
                pbOpt2.Image = MainForm.bw2_unset
                pbOpt2.Invalidate()
            Case 3
                pbOpt3.Image = MainForm.bw3_unset
                pbOpt3.Invalidate()
        End Select
        OptRecSelezionata = 4
    End Sub

    Private Sub pbOpt4_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbOpt4.Paint
        Dim gz = e.Graphics
        Dim Font = New Font("Tahoma", 10, Drawing.FontStyle.Regular)
        Dim BackBrush = New SolidBrush(Color.Black)

        ' mostro la scelta: lbOgniAnno (Agosto ogni anno, etc..)
        lbOgniAnno = MainForm.resYearly + " " + MainForm.Giorno.ToString + " " + MainForm.MeseTestoSingolo
        gz.DrawString(lbOgniAnno, Font, BackBrush, lbCampi_X, lbIntervallo_Y)
        Font.Dispose()
        BackBrush.Dispose()
    End Sub


    ''' <summary>
    ''' Each press flips the reminder state and keeps the image, flag, label text and combo enabled
    ''' state in step, so MenuOk_Click only ever reads a reminder time from an enabled combo.
    ''' </summary>
    Private Sub pbCheck_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbCheck.MouseDown
        ' ho cambiato stato all-check
        If chkAllarme = False Then
            pbCheck.Image = MainForm.chk_on
            chkAllarme = True
            lbTextAllarme.Text = txtAllarmeON
            comboAllarme.Enabled = True
        Else
            pbCheck.Image = MainForm.chk_off
            chkAllarme = False
            lbTextAllarme.Text = txtAllarmeOFF
            comboAllarme.Enabled = False
        End If
        pbCheck.Focus()
    End Sub
End Class
End Namespace
