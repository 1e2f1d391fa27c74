' A stand-in for the smart-light cloud's v1 API at developer-api.govee.com, which GoveeGO calls and
' no machine here reaches. It serves only Form1's three calls (the device list, a device's state and
' the turn command) for the devices of a file, each of which starts off, and keeps their state in
' memory. start.sh beside it points the cloud's name at this machine and starts it.
' Usage: mono CloudStandIn.exe API_KEY DEVICES_FILE, a device a line: id, model, name
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module CloudStandIn

    Class Device
        Public Id, Model, Name As String
        Public IsOn As Boolean
    End Class

    Sub Main(args As String())
        Dim devices As New List(Of Device)
        For Each line In File.ReadAllLines(args(1)).Where(Function(l) l.Trim() <> "")
            Dim parts = line.Split({","c}, 3)
            devices.Add(New Device With {.Id = parts(0).Trim(), .Model = parts(1).Trim(), .Name = parts(2).Trim()})
        Next
        Dim listener As New HttpListener()
        listener.Prefixes.Add("https://developer-api.govee.com:443/")
        listener.Start()
        Console.WriteLine("Serving " & devices.Count & " devices")
        Do
            Dim context = listener.GetContext()
            Dim status = 200
            Dim reply As JObject
            Try
                reply = Answer(context.Request, args(0), devices, status)
            Catch ex As Exception
                reply = Refuse(status, 400, ex.Message)
            End Try
            Dim bytes = Encoding.UTF8.GetBytes(reply.ToString(Formatting.None))
            context.Response.StatusCode = status
            context.Response.ContentType = "application/json"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Function Answer(request As HttpListenerRequest, key As String, devices As List(Of Device), ByRef status As Integer) As JObject
        If request.Headers("Govee-API-Key") <> key Then Return Refuse(status, 401, "Invalid API Key")
        Select Case request.HttpMethod & " " & request.Url.AbsolutePath
            Case "GET /v1/devices"
                Dim list = devices.Select(Function(d) New JObject From {{"device", d.Id}, {"model", d.Model}, {"deviceName", d.Name},
                                                                        {"controllable", True}, {"retrievable", True}, {"supportCmds", New JArray("turn")}})
                Return New JObject From {{"data", New JObject From {{"devices", New JArray(list)}}}, {"message", "Success"}, {"code", 200}}
            Case "GET /v1/devices/state"
                Dim device = Find(devices, request.QueryString("device"), request.QueryString("model"))
                If device Is Nothing Then Return Refuse(status, 400, "Device not found")
                ' Every device reports online here whatever happens, where the cloud reports each
                ' device's real connection.
                Dim properties As New JArray(New JObject From {{"online", True}}, New JObject From {{"powerState", If(device.IsOn, "on", "off")}})
                Return New JObject From {{"data", New JObject From {{"device", device.Id}, {"model", device.Model}, {"properties", properties}}},
                                         {"message", "Success"}, {"code", 200}}
            Case "PUT /v1/devices/control"
                Dim body = JObject.Parse(New StreamReader(request.InputStream).ReadToEnd())
                Dim device = Find(devices, CStr(body("device")), CStr(body("model")))
                If device Is Nothing Then Return Refuse(status, 400, "Device not found")
                ' The command name is ignored here, so any command whose value is not "on" powers
                ' the device off, whereas the cloud's v1 API also takes brightness and colour
                ' commands and changes only that setting.
                device.IsOn = CStr(body("cmd")("value")) = "on"
                Return New JObject From {{"code", 200}, {"message", "Success"}, {"data", New JObject()}}
        End Select
        Return Refuse(status, 404, "Not found")
    End Function

    Function Find(devices As List(Of Device), id As String, model As String) As Device
        Return devices.FirstOrDefault(Function(d) d.Id = id AndAlso d.Model = model)
    End Function

    Function Refuse(ByRef status As Integer, code As Integer, message As String) As JObject
        status = code
        Return New JObject From {{"code", code}, {"message", message}}
    End Function
End Module
