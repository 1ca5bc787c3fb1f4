Imports System.Reflection
Imports Xunit

''' <summary>Jobs 11, 13, 14 and 15: start / stop, the tray, the status log, clearing the URL.</summary>
Public Class WindowTests
    Inherits FormTest

    Public Sub New()
        StartForm()
    End Sub

    <Fact>
    Public Sub StartStopTurnsBothTimersOffAndOnTogether()
        Form.tmrGetXML.Enabled = True
        Form.tmrStepper.Enabled = True

        Form.btnStartStop.PerformClick()
        ' Booleans combined with Or: the assertion passes only when both timers are off after the
        ' first click, and the next click must turn both back on.
        Assert.False(Form.tmrGetXML.Enabled Or Form.tmrStepper.Enabled)

        Form.btnStartStop.PerformClick()
        Assert.True(Form.tmrGetXML.Enabled And Form.tmrStepper.Enabled)
    End Sub

    <Fact>
    Public Sub MinimisingGoesToTheTrayAndClickingTheIconComesBack()
        Form.WindowState = FormWindowState.Minimized
        Assert.True(Graphics.WaitFor(Function() Not Form.Visible))
        Assert.True(Form._NotifyIcon.Visible)

        ' NotifyIcon has no public way to raise a click, so reflection calls its non-public
        ' OnMouseClick with a single left click.
        GetType(NotifyIcon).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(
            Form._NotifyIcon, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
        Assert.True(Graphics.WaitFor(Function() Form.Visible And Form.WindowState = FormWindowState.Normal))
        Assert.False(Form._NotifyIcon.Visible)
    End Sub

    <Fact>
    Public Sub TheLogStampsItsLinesSelectsTheNewestAndClearsAt5000()
        ' 4999 filler lines plus one LOG call make exactly 5000, and index 4999 is that newest
        ' stamped line.
        Form.lstStatus.Items.AddRange(Enumerable.Repeat(Of Object)("old", 4999).ToArray())
        CallPrivate("LOG", "kept", frmMain.MessageType.Information)
        Assert.Equal(5000, Form.lstStatus.Items.Count)
        Assert.Equal(4999, Form.lstStatus.SelectedIndex)
        Assert.Matches("^\d\d:\d\d:\d\d [AP]M \[INFO\] kept$", Form.lstStatus.Items(4999))

        ' With 5000 lines already present, this call clears the list before adding, so only the
        ' error line remains.
        CallPrivate("LOG", "failed", frmMain.MessageType.IsError)
        Assert.Equal(1, Form.lstStatus.Items.Count)
        Assert.EndsWith(" [ERROR] failed", Form.lstStatus.Items(0))

        Form.btnClearLog.PerformClick()
        Assert.Equal(0, Form.lstStatus.Items.Count)
    End Sub

    <Fact>
    Public Sub ClearingTheUrlAsksAndClearsOnlyOnYes()
        Form.txtURL.Text = "http://127.0.0.1:1/scores.xml"
        ' PerformClick does nothing on a control that cannot be selected, so the button is made
        ' visible first.
        Form.btnClearURL.Visible = True

        ' Answering No must leave the text as it was; Yes then empties it.
        Assert.Equal(1, AnswerMessageBoxes("No", Sub() Form.btnClearURL.PerformClick()))
        Assert.Equal("http://127.0.0.1:1/scores.xml", Form.txtURL.Text)
        Assert.Equal(1, AnswerMessageBoxes("Yes", Sub() Form.btnClearURL.PerformClick()))
        Assert.Equal("", Form.txtURL.Text)
    End Sub

End Class
