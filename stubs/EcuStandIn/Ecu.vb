''' <summary>
''' Stand-in for the ENIGMA Fire+V engine control unit: answers the serial commands of
''' shared/ECU.md over TCP on 127.0.0.1, from 64 KiB of memory, a session, a password, the mode
''' register and the engine readings given on the command line.
''' </summary>
Public Class Ecu
    Public Port As Integer = 50300
    Public MemoryFile As String = ""
    Public Password As String = ""
    Public Version As String = "03.10"
    Public Model As String = "Yv06"
    Public ProgramDate As String = "20240101"
    Public Rpm As Integer = 0
    Public Throttle As Integer = 0
    Public ThrottleSensor As Integer = 568
    Public TemperatureSensor As Integer = 2000
    Public ReadOnly Memory(&HFFFF) As Byte
    Public RunningMode As Integer = 0
    Public StoredMode As Integer = 0

    Private ReadOnly writeBuffer(2047) As Byte
    Private session As String = ""
    Private listener As TcpListener
    Private client As TcpClient

    Public Sub Start()
        If MemoryFile <> "" AndAlso File.Exists(MemoryFile) Then
            Dim saved As Byte() = File.ReadAllBytes(MemoryFile)
            Array.Copy(saved, Memory, Math.Min(saved.Length, Memory.Length))
        End If
        listener = New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Dim t As New Thread(AddressOf Serve)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub [Stop]()
        listener.Stop()
        If client IsNot Nothing Then client.Close()
    End Sub

    Private Sub Serve()
        Try
            While True
                client = listener.AcceptTcpClient()
                Using client
                    client.NoDelay = True
                    Try
                        Talk(client)
                    Catch ex As IOException
                    End Try
                    session = ""
                End Using
            End While
        Catch ex As Exception
            ' Stop ends the listener.
        End Try
    End Sub

    Private Function ReadText(ByVal stream As NetworkStream, ByVal count As Integer) As String
        Dim buffer(count - 1) As Byte
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = stream.Read(buffer, got, count - got)
            If n = 0 Then Throw New IOException("closed")
            got += n
        End While
        Return Encoding.ASCII.GetString(buffer)
    End Function

    ' Reads one command: the letter tells its length, since commands carry no terminator.
    Private Sub Talk(ByVal client As TcpClient)
        Dim stream As NetworkStream = client.GetStream()
        While True
            Dim command As String = ReadText(stream, 1)
            Select Case command
                Case "v"
                    command &= ReadText(stream, 23)
                    Thread.Sleep(20)
                    If stream.DataAvailable Then command &= ReadText(stream, client.Available)
                Case "q", "s"
                    command &= ReadText(stream, 2)
                Case "m"
                    command &= ReadText(stream, 2)
                    Thread.Sleep(5)
                    If stream.DataAvailable Then command &= ReadText(stream, 5)
                Case "r", "w"
                    command &= ReadText(stream, 7)
                Case "i"
                    command &= ReadText(stream, 8)
                Case "b"
                    command &= ReadText(stream, 11)
                    command &= ReadText(stream, 2 * Convert.ToInt32(command.Substring(9, 2), 16))
                Case Else
                    Continue While
            End Select
            Dim reply As String = Answer(command)
            If reply <> "" Then
                Dim bytes As Byte() = Encoding.ASCII.GetBytes(reply)
                stream.Write(bytes, 0, bytes.Length)
            End If
        End While
    End Sub

    Private Function Word(ByVal address As Integer) As Integer
        Return Memory(address) * &H100 + Memory(address + 1)
    End Function

    ' The word of a map block at the cell of the current rpm and throttle.
    Private Function MapCell(ByVal bank As Integer) As Integer
        Dim column As Integer = Math.Min((Rpm + 250) \ 500, 31)
        Dim row As Integer = Math.Min((Throttle + 25) \ 50, 20)
        Return Word(&H2000 + bank * &H800 + (row * 32 + column) * 2)
    End Function

    Public Overridable Function Answer(ByVal command As String) As String
        Dim number As String = command.Substring(1, 2)
        If command(0) = "v"c Then
            ' The sign-on reply is always 30 bytes, an error one too.
            If session <> "" And session <> number Then Return "E1".PadRight(30)
            If command.Substring(8) <> Password.PadRight(16) Then Return "E2".PadRight(30)
            session = number
            Return ("V:" & Version & Model & "UP" & ProgramDate).PadRight(30)
        End If
        If number <> session Then Return "E1"
        Select Case command(0)
            Case "q"c
                session = ""
                Return ""
            Case "r"c
                Dim address As Integer = Convert.ToInt32(command.Substring(4, 4), 16)
                Dim reply As New StringBuilder("R" & command.Substring(4, 4) & ":")
                For i As Integer = 0 To 31
                    reply.Append(Memory((address + i) And &HFFFF).ToString("X2"))
                Next
                Return reply.ToString() & Sum(reply.ToString()).ToString("X4")
            Case "i"c
                Dim block As Integer = Convert.ToInt32(command.Substring(4, 4), 16) And &HF800
                Array.Copy(Memory, block, writeBuffer, 0, 2048)
                Return "I" & command.Substring(4, 4) & ":"
            Case "b"c
                Dim offset As Integer = Convert.ToInt32(command.Substring(4, 4), 16)
                Dim data As String = command.Substring(12)
                For i As Integer = 0 To data.Length \ 2 - 1
                    writeBuffer((offset + i) And 2047) = Convert.ToByte(data.Substring(i * 2, 2), 16)
                Next
                Return "B" & command.Substring(4, 4) & ":" & Sum(command).ToString("X4")
            Case "w"c
                Dim block As Integer = Convert.ToInt32(command.Substring(4, 4), 16) And &HF800
                Array.Copy(writeBuffer, 0, Memory, block, 2048)
                If MemoryFile <> "" Then File.WriteAllBytes(MemoryFile, Memory)
                Return "W" & command.Substring(4, 4) & ":"
            Case "m"c
                If command.Length >= 8 Then
                    StoredMode = Convert.ToInt32(command.Substring(4, 4), 16)
                    RunningMode = StoredMode
                End If
                Return "M" & RunningMode.ToString("X4") & "," & StoredMode.ToString("X4")
            Case "s"c
                Dim fields As Integer() = {0, Rpm, Throttle, ThrottleSensor, 0, TemperatureSensor, 0, _
                    Word(&H2020), 0, 0, 0, MapCell(2), MapCell(10), 0}
                Dim text As New StringBuilder("S")
                For i As Integer = 0 To 13
                    If i = 1 Then text.Append(":") Else If i > 1 Then text.Append(",")
                    text.Append(fields(i).ToString("X4"))
                Next
                Return text.ToString() & vbLf
        End Select
        Return ""
    End Function

    ' The low 16 bits of the sum of the character codes.
    Private Shared Function Sum(ByVal text As String) As Integer
        Dim total As Integer = 0
        For Each c As Char In text
            total += AscW(c)
        Next
        Return total And &HFFFF
    End Function
End Class
