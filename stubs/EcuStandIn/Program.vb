''' <summary>
''' The ECU stand-in's command line: --port N, --memory FILE, --password TEXT, --version VV.VV,
''' --model NAME, --rpm N, --throttle N (0-1000), --tps N (raw 0-4095), --temp N (raw sensor).
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim ecu As New Ecu
        For i As Integer = 0 To args.Length - 2 Step 2
            Dim value As String = args(i + 1)
            Select Case args(i)
                Case "--port" : ecu.Port = CInt(value)
                Case "--memory" : ecu.MemoryFile = value
                Case "--password" : ecu.Password = value
                Case "--version" : ecu.Version = value
                Case "--model" : ecu.Model = value
                Case "--rpm" : ecu.Rpm = CInt(value)
                Case "--throttle" : ecu.Throttle = CInt(value)
                Case "--tps" : ecu.ThrottleSensor = CInt(value)
                Case "--temp" : ecu.TemperatureSensor = CInt(value)
            End Select
        Next
        ecu.Start()
        Console.WriteLine("ECU stand-in on 127.0.0.1:" & ecu.Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
