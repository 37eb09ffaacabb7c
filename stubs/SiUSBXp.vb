' Stand-in for the Silicon Labs USBXpress driver (SiUSBXp.dll) and the UBRG board behind it,
' which cannot be had here. It keeps every block written, prints it in hex, and answers reads
' from queued reply bytes. A build for the real board uses the driver's own declarations instead.
Imports System.Runtime.CompilerServices

Public Module SiUSBXp
    Public Const SI_RETURN_SERIAL_NUMBER As Integer = 0
    Private Const SI_DEVICE_NOT_FOUND As Integer = &HFF

    Public hUSBDevice As Integer
    Public Status As Integer

    ''' <summary>Boards attached to the stand-in.</summary>
    Public AttachedBoards As Integer = 1
    ''' <summary>Every block sent with SI_Write, in order.</summary>
    Public WrittenBlocks As New List(Of Byte())
    ''' <summary>Reply bytes that SI_Read hands out; zeros once empty.</summary>
    Public QueuedReplies As New Queue(Of Byte)

    Public Function SI_GetNumDevices(ByRef numDevices As Integer) As Integer
        numDevices = AttachedBoards
        Return If(AttachedBoards > 0, 0, SI_DEVICE_NOT_FOUND)
    End Function

    Public Function SI_GetProductString(deviceNum As Integer, ByRef productString As Byte, options As Integer) As Integer
        If deviceNum < 0 OrElse deviceNum >= AttachedBoards Then Return SI_DEVICE_NOT_FOUND
        Dim serial() As Byte = Text.Encoding.ASCII.GetBytes("UBRG" & deviceNum.ToString("D4") & vbNullChar)
        Unsafe.CopyBlock(productString, serial(0), serial.Length)
        Return 0
    End Function

    Public Function SI_SetTimeouts(readTimeout As Integer, writeTimeout As Integer) As Integer
        Return 0
    End Function

    Public Function SI_Open(deviceNum As Integer, ByRef handle As Integer) As Integer
        If deviceNum < 0 OrElse deviceNum >= AttachedBoards Then Return SI_DEVICE_NOT_FOUND
        handle = deviceNum + 1
        Return 0
    End Function

    Public Function SI_Close(handle As Integer) As Integer
        Return 0
    End Function

    Public Function SI_Write(handle As Integer, ByRef buffer As Byte, bytesToWrite As Integer, ByRef bytesWritten As Integer, overlapped As Integer) As Integer
        Dim block(bytesToWrite - 1) As Byte
        If bytesToWrite > 0 Then Unsafe.CopyBlock(block(0), buffer, bytesToWrite)
        WrittenBlocks.Add(block)
        Console.WriteLine("SI_Write: " & BitConverter.ToString(block).Replace("-", " "))
        bytesWritten = bytesToWrite
        Return 0
    End Function

    Public Function SI_Read(handle As Integer, ByRef buffer As Byte, bytesToRead As Integer, ByRef bytesReturned As Integer, overlapped As Integer) As Integer
        Dim reply(bytesToRead - 1) As Byte
        For i As Integer = 0 To bytesToRead - 1
            If QueuedReplies.Count > 0 Then reply(i) = QueuedReplies.Dequeue()
        Next
        If bytesToRead > 0 Then Unsafe.CopyBlock(buffer, reply(0), bytesToRead)
        bytesReturned = bytesToRead
        Return 0
    End Function
End Module
