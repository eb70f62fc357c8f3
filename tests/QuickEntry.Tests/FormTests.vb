' Drives the quick-entry form the way a user would and checks what it shows and saves. Each test
' starts a fresh default instance through Host.Start, which gives it a new store folder. Pictures
' are pressed by raising their mouse-down and mouse-up handlers, and menu items by PerformClick.
' Modal dialogs are handled by timers from WhenOpen and CloseBoxes, which are disposed when their
' Using block ends. Saved appointments are read back as pipe-separated lines from appointments.txt
' in that store.
Imports System.Collections.Generic

''' <summary>One test a job of the quick-entry form.</summary>
Public Class FormTests

    ''' <summary>
    ''' Builds the date prefix of the start label. Mese is zero-based, so 17, 2 and 2027 give
    ''' "17/03/2027, ".
    ''' </summary>
    Private Shared Function StartText(form As DaldeTro.MainForm) As String
        Return form.Giorno & "/" & (form.Mese + 1).ToString("00") & "/" & form.Anno & ", "
    End Function

    <Fact>
    Public Sub StartShowsTodayAtNineForOneHour()
        Dim form = Host.Start()
        ' The month is compared with Month - 1 because the form keeps months zero-based.
        Assert.Equal(New Integer() {DateTime.Now.Day, DateTime.Now.Month - 1, DateTime.Now.Year, 9, 0},
                     New Integer() {form.Giorno, form.Mese, form.Anno, form.Ora, form.Minuti})
        Assert.Equal("1h", Ctl(Of Label)(form, "lbRolDurata").Text)
        Assert.Equal(StartText(form) & "9:00 - 10:00", Ctl(Of Label)(form, "lbInizio").Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub UpAndDownPicturesWrapAndCarryTheEndTime()
        Dim form = Host.Start()
        ' Each field wraps at its own bounds: day 31 to 1, month 11 to the first month name, year
        ' 2015 to 2000, hour 23 to 0, and minutes 55 to "00", which shows five-minute steps.
        form.Giorno = 31
        Tap(form, "pbUpGiorno")
        Assert.Equal(1, form.Giorno)
        Tap(form, "pbDownGiorno")
        Assert.Equal(31, form.Giorno)
        form.Mese = 11
        Tap(form, "pbUpMese")
        Assert.Equal("Gen", Ctl(Of Label)(form, "lbRolMese").Text)
        Tap(form, "pbDownMese")
        Assert.Equal(11, form.Mese)
        form.Anno = 2015
        Tap(form, "pbUpAnno")
        Assert.Equal(2000, form.Anno)
        Tap(form, "pbDownAnno")
        Assert.Equal(2015, form.Anno)
        form.Ora = 23
        Tap(form, "pbUpOra")
        Assert.Equal(0, form.Ora)
        Tap(form, "pbDownOra")
        Assert.Equal(23, form.Ora)
        form.Minuti = 55
        Tap(form, "pbUpMinuti")
        Assert.Equal("00", Ctl(Of Label)(form, "lbRolMin").Text)
        Tap(form, "pbDownMinuti")
        Assert.Equal(55, form.Minuti)
        ' Duration steps by half an hour, so 1h plus 22 taps reaches 12h, and one more tap wraps
        ' to 0.5h.
        For i = 1 To 22
            Tap(form, "pbUpDurata")
        Next
        Assert.Equal("12h", Ctl(Of Label)(form, "lbRolDurata").Text)
        Tap(form, "pbUpDurata")
        ' The decimal separator depends on the culture, so a comma is normalised before comparing.
        Assert.Equal("0.5h", Ctl(Of Label)(form, "lbRolDurata").Text.Replace(",", "."))
        Tap(form, "pbDownDurata")
        Assert.Equal("12h", Ctl(Of Label)(form, "lbRolDurata").Text)

        ' Duration is back at 12h here. Three up taps go 12h, 0.5h, 1h, 1.5h, and the minutes step
        ' from 40 to 45, so the label reads 9:45 - 11:15.
        form.Ora = 9
        form.Minuti = 40
        Tap(form, "pbUpMinuti")
        For i = 1 To 3
            Tap(form, "pbUpDurata")
        Next
        Assert.Equal(StartText(form) & "9:45 - 11:15", Ctl(Of Label)(form, "lbInizio").Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub OkRefusesEmptySubjectAndSavesWithoutReminder()
        Dim form = Host.Start()
        Dim texts As New List(Of String)
        ' The OK menu runs while the timer closes each message box and records its text.
        Using CloseBoxes(texts)
            Menu(form, "MenuFine")
        End Using
        Assert.Equal(New String() {"Inserire l'oggetto dell'appuntamento."}, texts.ToArray())
        Assert.Empty(Lines("appointments.txt"))

        ' 31 April saves nothing and opens no details; the form stays open.
        form.Anno = 2027
        ' Mese 3 is April, so day 31 gives a date that does not exist.
        form.Mese = 3
        form.Giorno = 31
        Ctl(Of TextBox)(form, "tbOggetto").Text = "Dentist"
        Menu(form, "MenuFine")
        ' Opened stays false only if pressing the details picture never shows the details form.
        Dim opened = False
        Using WhenOpen(Of DaldeTro.DetailsForm)(Sub(details)
                                                    opened = True
                                                    Menu(details, "MenuCancel")
                                                End Sub)
            Tap(form, "pbDettagli")
        End Using
        Assert.False(opened)
        Assert.Empty(Lines("appointments.txt"))
        Assert.False(form.IsDisposed)

        form.Anno = 2027
        ' Mese 2 is March, so the saved start date is 2027-03-17. One minute tap moves the time
        ' from 09:00 to 09:05, and the duration is saved in minutes.
        form.Mese = 2
        form.Giorno = 17
        Ctl(Of TextBox)(form, "tbOggetto").Text = "Dentist"
        Ctl(Of TextBox)(form, "tbLuogo").Text = "Clinic"
        Tap(form, "pbUpMinuti")
        Menu(form, "MenuFine")
        Assert.Equal(New String() {"Subject=Dentist|Location=Clinic|Start=2027-03-17 09:05|Duration=60|Body=|Categories=|ReminderSet=False|ReminderMinutes=0|AllDay=False|Recurrence=NoRecurrence|DaysOfWeek=None|DayOfMonth=0|MonthOfYear=0|NoEndDate=False"},
                     Lines("appointments.txt"))
        ' A successful save closes the main form.
        Assert.True(form.IsDisposed)
    End Sub

    ''' <summary>
    ''' An alarm of -1 leaves the reminder off. Otherwise the combo index chooses the reminder
    ''' minutes, with index 3 saving 30 and index 0 saving 1.
    ''' </summary>
    <Theory>
    <InlineData("pbOpt2", 3, "Recurrence=Weekly|DaysOfWeek=Monday|DayOfMonth=0|MonthOfYear=0", "ReminderSet=True|ReminderMinutes=30")>
    <InlineData("pbOpt3", -1, "Recurrence=Monthly|DaysOfWeek=None|DayOfMonth=15|MonthOfYear=0", "ReminderSet=False|ReminderMinutes=0")>
    <InlineData("pbOpt4", 0, "Recurrence=Yearly|DaysOfWeek=None|DayOfMonth=15|MonthOfYear=3", "ReminderSet=True|ReminderMinutes=1")>
    Public Sub DetailsSaveRecurrenceAndReminder(opt As String, alarm As Integer, recurrence As String, reminder As String)
        Dim form = Host.Start()
        form.Anno = 2027
        form.Mese = 2
        ' 15 March 2027 falls on a Monday, which is the day the weekly rule stores. The monthly
        ' rule keeps the day and the yearly rule keeps month 3.
        form.Giorno = 15
        Ctl(Of TextBox)(form, "tbOggetto").Text = "Dentist"
        Using WhenOpen(Of DaldeTro.DetailsForm)(Sub(details)
                                                    Tap(details, opt)
                                                    If alarm >= 0 Then
                                                        ' Only the mouse-down handler of the check picture
                                                        ' is raised before the alarm index is set.
                                                        Mouse(details, "pbCheck", "OnMouseDown")
                                                        Ctl(Of ComboBox)(details, "comboAllarme").SelectedIndex = alarm
                                                    End If
                                                    Menu(details, "MenuOk")
                                                End Sub)
            ' The details form opens modally, so the callback runs from the timer tick inside its
            ' message loop.
            Tap(form, "pbDettagli")
        End Using
        Dim saved = Lines("appointments.txt")
        Assert.Single(saved)
        Assert.Contains("Subject=Dentist|", saved(0))
        Assert.Contains("Start=2027-03-15 09:00|Duration=60|", saved(0))
        Assert.Contains(reminder, saved(0))
        Assert.Contains(recurrence, saved(0))
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub DetailsCancelSavesNothing()
        Dim form = Host.Start()
        Ctl(Of TextBox)(form, "tbOggetto").Text = "Dentist"
        ' Cancelling the details form saves nothing and leaves the main form open.
        Using WhenOpen(Of DaldeTro.DetailsForm)(Sub(details) Menu(details, "MenuCancel"))
            Tap(form, "pbDettagli")
        End Using
        Assert.Empty(Lines("appointments.txt"))
        Assert.False(form.IsDisposed)
        form.Close()
    End Sub

    <Fact>
    Public Sub SettingsFileReplacesTextsAndMonthNames()
        Dim file As String = Path.Combine(ProgramDir, "settings.txt")
        Dim months = New String() {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"}
        ' The file mixes a hash comment, an indented line, spaces around the equals sign with a
        ' trailing space, and an unquoted value. Only the last two keys should take effect.
        Dim lines As New List(Of String) From {"# resSubject = ""Commented""", "  indented comment", "resSubject = ""Subject:"" ", "resOkButton=Save"}
        For Each m In months
            lines.Add("res" & m & " = """ & m & """")
        Next
        System.IO.File.WriteAllLines(file, lines)
        Try
            Dim form = Host.Start()
            Assert.Equal("Subject:", Ctl(Of Label)(form, "lbOggetto").Text)
            Assert.Equal("Save", Ctl(Of MenuItem)(form, "MenuFine").Text)
            Assert.Equal("", Ctl(Of Label)(form, "lbLuogo").Text)
            Assert.Equal(months(DateTime.Now.Month - 1), Ctl(Of Label)(form, "lbRolMese").Text)
            form.Close()
        Finally
            ' The file is deleted in Finally so later starts in the same program folder get the
            ' default texts.
            System.IO.File.Delete(file)
        End Try
    End Sub
End Class
