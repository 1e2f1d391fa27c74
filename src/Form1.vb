' Lets the user enter an API key, list the account's devices from a cloud device API, and read or
' switch a selected device's power over HTTP. On load, the saved key fills the key box.
' ListGoveeDevices then fills lstDevices with entries shaped "name | Model: model | ID: id", and
' selecting an entry parses that text back into the selected* fields that the status and toggle
' handlers require. The HttpClient handlers share one static client and clear and re-add its
' API-key header from the key box before each call, so a key edit applies to the next request.
' JSON is read by substring matching rather than a parser.
Imports System.Net
Imports System.IO
Imports System.Net.Http
Imports System.Text

Public Class Form1

    ' Response classes from Govee API
    Public Class GoveeDevicesResponse
        Public Devices As List(Of GoveeDevice)
    End Class

    Public Class GoveeDevice
        Public DeviceId As String
        Public Name As String
    End Class

    ''' <summary>
    ''' Pairs an id with a display name; because ToString returns Name, a ListBox holding these
    ''' items would display only the name.
    ''' </summary>
    Public Class ListItem
        Public Property DeviceId As String
        Public Property Name As String
        ' Constructor
        Public Sub New(deviceId As String, name As String)
            Me.DeviceId = deviceId
            Me.Name = name
        End Sub

        ' Override ToString() so that only the Name is shown in the UI
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' The key box is filled before listing because ListGoveeDevices reads the key from it; setting
    ''' the text also fires TextBoxApiKey_TextChanged, which saves it again.
    ''' </summary>
    Private Async Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TextBoxApiKey.Text = My.Settings.ApiKey
        ' Automatically load devices when form loads
        Await ListGoveeDevices()
    End Sub

    ''' <summary>
    ''' These stay empty until a list entry is parsed; the status and toggle handlers stop early
    ''' while the id or model is empty.
    ''' </summary>
    Private selectedDeviceName As String = ""
    Private selectedDeviceId As String = ""
    Private selectedModel As String = ""
    Private apiKey As String = ""

    ''' <summary>
    ''' Reads the device's current power state, then sends the opposite turn command.
    ''' </summary>
    Private Async Sub btnToggle_Click(sender As Object, e As EventArgs) Handles btnToggle.Click
        ' Check if we have selected a device
        If String.IsNullOrEmpty(selectedDeviceId) OrElse String.IsNullOrEmpty(selectedModel) Then
            MessageBox.Show("Please select a device from the list first!")
            Exit Sub
        End If
        ' Set API key header
        client.DefaultRequestHeaders.Clear()
        ' Default headers persist on the shared client, so clearing first keeps repeated clicks
        ' from adding a second key header.
        client.DefaultRequestHeaders.Add("Govee-API-Key", TextBoxApiKey.Text)
        Try
            ' Check current state first
            Dim statusUrl = $"https://developer-api.govee.com/v1/devices/state?device={selectedDeviceId.Replace(":", "%3A")}&model={selectedModel}"
            Dim statusResponse As String = Await client.GetStringAsync(statusUrl)
            ' Determine new state (on or off)
            Dim isOn As Boolean = statusResponse.Contains("""powerState"":""on""")
            Dim newState As String = If(isOn, "off", "on")
            ' Send toggle command
            Dim url As String = "https://developer-api.govee.com/v1/devices/control"
            ' For id X, model M and newState on, the body is {"device": "X","model": "M","cmd":
            ' {"name": "turn", "value": "on"}}.
            Dim jsonData As String = "{""device"": """ & selectedDeviceId & """," &
                                    """model"": """ & selectedModel & """," &
                                    """cmd"": {""name"": ""turn"", ""value"": """ & newState & """}}"
            Dim content As New StringContent(jsonData, Encoding.UTF8, "application/json")
            Dim response As HttpResponseMessage = Await client.PutAsync(url, content)
            ' PutAsync does not throw on an error status, so a rejected command leaves TextBox1
            ' unchanged and shows nothing; only exceptions reach the message box.
            If response.IsSuccessStatusCode Then
                TextBox1.Text = "Success: Turned " & selectedDeviceName & " " & newState.ToUpper()
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses a synchronous WebRequest to a different device-list endpoint and shows the raw body in
    ''' a message box instead of filling the list.
    ''' </summary>
    Private Sub LoadDevices()
        Try
            Dim devicesRequest As WebRequest = WebRequest.Create("https://openapi.api.govee.com/router/api/v1/user/devices")
            devicesRequest.Method = "GET"
            devicesRequest.ContentType = "application/json"
            devicesRequest.Headers.Add("Govee-API-Key", TextBoxApiKey.Text)

            Dim response = devicesRequest.GetResponse()
            Using streamReader As New StreamReader(response.GetResponseStream())
                MessageBox.Show(streamReader.ReadToEnd())
            End Using
        Catch ex As Exception
            MessageBox.Show("Error loading devices: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses the format from ListGoveeDevices: "Lamp | Model: M1 | ID: AA:BB" yields name Lamp,
    ''' model M1 and id AA:BB. Entries with fewer than three parts keep the previous selection.
    ''' </summary>
    Private Sub lstDevices_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstDevices.SelectedIndexChanged
        If lstDevices.SelectedItem IsNot Nothing Then
            Dim deviceText As String = lstDevices.SelectedItem.ToString()
            ' Parse the entry in the format: "Name | Model: model | ID: deviceId"
            Dim parts() As String = deviceText.Split("|"c)
            If parts.Length >= 3 Then
                selectedModel = parts(1).Replace("Model:", "").Trim()
                selectedDeviceId = parts(2).Replace("ID:", "").Trim()
                selectedDeviceName = parts(0).Replace("Name:", "").Trim()
                TextBox1.Text = "Selected: " & selectedDeviceName & " " & selectedModel
            End If
        End If
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged

    End Sub

    ''' <summary>
    ''' Saves on every keystroke, so the key survives restarts without a separate save step.
    ''' </summary>
    Private Sub TextBoxApiKey_TextChanged(sender As Object, e As EventArgs) Handles TextBoxApiKey.TextChanged
        My.Settings.ApiKey = TextBoxApiKey.Text
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Because the client is Shared, its header changes are seen by every later request from any
    ''' handler.
    ''' </summary>
    Private Shared ReadOnly client As New HttpClient()

    ''' <summary>
    ''' Reads the selected device's state and shows a summary line followed by the raw response.
    ''' </summary>
    Private Async Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        '' Ensure a device is selected
        If String.IsNullOrEmpty(selectedDeviceId) OrElse String.IsNullOrEmpty(selectedModel) Then
            TextBox2.Text = "Error: Select a device from the list first."
            Exit Sub
        End If
        '' Define query parameters
        Dim encodedDeviceId = selectedDeviceId.Replace(":", "%3A")
        ' Same colon-only encoding as the toggle handlers.
        Dim url = $"https://developer-api.govee.com/v1/devices/state?device={encodedDeviceId}&model={selectedModel}"

        Try
            ' Set API key header
            client.DefaultRequestHeaders.Clear()
            client.DefaultRequestHeaders.Add("Govee-API-Key", TextBoxApiKey.Text)
            '' Show "Fetching status..." message
            RichTextBox1.Text = "Fetching status..."
            '' Send GET request
            Dim response As String = Await client.GetStringAsync(url)
            '' Parse JSON response
            Dim deviceStatus As String = ""
            ' Extract relevant information (modify based on actual response)
            If response.Contains("""powerState"":""on""") Then
                deviceStatus = "ON"
            ElseIf response.Contains("""powerState"":""off""") Then
                deviceStatus = "OFF"
            Else
                deviceStatus = "UNKNOWN"
            End If
            '' Show device status
            RichTextBox1.Text = "DEVICE STATUS: " & deviceStatus & vbCrLf & "--" & vbCrLf & response
        Catch ex As Exception
            ' GetStringAsync throws on a non-success status, so server rejections also land here.
            RichTextBox1.Text = "Error: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Ignores the list selection and always targets the deviceId and model literals below; it
    ''' reads the body so an error status and the server's message can be shown.
    ''' </summary>
    Private Async Sub btnTurnOn_Click(sender As Object, e As EventArgs) Handles btnTurnOn.Click
        Dim url As String = "https://developer-api.govee.com/v1/devices/control"
        Dim deviceId As String = "00:00:00:00:00:00:00:00"
        Dim model As String = "H5083"

        '' Set headers
        client.DefaultRequestHeaders.Clear()
        client.DefaultRequestHeaders.Add("Govee-API-Key", TextBoxApiKey.Text)
        ' Define request body
        Dim jsonData As String = "{""device"": """ & deviceId & """," &
        """model"": """ & model & """," &
        """cmd"": {""name"": ""turn"", ""value"": ""on""}}"

        Dim content As StringContent = New StringContent(jsonData, Encoding.UTF8, "application/json")

        Try
            ' Send PUT request
            Dim response As HttpResponseMessage = Await client.PutAsync(url, content)
            ' Read response
            Dim responseBody As String = Await response.Content.ReadAsStringAsync()
            If response.IsSuccessStatusCode Then
                MessageBox.Show("Success! Switch is on.")
            Else
                ' The status enum is concatenated into the text, giving its numeric value.
                MessageBox.Show("Error " & response.StatusCode & vbCrLf & responseBody)
            End If
        Catch ex As Exception
            MessageBox.Show("Failed to connect: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Also bound to btnTurnOn.Click, so each click runs this toggle alongside btnTurnOn_Click,
    ''' both sharing the client and its header.
    ''' </summary>
    Private Async Sub Button2_Click(sender As Object, e As EventArgs) Handles btnTurnOn.Click
        ' Check if we have selected a device
        If String.IsNullOrEmpty(selectedDeviceId) OrElse String.IsNullOrEmpty(selectedModel) Then
            MessageBox.Show("Please select a device from the list first!")
            Exit Sub
        End If

        ' Set API key header
        client.DefaultRequestHeaders.Clear()
        client.DefaultRequestHeaders.Add("Govee-API-Key", TextBoxApiKey.Text)

        Try
            ' Check current state first
            Dim statusUrl = $"https://developer-api.govee.com/v1/devices/state?device={selectedDeviceId.Replace(":", "%3A")}&model={selectedModel}"
            Dim statusResponse As String = Await client.GetStringAsync(statusUrl)

            ' Determine new state (on or off)
            Dim isOn As Boolean = statusResponse.Contains("""powerState"":""on""")
            Dim newState As String = If(isOn, "off", "on")

            ' Send toggle command
            Dim url As String = "https://developer-api.govee.com/v1/devices/control"
            Dim jsonData As String = "{""device"": """ & selectedDeviceId & """," &
                                    """model"": """ & selectedModel & """," &
                                    """cmd"": {""name"": ""turn"", ""value"": """ & newState & """}}"

            Dim content As New StringContent(jsonData, Encoding.UTF8, "application/json")
            Dim response As HttpResponseMessage = Await client.PutAsync(url, content)

            If response.IsSuccessStatusCode Then
                ' Unlike btnToggle_Click, this message omits the device name.
                TextBox1.Text = "Success: Turned " & newState.ToUpper()
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the device list and adds one formatted entry per record to lstDevices, the format
    ''' lstDevices_SelectedIndexChanged parses.
    ''' </summary>
    Public Async Function ListGoveeDevices() As Task
        Dim url As String = "https://developer-api.govee.com/v1/devices"

        Try
            ' Configure API key header
            client.DefaultRequestHeaders.Clear()
            client.DefaultRequestHeaders.Add("Govee-API-Key", TextBoxApiKey.Text)

            ' Send GET request to fetch device list
            Dim response As String = Await client.GetStringAsync(url)

            lstDevices.Items.Clear() ' Clear previous entries
            ' Manually parse JSON
            Dim devices() As String = response.Split(New String() {"{""device"":"}, StringSplitOptions.RemoveEmptyEntries)

            For i As Integer = 1 To devices.Length - 1 ' Skip the part before the first device
                Dim deviceData As String = devices(i)

                ' Each piece begins right after {"device":, so the id is the text up to the first
                ' comma with quotes removed; "AA:BB","model":… gives AA:BB.
                Dim deviceId As String = deviceData.Split(","c)(0).Replace("""", "").Trim()

                ' Extract model
                Dim modelStartIndex As Integer = deviceData.IndexOf("""model"":""") + 9
                Dim modelEndIndex As Integer = deviceData.IndexOf("""", modelStartIndex)
                Dim model As String = deviceData.Substring(modelStartIndex, modelEndIndex - modelStartIndex)

                ' Extract device name
                Dim nameStartIndex As Integer = deviceData.IndexOf("""deviceName"":""") + 14
                Dim nameEndIndex As Integer = deviceData.IndexOf("""", nameStartIndex)
                Dim deviceName As String = deviceData.Substring(nameStartIndex, nameEndIndex - nameStartIndex)

                ' Add parsed device info to ListBox as a formatted string
                lstDevices.Items.Add($"{deviceName} | Model: {model} | ID: {deviceId}")

            Next

            ' This is also reached when the response holds no {"device": marker, since the loop
            ' then never runs.
            If lstDevices.Items.Count = 0 Then
                MessageBox.Show("No API-supported devices found in this account.")
            End If

        Catch ex As Exception
            ' This also catches Substring errors when a record lacks the model or name key.
            MessageBox.Show("Error listing devices: " & ex.Message)
        End Try
    End Function

End Class
