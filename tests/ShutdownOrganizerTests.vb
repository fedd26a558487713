Imports System.IO
Imports ShutdownTimer

' Runs the main window as the program does; stubs/ goes first on PATH, so only the stand-in shutdown is ever called.
Public Class ShutdownOrganizerTests
    Implements IDisposable

    ''' <summary>
    ''' The repository's stubs folder, four levels up from the test output directory.
    ''' </summary>
    Private Shared ReadOnly stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs"))
    Private ReadOnly record As String = Path.GetTempFileName()
    Private dialogs As Integer
    Private form As ShutdownOrganizer

    Shared Sub New()
        ' The shutdown started by the form is looked up on PATH, so the one in stubs is found
        ' before any system one; ":" is the Unix separator.
        Environment.SetEnvironmentVariable("PATH", stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Public Sub New()
        ' Child processes inherit this variable, through which the test's temporary file reaches
        ' the called program; each call adds one line with its arguments to that file.
        Environment.SetEnvironmentVariable("SHUTDOWN_RECORD", record)
        ' Each test starts from the default settings, so nothing stored by another test carries
        ' over.
        For Each setting As Configuration.SettingsProperty In My.MySettings.Default.Properties
            My.MySettings.Default(setting.Name) = setting.DefaultValue
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing runs FormClosing, which stores the settings and removes the tray icon.
        form.Close()
    End Sub

    ' Stores the given settings, as a former run would have left them, and opens the window.
    Private Sub Open(ParamArray settings() As String)
        ' Settings come as name/value pairs, so the count must be even.
        For i = 0 To settings.Length - 1 Step 2
            My.MySettings.Default(settings(i)) = settings(i + 1)
        Next
        ' Show raises Load, which reads the settings just stored and may already start the timer.
        form = New ShutdownOrganizer()
        form.Show()
    End Sub

    Private Function Setting(name As String) As Control
        ' Only setting controls carry a Tag; labels never match, and an unknown name makes First
        ' throw.
        Return form.pnlSettings.Controls.Cast(Of Control)().First(Function(control) name.Equals(control.Tag))
    End Function

    ' Answers the next modal dialog with the given text, as a user would, and counts it.
    Private Sub Answer(text As String)
        ' The dialog blocks the calling test inside PerformClick or Close, so this timer answers
        ' it from within the dialog's own message loop.
        Dim wait As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler wait.Tick, Sub()
                                  For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                      wait.Stop()
                                      dialogs += 1
                                      For Each box In dialog.Controls.OfType(Of TextBox)() : box.Text = text : Next
                                      ' Setting DialogResult closes the modal form and returns
                                      ' control to the code that opened it.
                                      dialog.DialogResult = DialogResult.OK
                                  Next
                              End Sub
    End Sub

    Private Sub WaitFor(done As Func(Of Boolean))
        ' Pumps messages so that the form's timer ticks and shown windows update, giving up after
        ' ten seconds.
        Dim until = Now.AddSeconds(10)
        While Not done() AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    <Fact>
    Public Sub WindowShowsTheSettingsAndWritesThemBack()
        Open("TimerCountdownValue", "5,Minuten")
        Assert.Equal("Herunterfahren", Setting("Action").Text)
        Assert.Equal("5,Minuten", Setting("TimerCountdownValue").Text)
        Assert.True(form.banner.Visible)
        ' On a DropDownList, setting Text selects the matching item; "Abmelden", at index 2, is
        ' stored as "logoff".
        Setting("Action").Text = "Abmelden"
        CType(Setting("Log"), CheckBox).Checked = True
        form.Close()
        Assert.Equal("logoff", My.Settings.Action)
        Assert.Equal("true", My.Settings.Log)
        Assert.Equal("5,Minuten", My.Settings.TimerCountdownValue)
    End Sub

    <Fact>
    Public Sub CountdownRunsAdditionalAndTheAction()
        Open("Timer", "countdown", "TimerCountdownValue", "1,Sekunden", "Action", "restart",
             "Additional", "true", "AdditionalValue", Path.Combine(stubs, "shutdown"))
        ' Goes through the real click handler, as a user's click would.
        form.btnActivate.PerformClick()
        Assert.True(form.clock.Enabled)
        ' Two lines: one from the additional program and one from the restart command.
        WaitFor(Function() File.ReadAllLines(record).Length = 2)
        ' The additional program here is the stand-in with no arguments; both run at once, so their order varies.
        Assert.Equal({"", "/r /t 0"}, File.ReadAllLines(record).OrderBy(Function(line) line))
        Assert.False(form.clock.Enabled)
    End Sub

    <Theory>
    <InlineData("daily", "00:00", 1, "{0:dd.MM.yyyy} 00:00:00")>
    <InlineData("datetime", "01.01.2099 12:30", 0, "01.01.2099 12:30:00")>
    <InlineData("custom", "{0},00:00", 7, "{0:dd.MM.yyyy} 00:00:00")>
    Public Sub ActivationWorksOutTheTimeOfTheAction(timer As String, value As String, days As Integer, expected As String)
        ' For custom only today's weekday is chosen: its time has passed today, so it comes again in a week.
        Dim flags = Enumerable.Range(0, 7).Select(Function(day) If(day = (Today.DayOfWeek + 6) Mod 7, "1", "0"))
        ' Maps each timer kind to the setting that holds its value.
        Dim values As New Dictionary(Of String, String) From {{"daily", "TimerDailyValue"}, {"datetime", "TimerDateTimeValue"}, {"custom", "TimerCustomValue"}}
        ' Only the custom value has a {0} placeholder; on a Wednesday, weekday index (3+6) Mod 7 =
        ' 2 gives "0,0,1,0,0,0,0,00:00". Daily "00:00" has always passed, so it lands one day
        ' later.
        Open("Timer", timer, values(timer), String.Format(value, String.Join(",", flags)))
        form.btnActivate.PerformClick()
        ' The label is already set, because StartTimer runs a tick at once.
        Assert.StartsWith("Aktion am " & String.Format(expected, Today.AddDays(days)) & ", noch", form.lblState.Text)
    End Sub

    <Theory>
    <InlineData("datetime", "TimerDateTimeValue", "01.01.2022 21:00")>
    <InlineData("custom", "TimerCustomValue", "0,0,0,0,0,0,0,21:00")>
    <InlineData("countdown", "TimerCountdownValue", "abc")>
    <InlineData("countdown", "TimerCountdownValue", "2,Tage")>
    Public Sub RefusedValueGivesAMessageAndLeavesTheTimerOff(timer As String, setting As String, value As String)
        ' Past date, no weekday, a count that does not parse, and an unknown unit: each leads to
        ' exactly one message.
        Open("Timer", timer, setting, value)
        ' Registered before the click, because the message box blocks until it is answered.
        Answer("")
        form.btnActivate.PerformClick()
        Assert.Equal(1, dialogs)
        Assert.False(form.clock.Enabled)
        Assert.Equal("Aktivieren", form.btnActivate.Text)
    End Sub

    <Fact>
    Public Sub AutoactivateStartsTheTimerWithTheProgram()
        Open("SettingsAutoactivate", "true")
        Assert.True(form.clock.Enabled)
    End Sub

    <Fact>
    Public Sub AdditionalStartRunsOnActivation()
        Open("AdditionalStart", "true", "AdditionalStartValue", Path.Combine(stubs, "shutdown"))
        form.btnActivate.PerformClick()
        WaitFor(Function() File.ReadAllLines(record).Length = 1)
        Assert.Equal({""}, File.ReadAllLines(record))
    End Sub

    <Theory>
    <InlineData("true", ", um ")>
    <InlineData("false", "")>
    Public Sub ReminderComesAMinuteBefore(showTime As String, timeText As String)
        ' 61 seconds leaves no reminder at activation; after about a second, the time left falls
        ' to one minute.
        Open("Timer", "countdown", "TimerCountdownValue", "61,Sekunden", "ReminderShowShutdwonTime", showTime)
        form.btnActivate.PerformClick()
        Assert.Equal("", form.tray.BalloonTipText)
        WaitFor(Function() form.tray.BalloonTipText <> "")
        ' After the 21 characters of "Aktion am " and the date comes the eight-character HH:mm:ss
        ' of the target.
        Dim target = form.lblState.Text.Substring("Aktion am dd.MM.yyyy ".Length, 8)
        Assert.Equal("Herunterfahren in einer Minute" & If(timeText = "", "", timeText & target), form.tray.BalloonTipText)
    End Sub

    <Fact>
    Public Sub AutostartAddsAndRemovesTheRunValue()
        Open()
        Dim run = "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run"
        CType(Setting("SettingsAutostart"), CheckBox).Checked = True
        ' GetValue returns the given default, Nothing, when the value is absent.
        Assert.Equal(Application.ExecutablePath, Microsoft.Win32.Registry.GetValue(run, "ShutdownTimer", Nothing))
        CType(Setting("SettingsAutostart"), CheckBox).Checked = False
        Assert.Null(Microsoft.Win32.Registry.GetValue(run, "ShutdownTimer", Nothing))
    End Sub

    <Fact>
    Public Sub MinimizedStartHidesIntoTheTrayAndTheIconBringsTheWindowBack()
        Open("SettingsMinimize", "true", "SettingsAutominimize", "true")
        ' Shown minimizes the window, and the Resize handler then hides it and shows the tray
        ' icon.
        WaitFor(Function() form.tray.Visible)
        Assert.False(form.Visible)
        ' Friend access lets the test simulate the icon click directly.
        form.tray_Click(form.tray, EventArgs.Empty)
        WaitFor(Function() form.Visible)
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub PasswordGuardsDeactivationAndClosing()
        Open("SettingsPassword", "true", "SettingsPasswordValue", "geheim")
        ' Activating needs no password, so this click shows no dialog.
        form.btnActivate.PerformClick()
        Answer("falsch")
        form.btnActivate.PerformClick()
        Answer("falsch")
        ' The wrong answer cancels the close, so the form stays open and the timer keeps running.
        form.Close()
        Assert.True(form.clock.Enabled)
        Assert.True(form.Visible)
        Answer("geheim")
        form.btnActivate.PerformClick()
        Assert.False(form.clock.Enabled)
        ' Two wrong answers and one right one; activation asked nothing.
        Assert.Equal(3, dialogs)
    End Sub

    <Fact>
    Public Sub LogHoldsEachActivationDeactivationAndAction()
        Dim log = Path.GetTempFileName()
        ' Activate, deactivate, activate again; the one-second countdown then runs out, giving
        ' four log lines, the third unchecked.
        Open("Log", "true", "LogPath", log, "Timer", "countdown", "TimerCountdownValue", "1,Sekunden")
        form.btnActivate.PerformClick()
        form.btnActivate.PerformClick()
        form.btnActivate.PerformClick()
        WaitFor(Function() Not form.clock.Enabled)
        Dim lines = File.ReadAllLines(log)
        Assert.Equal(4, lines.Length)
        Assert.Matches("^\d\d\.\d\d\.\d{4} \d\d:\d\d:\d\d Timer aktiviert: shutdown am ", lines(0))
        Assert.EndsWith(" Timer deaktiviert", lines(1))
        Assert.EndsWith(" Aktion ausgeführt: shutdown", lines(3))
    End Sub

    <Fact>
    Public Sub UnwritableLogLeavesTheTimerOn()
        ' An empty path makes the append throw, which WriteLog swallows.
        Open("Log", "true", "LogPath", "")
        form.btnActivate.PerformClick()
        Assert.True(form.clock.Enabled)
    End Sub
End Class
