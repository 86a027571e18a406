Imports System.Runtime.InteropServices

''' <summary>
''' The structures and constants of the kernel32 serial calls that Form1 and Form4 use.
''' </summary>
Module Kernel32
    ''' <summary>
    ''' A creation disposition for CreateFile. It opens the port only if it already exists, and
    ''' fails otherwise.
    ''' </summary>
    Public Const OPEN_EXISTING As Integer = 3
    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    ''' <summary>
    ''' CreateFile returns -1 on failure. Handles are kept as Integer here, so callers compare
    ''' against this value.
    ''' </summary>
    Public Const INVALID_HANDLE_VALUE As Integer = -1
    ''' <summary>
    ''' The purge flags are combined with Or. The ABORT flags cancel pending operations and the
    ''' CLEAR flags empty the driver buffers.
    ''' </summary>
    Public Const PURGE_TXABORT As Integer = &H1
    Public Const PURGE_RXABORT As Integer = &H2
    Public Const PURGE_TXCLEAR As Integer = &H4
    Public Const PURGE_RXCLEAR As Integer = &H8
    Public Const NOPARITY As Byte = 0
    Public Const ONESTOPBIT As Byte = 0

    ''' <summary>
    ''' Sequential layout keeps the fields in the native DCB order. DCBlength must hold the
    ''' structure size before SetCommState.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure DCB
        Public DCBlength As Integer
        Public BaudRate As Integer
        ''' <summary>
        ''' Packs the native DCB's one-bit flags into a single Integer.
        ''' </summary>
        Public fBitFields As Integer
        Public wReserved As Short
        Public XonLim As Short
        Public XoffLim As Short
        Public ByteSize As Byte
        Public Parity As Byte
        Public StopBits As Byte
        Public XonChar As Byte
        Public XoffChar As Byte
        Public ErrorChar As Byte
        Public EofChar As Byte
        Public EvtChar As Byte
        Public wReserved1 As Short
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure COMSTAT
        Public fBitFields As Integer
        ''' <summary>
        ''' ClearCommError fills this. cbInQue is the count of received bytes not yet read.
        ''' </summary>
        Public cbInQue As Integer
        Public cbOutQue As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure COMMTIMEOUTS
        ''' <summary>
        ''' All values are in milliseconds. A read's total timeout is the multiplier times the byte
        ''' count, plus the constant.
        ''' </summary>
        Public ReadIntervalTimeout As Integer
        Public ReadTotalTimeoutMultiplier As Integer
        Public ReadTotalTimeoutConstant As Integer
        Public WriteTotalTimeoutMultiplier As Integer
        Public WriteTotalTimeoutConstant As Integer
    End Structure
End Module
