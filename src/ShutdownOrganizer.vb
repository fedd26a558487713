Namespace ShutdownTimer

Public Class ShutdownOrganizer
    Inherits Form

    ''' <summary>
    ''' The table has four columns, so AddSetting's label-and-control pairs fill two settings per
    ''' row.
    ''' </summary>
    Friend WithEvents pnlSettings As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 4, .AutoSize = True}
    Friend WithEvents btnActivate As New Button With {.Dock = DockStyle.Bottom, .Text = "Aktivieren"}
    Friend WithEvents lblState As New Label With {.Dock = DockStyle.Bottom, .Text = "Timer ist aus"}
    Friend WithEvents banner As New AdsJumboWinForm.BannerAds With {.Dock = DockStyle.Top, .Height = 60}
    Friend WithEvents clock As New Timer With {.Interval = 1000}
    Friend WithEvents tray As New NotifyIcon With {.Icon = SystemIcons.Application, .Text = "Shutdown Timer"}
    ''' <summary>
    ''' Kept so that the reminder can show the chosen action in its displayed German wording.
    ''' </summary>
    Private cboAction As ComboBox
    Friend WithEvents chkAutostart As CheckBox
    Friend WithEvents chkMinimize As CheckBox

    ' Stored forms of the two settings that a ComboBox shows in German, in the order of its items.
    Private ReadOnly choices As New Dictionary(Of String, String()) From {
        {"Action", {"shutdown", "restart", "logoff"}}, {"Timer", {"daily", "datetime", "custom", "countdown"}}}
    ''' <summary>
    ''' Arguments for the shutdown command, in the same order as the stored Action values:
    ''' "restart", at index 1, gives "/r /t 0".
    ''' </summary>
    Private ReadOnly actionArguments() As String = {"/s /t 0", "/r /t 0", "/l"}
    ''' <summary>
    ''' Moment of the action, set by StartTimer and counted down to by clock_Tick.
    ''' </summary>
    Private target As Date
    ''' <summary>
    ''' Makes the reminder appear once per activation; StartTimer resets it.
    ''' </summary>
    Private reminded As Boolean

    Public Sub New()
        Text = "Shutdown Timer"
        Width = 840
        Height = 440
        ' Each setting's control carries the name of its stored setting in Tag, which Load and
        ' StoreSettings use to read and write it.
        cboAction = AddSetting(Of ComboBox)("Aktion", "Action")
        cboAction.Items.AddRange({"Herunterfahren", "Neu starten", "Abmelden"})
        AddSetting(Of ComboBox)("Zeitpunkt", "Timer").Items.AddRange({"Täglich", "Datum", "Wochentage", "Countdown"})
        AddSetting(Of TextBox)("Täglich (HH:mm)", "TimerDailyValue")
        AddSetting(Of TextBox)("Datum (dd.MM.yyyy HH:mm)", "TimerDateTimeValue")
        AddSetting(Of TextBox)("Wochentage Mo-So (1/0), HH:mm", "TimerCustomValue")
        AddSetting(Of TextBox)("Countdown (Zahl,Sekunden/Minuten/Stunden)", "TimerCountdownValue")
        AddSetting(Of CheckBox)("Bei der Aktion starten", "Additional")
        AddSetting(Of TextBox)("Programm/Datei", "AdditionalValue")
        AddSetting(Of CheckBox)("Bei Aktivierung starten", "AdditionalStart")
        AddSetting(Of TextBox)("Programm/Datei", "AdditionalStartValue")
        AddSetting(Of CheckBox)("Erinnerung auf dem Desktop", "ReminderDesktop")
        AddSetting(Of CheckBox)("Uhrzeit in der Erinnerung", "ReminderShowShutdwonTime")
        chkAutostart = AddSetting(Of CheckBox)("Mit Windows starten", "SettingsAutostart")
        AddSetting(Of CheckBox)("Beim Start aktivieren", "SettingsAutoactivate")
        chkMinimize = AddSetting(Of CheckBox)("In den Infobereich minimieren", "SettingsMinimize")
        AddSetting(Of CheckBox)("Minimiert starten", "SettingsAutominimize")
        AddSetting(Of CheckBox)("Passwortschutz", "SettingsPassword")
        AddSetting(Of TextBox)("Passwort", "SettingsPasswordValue").PasswordChar = "*"c
        AddSetting(Of CheckBox)("Protokoll", "Log")
        AddSetting(Of TextBox)("Protokolldatei", "LogPath")
        ' The Fill panel goes first in the collection, so docking, which places later controls
        ' first, leaves it only the space not taken by the banner, label and button.
        Controls.AddRange({pnlSettings, banner, lblState, btnActivate})
    End Sub

    Private Function AddSetting(Of T As {Control, New})(caption As String, setting As String) As T
        ' The generic constraint allows New T, but T cannot be cast straight to ComboBox, so the
        ' cast below passes through Object.
        Dim control As New T With {.Tag = setting, .Width = 170}
        ' DropDownList limits the box to its items, so SelectedIndex always matches a position in
        ' choices.
        If TypeOf control Is ComboBox Then CType(CObj(control), ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
        pnlSettings.Controls.Add(New Label With {.Text = caption, .AutoSize = True})
        pnlSettings.Controls.Add(control)
        Return control
    End Function

    Private Sub ShutdownOrganizer_Load(sender As Object, e As EventArgs) Handles Me.Load
        For Each control As Control In pnlSettings.Controls
            ' Check boxes are stored as the strings "true" and "false"; any other stored value
            ' reads as unchecked.
            If TypeOf control Is CheckBox Then CType(control, CheckBox).Checked = (My.Settings(control.Tag) = "true")
            ' A stored value missing from choices gives index -1, which leaves the box without a
            ' selection.
            If TypeOf control Is ComboBox Then CType(control, ComboBox).SelectedIndex = Array.IndexOf(choices(control.Tag), My.Settings(control.Tag))
            If TypeOf control Is TextBox Then control.Text = My.Settings(control.Tag)
        Next
        ' Runs after the controls are filled, because StartTimer first writes them back to the
        ' settings.
        If My.Settings.SettingsAutoactivate = "true" Then StartTimer()
    End Sub

    Private Sub ShutdownOrganizer_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Minimized once the window is up, so that the minimizing reaches the Resize handler.
        If My.Settings.SettingsAutominimize = "true" Then BeginInvoke(Sub() WindowState = FormWindowState.Minimized)
    End Sub

    ' Every setting is written back, not only the changed ones: Mono saves a setting never assigned in a run as empty.
    Private Sub StoreSettings()
        For Each control As Control In pnlSettings.Controls
            ' Boolean.ToString gives "True" or "False"; LCase turns it into the "true"/"false"
            ' form that the rest of the code compares against.
            If TypeOf control Is CheckBox Then My.Settings(control.Tag) = LCase(CType(control, CheckBox).Checked.ToString)
            If TypeOf control Is ComboBox Then My.Settings(control.Tag) = choices(control.Tag)(CType(control, ComboBox).SelectedIndex)
            If TypeOf control Is TextBox Then My.Settings(control.Tag) = control.Text
        Next
    End Sub

    ''' <summary>
    ''' Works out the moment of the action from the stored settings; ArgumentException carries a
    ''' message for the user, and any parse failure surfaces as another exception type.
    ''' </summary>
    Private Function ActionTime() As Date
        Dim culture = Globalization.CultureInfo.InvariantCulture
        Select Case My.Settings.Timer
            Case "daily"
                ' A time-only pattern parses to today's date, so a time already past today moves
                ' to tomorrow: at 14:00, "13:00" gives tomorrow at 13:00.
                Dim time = Date.ParseExact(My.Settings.TimerDailyValue, "HH:mm", culture)
                Return If(time > Now, time, time.AddDays(1))
            Case "datetime"
                Dim time = Date.ParseExact(My.Settings.TimerDateTimeValue, "dd.MM.yyyy HH:mm", culture)
                If time <= Now Then Throw New ArgumentException("Der Zeitpunkt liegt in der Vergangenheit.")
                Return time
            Case "custom"
                ' Seven weekday flags followed by the time, e.g. "1,0,0,0,0,0,0,21:00" for Mondays
                ' only.
                Dim days = My.Settings.TimerCustomValue.Split(","c)
                Dim time = Date.ParseExact(days(7), "HH:mm", culture)
                ' Eight days are checked, so today's weekday, once its time has passed, is found
                ' again seven days later.
                For i = 0 To 7
                    Dim day = time.AddDays(i)
                    ' The flags run from Monday to Sunday.
                    If days((day.DayOfWeek + 6) Mod 7) = "1" AndAlso day > Now Then Return day
                Next
                Throw New ArgumentException("Kein Wochentag ausgewählt.")
            ' Covers "countdown" and any other stored timer value; the setting holds
            ' "number,unit", e.g. "5,Minuten".
            Case Else
                Dim countdown = My.Settings.TimerCountdownValue.Split(","c)
                Dim count = Integer.Parse(countdown(0))
                Select Case countdown(1)
                    Case "Sekunden" : Return Now.AddSeconds(count)
                    Case "Minuten" : Return Now.AddMinutes(count)
                    Case "Stunden" : Return Now.AddHours(count)
                End Select
                Throw New ArgumentException("Unbekannte Einheit: " & countdown(1))
        End Select
    End Function

    Private Sub StartTimer()
        ' Stored first so that ActionTime and the other settings reads see the values now in the
        ' controls.
        StoreSettings()
        Try
            target = ActionTime()
        Catch ex As Exception
            MessageBox.Show("Der Timer wurde nicht aktiviert: " &
                If(TypeOf ex Is ArgumentException, ex.Message, "Der Wert für den Zeitpunkt ist ungültig."), Text)
            Return
        End Try
        reminded = False
        SetActive(True)
        WriteLog("Timer aktiviert: " & My.Settings.Action & " am " & target.ToString("dd.MM.yyyy HH:mm:ss"))
        If My.Settings.AdditionalStart = "true" Then Process.Start(My.Settings.AdditionalStartValue)
        ' One tick right away, so that the label shows the target at once instead of the "Timer
        ' ist aus" set by SetActive, and a countdown already at zero acts immediately.
        clock_Tick(clock, EventArgs.Empty)
    End Sub

    Private Sub SetActive(active As Boolean)
        clock.Enabled = active
        ' The settings are locked while the timer runs, so the stored values stay those that the
        ' target was computed from.
        pnlSettings.Enabled = Not active
        btnActivate.Text = If(active, "Deaktivieren", "Aktivieren")
        lblState.Text = "Timer ist aus"
    End Sub

    Private Function PasswordAccepted() As Boolean
        ' OrElse asks for the password only when protection is on; a cancelled InputBox returns an
        ' empty string.
        Return My.Settings.SettingsPassword <> "true" OrElse InputBox("Passwort:", Text) = My.Settings.SettingsPasswordValue
    End Function

    Private Sub btnActivate_Click(sender As Object, e As EventArgs) Handles btnActivate.Click
        ' While the timer is off, clicking needs no password; only stopping a running timer does.
        If Not clock.Enabled Then
            StartTimer()
        ElseIf PasswordAccepted() Then
            SetActive(False)
            WriteLog("Timer deaktiviert")
        End If
    End Sub

    Private Sub clock_Tick(sender As Object, e As EventArgs) Handles clock.Tick
        Dim left = target - Now
        ' Turned off before the programs start, so that no later tick repeats the action.
        If left.Ticks <= 0 Then
            SetActive(False)
            WriteLog("Aktion ausgeführt: " & My.Settings.Action)
            If My.Settings.Additional = "true" Then Process.Start(My.Settings.AdditionalValue)
            Process.Start("shutdown", actionArguments(Array.IndexOf(choices("Action"), My.Settings.Action)))
            Return
        End If
        ' Rounds up, so 0.3 s left shows 00:00:01 and never zero before the action.
        lblState.Text = "Aktion am " & target.ToString("dd.MM.yyyy HH:mm:ss") & ", noch " & TimeSpan.FromSeconds(Math.Ceiling(left.TotalSeconds)).ToString()
        ' Fires on the first tick within the last minute, at most once until the next activation.
        If left.TotalMinutes <= 1 AndAlso Not reminded AndAlso My.Settings.ReminderDesktop = "true" Then
            reminded = True
            tray.BalloonTipText = cboAction.Text & " in einer Minute" &
                If(My.Settings.ReminderShowShutdwonTime = "true", ", um " & target.ToString("HH:mm:ss"), "")
            ' The icon must be visible for the balloon to be shown.
            tray.Visible = True
            tray.ShowBalloonTip(10000)
        End If
    End Sub

    Private Sub WriteLog(text As String)
        If My.Settings.Log <> "true" Then Return
        Try
            ' Each line begins with the local time, e.g. "01.01.2030 21:00:00 Timer deaktiviert".
            IO.File.AppendAllText(My.Settings.LogPath, Now.ToString("dd.MM.yyyy HH:mm:ss") & " " & text & vbNewLine)
        Catch ex As Exception
            ' A log that cannot be written does not stop the timer.
        End Try
    End Sub

    Private Sub chkAutostart_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutostart.CheckedChanged
        Using run = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
            ' CreateSubKey also opens the key if it exists; DeleteValue with False does nothing
            ' when the value is absent. Load's restoring of the box also triggers this.
            If chkAutostart.Checked Then run.SetValue("ShutdownTimer", Application.ExecutablePath) Else run.DeleteValue("ShutdownTimer", False)
        End Using
    End Sub

    Private Sub ShutdownOrganizer_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If WindowState = FormWindowState.Minimized AndAlso chkMinimize.Checked Then
            tray.Visible = True
            ' Mono takes a minimized window for hidden already: only a shown one is withdrawn by Hide.
            WindowState = FormWindowState.Normal
            Visible = True
            Hide()
        End If
    End Sub

    Friend Sub tray_Click(sender As Object, e As EventArgs) Handles tray.Click
        Show()
    End Sub

    Private Sub ShutdownOrganizer_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing a running timer needs the password; a wrong one cancels the close, and the timer
        ' keeps running.
        If clock.Enabled AndAlso Not PasswordAccepted() Then
            e.Cancel = True
            Return
        End If
        StoreSettings()
        ' Removes the tray icon, which would otherwise stay in the notification area.
        tray.Dispose()
    End Sub
End Class

End Namespace
