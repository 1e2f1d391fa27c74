' Drives Form1 as the program runs it, against the stand-in of the device cloud that the README's test
' command starts with Key and the devices.txt beside this file. Each device there starts off.
Public Class Form1Tests
    Implements IDisposable

    Const Key = "test-key"
    Private ReadOnly devices As String()() = File.ReadAllLines("devices.txt").Select(Function(l) l.Split({","c}, 3).Select(Function(p) p.Trim()).ToArray()).ToArray()
    ''' <summary>
    ''' closer_Tick fills this list, and the tests watch its count to learn that a message box
    ''' appeared.
    ''' </summary>
    Private ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks only while this thread pumps messages. That happens in WaitFor's
    ''' DoEvents and inside a modal message box's own loop, so it can close boxes that would
    ''' otherwise block.
    ''' </summary>
    Private WithEvents closer As Windows.Forms.Timer
    Private form As Form1

    ' Shows a new Form1 with Key saved, as the program starts, and waits until its list is loaded.
    Private Function Start() As Form1
        ' Continuations that Form1 posts to the current context then run on this test thread,
        ' during WaitFor's DoEvents.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        GoveeGO.My.MySettings.Default.ApiKey = Key
        closer = New Windows.Forms.Timer With {.Interval = 50}
        closer.Start()
        form = New Form1()
        form.Show()
        ' This also returns when a message box shows, so a refused load ends the wait at once
        ' instead of after the timeout.
        WaitFor(Function() form.lstDevices.Items.Count > 0 OrElse messages.Count > 0)
        Return form
    End Function

    ' Closes each message box that the form shows and keeps its text.
    Private Sub closer_Tick(sender As Object, e As EventArgs) Handles closer.Tick
        ' Every open form other than Form1 is taken as a message box. ToList copies the forms
        ' because Close changes OpenForms during the loop. A form without a non-public msgbox_text
        ' field makes GetField return Nothing, and GetValue then throws.
        For Each box In Application.OpenForms.OfType(Of Form)().Where(Function(f) TypeOf f IsNot Form1).ToList()
            messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            box.Close()
        Next
    End Sub

    Private Shared Sub WaitFor(done As Func(Of Boolean))
        ' The 20 seconds are measured by the clock. The final Assert checks done once more, so a
        ' condition met right at the deadline still passes.
        Dim deadline = DateTime.Now.AddSeconds(20)
        While Not done() AndAlso DateTime.Now < deadline
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Assert.True(done(), "timed out")
    End Sub

    Private Function Choose(index As Integer) As String()
        ' Setting SelectedIndex raises the form's selection handling. The file row at the same
        ' index is returned, which relies on the list keeping the file's order.
        form.lstDevices.SelectedIndex = index
        Return devices(index)
    End Function

    Private Function Status() As String
        ' Clearing first stops an earlier status text from meeting the wait below.
        form.RichTextBox1.Text = ""
        form.Button1.PerformClick()
        WaitFor(Function() form.RichTextBox1.Text.StartsWith("DEVICE STATUS") OrElse form.RichTextBox1.Text.StartsWith("Error"))
        Return form.RichTextBox1.Text
    End Function

    <Fact>
    Sub StartListsTheDevicesOfTheSavedKey()
        Start()
        Assert.Equal(devices.Select(Function(d) $"{d(2)} | Model: {d(1)} | ID: {d(0)}"), form.lstDevices.Items.Cast(Of String)())
        Assert.Empty(messages)
    End Sub

    <Fact>
    Sub TypedKeyIsThereAtTheNextStart()
        ' Reload rereads the saved settings, so the next form sees the typed key only if closing
        ' the form saved it.
        Start().TextBoxApiKey.Text = "typed key"
        form.Close()
        GoveeGO.My.MySettings.Default.Reload()
        form = New Form1()
        form.Show()
        Assert.Equal("typed key", form.TextBoxApiKey.Text)
        WaitFor(Function() messages.Count > 0) ' the stand-in refuses that key
    End Sub

    <Fact>
    Sub ChoosingADeviceShowsItsNameAndModel()
        Start()
        Dim device = Choose(1)
        Assert.Equal($"Selected: {device(2)} {device(1)}", form.TextBox1.Text)
    End Sub

    <Fact>
    Sub StatusShowsThePowerState()
        Start()
        Choose(1)
        Assert.StartsWith("DEVICE STATUS: OFF" & vbCrLf & "--" & vbCrLf & "{""data"":", Status())
    End Sub

    <Fact>
    Sub ToggleTurnsTheChosenDeviceOnAndOff()
        Start()
        Dim name = Choose(0)(2)
        form.btnToggle.PerformClick()
        WaitFor(Function() form.TextBox1.Text.StartsWith("Success"))
        Assert.Equal($"Success: Turned {name} ON", form.TextBox1.Text)
        Assert.StartsWith("DEVICE STATUS: ON", Status())
        form.btnToggle.PerformClick()
        ' TextBox1 already starts with "Success" from the first toggle, so this wait keys on the
        ' new ending instead.
        WaitFor(Function() form.TextBox1.Text.EndsWith("OFF"))
        Assert.Equal($"Success: Turned {name} OFF", form.TextBox1.Text)
        Assert.StartsWith("DEVICE STATUS: OFF", Status())
    End Sub

    <Fact>
    Sub StatusAndToggleAskForADeviceFirst()
        Start()
        ' With no device selected, Status writes its error to TextBox2 without waiting, which is
        ' why the assert needs no WaitFor. Toggle shows a message box, which closer must catch
        ' first.
        form.Button1.PerformClick()
        Assert.Equal("Error: Select a device from the list first.", form.TextBox2.Text)
        form.btnToggle.PerformClick()
        WaitFor(Function() messages.Count > 0)
        Assert.Equal({"Please select a device from the list first!"}, messages)
    End Sub

    <Fact>
    Sub WrongKeyReportsTheErrorAndKeepsTheList()
        Start()
        Dim listed = form.lstDevices.Items.Cast(Of String)().ToList()
        form.TextBoxApiKey.Text = "wrong key"
        form.ListGoveeDevices()
        WaitFor(Function() messages.Count > 0)
        Assert.StartsWith("Error listing devices: ", messages.Single())
        Assert.Contains("401", messages.Single())
        Assert.Equal(listed, form.lstDevices.Items.Cast(Of String)())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The null checks cover a test that failed before Start created the timer or the form.
        closer?.Stop()
        form?.Close()
    End Sub
End Class
