Imports System.Runtime.InteropServices

''' <summary>
''' The kernel32 serial calls that Form1 and Form4 use. Built on Windows only; elsewhere
''' stubs\Kernel32Serial.vb takes its place.
''' </summary>
Module Kernel32Serial
    ''' <summary>
    ''' The ANSI entry point takes a port name such as "COM3". The handle comes back as Integer and
    ''' is compared with INVALID_HANDLE_VALUE.
    ''' </summary>
    Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As IntPtr) As Integer
    Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Boolean
    ''' <summary>
    ''' The byte count returned can be less than requested when a timeout expires first.
    ''' </summary>
    Declare Function ReadFile Lib "kernel32" (ByVal hFile As Integer, <Out()> ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As IntPtr) As Boolean
    ''' <summary>
    ''' Declare marshals the String as ANSI, one byte per character, so the count is in bytes.
    ''' </summary>
    Declare Function WriteFile Lib "kernel32" (ByVal hFile As Integer, ByVal lpBuffer As String, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As IntPtr) As Boolean
    Declare Function PurgeComm Lib "kernel32" (ByVal hFile As Integer, ByVal dwFlags As Integer) As Boolean
    ''' <summary>
    ''' This clears the port's error state so I/O can go on. It also reports queue sizes through
    ''' COMSTAT.
    ''' </summary>
    Declare Function ClearCommError Lib "kernel32" (ByVal hFile As Integer, ByRef lpErrors As Integer, ByRef lpStat As COMSTAT) As Boolean
    Declare Function SetCommState Lib "kernel32" (ByVal hFile As Integer, ByRef lpDCB As DCB) As Boolean
    ''' <summary>
    ''' Unlike the other calls, this one takes the handle as IntPtr.
    ''' </summary>
    Declare Function GetCommTimeouts Lib "kernel32" (ByVal hFile As IntPtr, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
    Declare Function SetCommTimeouts Lib "kernel32" (ByVal hFile As Integer, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
End Module
