Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Stand-in for the kernel32 serial calls (CreateFile, ReadFile, WriteFile, CloseHandle,
''' PurgeComm, ClearCommError, SetCommState, GetCommTimeouts, SetCommTimeouts) where Windows is
''' not there. A serial port is a TCP connection on this machine: the environment variable
''' ELLAREN_COMPORTS names each port and its address, for example COM3=127.0.0.1:50300, several
''' separated by ";".
''' </summary>
Module Kernel32Serial

    Private Class SerialLine
        Public Client As TcpClient
        Public Timeouts As COMMTIMEOUTS
        ' The time the next empty ClearCommError poll stops waiting for a reply.
        Public WaitUntil As Date
    End Class

    Private ReadOnly lines As New Dictionary(Of Integer, SerialLine)
    Private nextHandle As Integer = 100

    ''' <summary>The ports of ELLAREN_COMPORTS: port name to "host:port".</summary>
    Friend Function ComPorts() As Dictionary(Of String, String)
        Dim ports As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each entry As String In (Environment.GetEnvironmentVariable("ELLAREN_COMPORTS") & "").Split(";"c)
            Dim pair As String() = entry.Split("="c)
            If pair.Length = 2 AndAlso pair(0).Trim() <> "" Then ports(pair(0).Trim()) = pair(1).Trim()
        Next
        Return ports
    End Function

    Public Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As IntPtr) As Integer
        Dim address As String = Nothing
        If Not ComPorts().TryGetValue(lpFileName.Replace("\\.\", ""), address) Then Return INVALID_HANDLE_VALUE
        Dim line As New SerialLine
        ' A port whose far end does not listen opens like a cable with nothing on it: no reply.
        Try
            Dim hostPort As String() = address.Split(":"c)
            line.Client = New TcpClient(hostPort(0), CInt(hostPort(1)))
            line.Client.NoDelay = True
        Catch ex As SocketException
            line.Client = Nothing
        End Try
        SyncLock lines
            nextHandle += 1
            lines(nextHandle) = line
            Return nextHandle
        End SyncLock
    End Function

    Private Function Find(ByVal hFile As Integer) As SerialLine
        Dim line As SerialLine = Nothing
        SyncLock lines
            lines.TryGetValue(hFile, line)
        End SyncLock
        Return line
    End Function

    Private Function Waiting(ByVal line As SerialLine) As Integer
        If line.Client Is Nothing Then Return 0
        Try
            Return line.Client.Client.Available
        Catch ex As ObjectDisposedException
            Return 0
        End Try
    End Function

    Public Function CloseHandle(ByVal hObject As Integer) As Boolean
        Dim line As SerialLine = Find(hObject)
        If line Is Nothing Then Return False
        SyncLock lines
            lines.Remove(hObject)
        End SyncLock
        If line.Client IsNot Nothing Then line.Client.Close()
        Return True
    End Function

    ''' <summary>Returns when the count is read, or the interval or total time runs out.</summary>
    Public Function ReadFile(ByVal hFile As Integer, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As IntPtr) As Boolean
        Dim line As SerialLine = Find(hFile)
        lpNumberOfBytesRead = 0
        If line Is Nothing Then Return False
        ' When ReadTotalTimeoutConstant and ReadTotalTimeoutMultiplier are both zero, the deadline
        ' is now, so the loop returns at once with nothing read; on Windows both zero means total
        ' timeouts are not used, and the call waits for the bytes.
        Dim total As Date = Date.Now.AddMilliseconds(line.Timeouts.ReadTotalTimeoutConstant + line.Timeouts.ReadTotalTimeoutMultiplier * nNumberOfBytesToRead)
        While lpNumberOfBytesRead < nNumberOfBytesToRead
            Dim limit As Date = total
            If lpNumberOfBytesRead > 0 AndAlso line.Timeouts.ReadIntervalTimeout > 0 Then
                Dim interval As Date = Date.Now.AddMilliseconds(line.Timeouts.ReadIntervalTimeout)
                If interval < limit Then limit = interval
            End If
            Dim micro As Long = CLng((limit - Date.Now).TotalMilliseconds * 1000)
            If micro <= 0 OrElse line.Client Is Nothing Then
                If line.Client Is Nothing Then Thread.Sleep(CInt(Math.Max(0, micro \ 1000)))
                Exit While
            End If
            If Not line.Client.Client.Poll(CInt(Math.Min(micro, Integer.MaxValue)), SelectMode.SelectRead) Then Exit While
            Dim got As Integer = line.Client.Client.Receive(lpBuffer, lpNumberOfBytesRead, nNumberOfBytesToRead - lpNumberOfBytesRead, SocketFlags.None)
            If got = 0 Then Exit While
            lpNumberOfBytesRead += got
        End While
        Return True
    End Function

    Public Function WriteFile(ByVal hFile As Integer, ByVal lpBuffer As String, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As IntPtr) As Boolean
        Dim line As SerialLine = Find(hFile)
        lpNumberOfBytesWritten = 0
        If line Is Nothing Then Return False
        line.WaitUntil = Date.Now.AddSeconds(1)
        If line.Client Is Nothing Then
            lpNumberOfBytesWritten = nNumberOfBytesToWrite
            Return True
        End If
        Try
            lpNumberOfBytesWritten = line.Client.Client.Send(Text.Encoding.GetEncoding(28591).GetBytes(lpBuffer.Substring(0, nNumberOfBytesToWrite)))
        Catch ex As SocketException
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Drops the input waiting on the line.</summary>
    Public Function PurgeComm(ByVal hFile As Integer, ByVal dwFlags As Integer) As Boolean
        Dim line As SerialLine = Find(hFile)
        If line Is Nothing Then Return False
        ' dwFlags is ignored: only waiting input is dropped, whatever the flags, while the Windows
        ' call clears or aborts just the input or output buffers named by its PURGE_ flags.
        Dim drop(4095) As Byte
        While Waiting(line) > 0
            line.Client.Client.Receive(drop)
        End While
        line.WaitUntil = Date.Now.AddSeconds(1)
        Return True
    End Function

    ''' <summary>
    ''' Puts the bytes waiting into cbInQue. On an empty line it waits for the first byte until
    ''' a second after the last write, as the real call's polling loop would take.
    ''' </summary>
    Public Function ClearCommError(ByVal hFile As Integer, ByRef lpErrors As Integer, ByRef lpStat As COMSTAT) As Boolean
        Dim line As SerialLine = Find(hFile)
        ' lpErrors stays 0, so no framing, overrun or parity error is ever reported, as the
        ' Windows call can.
        lpErrors = 0
        lpStat.cbInQue = 0
        If line Is Nothing Then Return False
        If Waiting(line) = 0 Then
            Dim micro As Long = CLng((line.WaitUntil - Date.Now).TotalMilliseconds * 1000)
            If micro > 0 Then
                If line.Client Is Nothing Then
                    Thread.Sleep(CInt(micro \ 1000))
                Else
                    line.Client.Client.Poll(CInt(micro), SelectMode.SelectRead)
                End If
            End If
        End If
        lpStat.cbInQue = Waiting(line)
        Return True
    End Function

    Public Function SetCommState(ByVal hFile As Integer, ByRef lpDCB As DCB) As Boolean
        ' The DCB is ignored: baud rate, parity and the other settings change nothing here, while
        ' Windows applies them to the port; the result only tells whether the handle is open.
        Return Find(hFile) IsNot Nothing
    End Function

    Public Function GetCommTimeouts(ByVal hFile As IntPtr, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
        Dim line As SerialLine = Find(hFile.ToInt32())
        If line Is Nothing Then Return False
        lpCommTimeouts = line.Timeouts
        Return True
    End Function

    Public Function SetCommTimeouts(ByVal hFile As Integer, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
        Dim line As SerialLine = Find(hFile)
        If line Is Nothing Then Return False
        line.Timeouts = lpCommTimeouts
        Return True
    End Function
End Module
