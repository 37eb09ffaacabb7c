' Drives a USB bridge board through the SI_ calls by building fixed-size command packets and
' sending them on the shared hUSBDevice handle. A caller constructs the class and calls
' Open(usbno, True) to fill that handle. BridgeType must hold C51 or RISC1, because the
' dispatching methods near the end choose a packet layout from it. The short public wrappers only
' pick a HeaderCode and a command, then hand off to a few low-level senders. Each sender writes a
' packet, pauses 1 ms, and then reads either a one-byte status or an n-byte reply. Header codes
' above &HFF are sent high byte first, so IC and IAP commands share their low byte and differ only
' in the first byte.
Imports System.Runtime.InteropServices
Public Class UBRG_Bridge

#Region "Public Global Variables"

    ''' <summary>
    ''' Index passed to SI_Open. The board-counting constructor sets it to 0 when at least one board
    ''' is found. Open overwrites it with usbno on every call, even when the handle is already open.
    ''' </summary>
    Public deviceNo As UInteger
    ''' <summary>
    ''' Becomes True only after SI_Open returns 0 in Open. While it is True, later Open(…, True)
    ''' calls skip SI_Open. Open(…, False) clears it.
    ''' </summary>
    Public isOpen As Boolean = False

    ''' <summary>
    ''' Starts at 0, which matches neither RISC1 (&amp;HFF) nor C51 (&amp;H51). Until it is set, the
    ''' dispatching methods match no Case, send nothing, and return {0} where they return bytes.
    ''' </summary>
    Public BridgeType As BRIGDETYPE
    ''' <summary>
    ''' In this class only OpenFileFlag is touched, when the board-counting constructor sets it to
    ''' False.
    ''' </summary>
    Public iapFileFormat As IAPFILEFORMATFORUID
    Public iapFwFormat As CONFIG30

#End Region

#Region "Public Enum Variables"
    ''' <summary>
    ''' Command codes that go into byte 1 of the CommmonUBRGWrite and CommonUBRGRead packets.
    ''' GET_FIRMWARE_VERSION also shrinks the CommonUBRGRead packet to 5 bytes.
    ''' </summary>
    Public Enum COMMONUBRGCMD
        GET_FIRMWARE_VERSION = &H1
    End Enum

    Public Enum IAPFW51COMMAND
        IAP_TAG_FW_VERSION = &H0
        WRITE_START_ADDR = &H1
        WRITE_N_BYTE = &H2
        READ_START_ADDR = &H3
        READ_N_BYTE = &H4
        CODE_CTRL = &H5
        FLASH_KEY = &H6
        [STATUS] = &H7
        CFG_INFO = &H8
    End Enum

    ''' <summary>
    ''' Selects the packet layout. C51 goes through the eight-byte UBRGWrite/UBRGRead form with a
    ''' two-byte header. RISC1 goes through the RISC1 senders, which keep only the low byte of the
    ''' header.
    ''' </summary>
    Public Enum BRIGDETYPE
        [RISC1] = &HFF
        [C51] = &H51
    End Enum

    ''' <summary>
    ''' Senders split each code into a high and a low byte, so &amp;H81 goes out as 00 81 and
    ''' &amp;H481 as 04 81. Each IAP code is its IC counterpart plus &amp;H400. Read codes are write
    ''' codes plus &amp;H40, sequence codes are single codes plus 4, and each extra data byte adds
    ''' 8, so a 3-byte single write is &amp;H11. COMMON_UBRG_CMD and RISC1_UBRG_COMMAND share
    ''' &amp;HFF.
    ''' </summary>
    Public Enum HeaderCode As Integer
        'Header for UBRG_USB
        COMMON_UBRG_CMD = &HFF
        M8051_UBRG_COMMAND = &H3
        RISC1_UBRG_COMMAND = &HFF
        IC_ONLY_CMD = &H81
        IC_CMD_AND_SINGLE_DATA_WRITE_1BYTE = &H1
        IC_CMD_AND_SINGLE_DATA_WRITE_2BYTE = &H9
        IC_CMD_AND_SINGLE_DATA_WRITE_3BYTE = &H11
        IC_CMD_AND_SINGLE_DATA_WRITE_4BYTE = &H19
        IC_CMD_AND_SINGLE_DATA_READ_1BYTE = &H41
        IC_CMD_AND_SINGLE_DATA_READ_2BYTE = &H49
        IC_CMD_AND_SINGLE_DATA_READ_3BYTE = &H51
        IC_CMD_AND_SINGLE_DATA_READ_4BYTE = &H59
        IC_CMD_AND_SEQUENCE_DATA_WRITE_1BYTE = &H5
        IC_CMD_AND_SEQUENCE_DATA_WRITE_2BYTE = &HD
        IC_CMD_AND_SEQUENCE_DATA_WRITE_3BYTE = &H15
        IC_CMD_AND_SEQUENCE_DATA_WRITE_4BYTE = &H1D
        IC_CMD_AND_SEQUENCE_DATA_READ_1BYTE = &H45
        IC_CMD_AND_SEQUENCE_DATA_READ_2BYTE = &H4D
        IC_CMD_AND_SEQUENCE_DATA_READ_3BYTE = &H55
        IC_CMD_AND_SEQUENCE_DATA_READ_4BYTE = &H5D
        IAP_ONLY_CMD = &H481
        IAP_CMD_AND_SINGLE_DATA_WRITE_1BYTE = &H401
        IAP_CMD_AND_SINGLE_DATA_WRITE_2BYTE = &H409
        IAP_CMD_AND_SINGLE_DATA_WRITE_3BYTE = &H411
        IAP_CMD_AND_SINGLE_DATA_WRITE_4BYTE = &H419
        IAP_CMD_AND_SINGLE_DATA_READ_1BYTE = &H441
        IAP_CMD_AND_SINGLE_DATA_READ_2BYTE = &H449
        IAP_CMD_AND_SINGLE_DATA_READ_3BYTE = &H451
        IAP_CMD_AND_SINGLE_DATA_READ_4BYTE = &H459
        IAP_CMD_AND_SEQUENCE_DATA_WRITE_1BYTE = &H405
        ''' <summary>
        ''' Falls outside the plus-&amp;H400 pattern: its high byte is 0, so two-byte senders emit
        ''' it as 00 0B.
        ''' </summary>
        IAP_CMD_AND_SEQUENCE_DATA_WRITE_1BYTE_RISC1 = &HB
        IAP_CMD_AND_SEQUENCE_DATA_WRITE_2BYTE = &H40D
        IAP_CMD_AND_SEQUENCE_DATA_WRITE_3BYTE = &H415
        IAP_CMD_AND_SEQUENCE_DATA_WRITE_4BYTE = &H41D
        IAP_CMD_AND_SEQUENCE_DATA_READ_1BYTE = &H445
        IAP_CMD_AND_SEQUENCE_DATA_READ_2BYTE = &H44D
        IAP_CMD_AND_SEQUENCE_DATA_READ_3BYTE = &H455
        IAP_CMD_AND_SEQUENCE_DATA_READ_4BYTE = &H45D
    End Enum

    ''' <summary>
    ''' Codes up to &amp;HFF fit the single command byte of UBRGWrite, UBRGRead and the
    ''' RISC1_1/_2/_8 senders. The _RISC1 codes above &amp;HFF are meant for UBRGWriteRISC1 and
    ''' UBRGReadRISC1, which send them high byte first, so &amp;H703 goes out as 07 03.
    ''' </summary>
    Public Enum UBRGCMD
        IC_SERIES_SETTING = &H5
        LDO_SETTING = &H6
        LDO_SETTING_RISC1 = &H701
        GET_POWER_PIN_VOLTAGE = &H7
        GET_POWER_PIN_VOLTAGE_RISC1 = &H703
        UBRG_IO_CONTROL = &H8
        UBRG_IO_CONTROL_RISC1 = &H705
        READ_UBRG_CONTROL_REGISTER_C51 = &H9
        READ_UBRG_CONTROL_REGISTER_RISC1 = &H702
        WRITE_UBRG_CONTROL_REGISTER = &HA
        WRITE_UBRG_CONTROL_REGISTER_RISC1 = &H704
        CHANGE_2W_SCL_CLOCK_RATE = &HB
        CHANGE_OCD_SLAVE_ADDRESS = &HC
        SET_UBRG_INTERFACE = &H40
        CHANGE_SW_I2C_SLAVE_ADDRESS = &H41
        SET_I2C_CLOCK_RATE = &H42
        SET_UART1_Baud_Rate = &H43
        SET_SW_I2C_ACK_DELAY = &H4F
    End Enum

    ''' <summary>
    ''' ProgCode is an array, so copying this structure copies the array reference rather than the
    ''' code bytes.
    ''' </summary>
    Public Structure IAPFILEFORMATFORUID
        Public dwFormatVer As UInteger
        Public dwHeadBlkBytes As UInteger
        Public acIcName As String
        Public dwProgCodeBytes As UInteger
        Public dwProgCodeDatOff As UInteger
        Public dwProgCodeStartAddr As UInteger
        Public dwProgCodeEndAddr As UInteger
        Public dwProgCodeCheckSum As UInteger
        Public dwCodeUnitByte As UInteger
        Public iVoltMin As Single
        Public iVoltMid As Single
        Public iVoltMax As Single
        Public iVoltDft As Single
        Public iVoltUsr As Single
        Public ProgCode() As Byte
        Public OpenFileFlag As Boolean
        Public type As Byte

    End Structure

    Public Structure CONFIG30
        Public C As Byte
        Public F As Byte
        Public G As Byte
        Public cfg_length As Byte
        Public start_addr As Short
        Public end_addr As Short
        Public checksum As Short
        Public I As Byte
        Public A As Byte
        Public P As Byte
        Public FW_version As Byte
        Public PageSize As Byte
        Public FlashDelayTime As Byte
        Public iapCtrl As Byte
        Public Reserved0 As Byte
        Public PowerOnDelay As Short
        Public intoIapModelO As Short
        Public UartBaudRate As Byte
        Public Reserved1 As Byte
        Public Reserved2 As Byte
        Public Reserved3 As Byte
        Public Reserved4 As Byte
        Public Reserved5 As Byte
        Public Reserved6 As Byte
        Public Reserved7 As Byte
        Public Reserved8 As Byte
        Public Reserved9 As Byte
        Public IC_Name_LEN As Byte
        Public IC_Name As String
    End Structure


#End Region

#Region "Public Inital Class (The First Thing You Should Do In Your Code Is USE THIS"
    ''' <summary>
    ''' Status comes back True only when SI_GetNumDevices succeeds and reports a board. Only the
    ''' first board is taken, because the loop exits after one pass.
    ''' </summary>
    Public Sub New(ByRef Status As Boolean)
        Dim lNumDevices As Integer
        Dim boXpressBoardIsPresent As Boolean
        Dim boUsbClockRet As Boolean
        ' New Byte(256) allocates 257 bytes. The first element of this buffer is what gets handed
        ' to SI_GetProductString.
        Dim txdbuf() As Byte = New Byte(256) {}
        boXpressBoardIsPresent = True
        ' The numeric return code is stored in the Boolean Status, so 0 becomes False and any
        ' other code becomes True. The test Status = 0 below therefore holds exactly when the code
        ' was 0.
        Status = SI_GetNumDevices(lNumDevices)
        If Status = 0 Then
            ' When lNumDevices is 0 the loop does not run and deviceNo keeps its default of 0.
            For i As Integer = 0 To lNumDevices - 1
                SI_GetProductString(i, txdbuf(0), SI_RETURN_SERIAL_NUMBER)
                deviceNo = i
                Exit For
            Next


            ' Timeouts are set here before any handle exists. Open sets them again right before
            ' SI_Open.
            boUsbClockRet = SI_SetTimeouts(10000, 10000)

            boXpressBoardIsPresent = lNumDevices > 0
        Else
            boXpressBoardIsPresent = False
        End If

        Status = boXpressBoardIsPresent
        iapFileFormat.OpenFileFlag = False
    End Sub
    ''' <summary>
    ''' Does no board lookup. deviceNo stays 0 until Open assigns it.
    ''' </summary>
    Public Sub New()
        isOpen = False
    End Sub

#End Region
#Region "Public USB Class"


    ''' <summary>
    ''' Builds an 8-byte packet: FF, cmd, 00, then up to five value bytes at offsets 3 to 7. The
    ''' header argument never reaches the packet, since byte 0 is always &amp;HFF. A longer value is
    ''' cut to its first five bytes, and a shorter one leaves zeros, so {&amp;H12} with
    ''' GET_FIRMWARE_VERSION sends FF 01 00 12 00 00 00 00. value must not be Nothing, because its
    ''' Length is read.
    ''' </summary>
    Public Sub CommmonUBRGWrite(header As HeaderCode, cmd As COMMONUBRGCMD, ByRef value() As Byte)

        Dim cnt As Integer

        Dim nBuffer As Integer
        Dim numOfBytesWrited As Integer

        nBuffer = 8
        Dim buffer(nBuffer - 1) As Byte
        numOfBytesWrited = 0


        buffer(0) = &HFF
        buffer(1) = cmd
        buffer(2) = 0
        If value.Length > 5 Then
            For i As Integer = 0 To 4
                buffer(i + 3) = value(i)
            Next

        Else
            For i As Integer = 0 To value.Length - 1
                buffer(i + 3) = value(i)
            Next
        End If

        ' Every sender follows the same order: send, pause at least 1 ms, then read.
        ' UBRGWriteRISC1 is the one exception and reads nothing.
        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        Dim bt(0) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), 1, numOfBytesWrited, 0)
        ' A reply of &HB maps cnt to -1 and anything else to 0. cnt is local, so the caller of
        ' this Sub sees no outcome.
        If bt(0) = &HB Then
            cnt = -1
        Else
            cnt = 0
        End If
    End Sub
    ''' <summary>Sends a common bridge command and reads the reply from the Usb Device</summary>
    ''' <param name="header">header of command</param>
    ''' <param name="cmd">command index</param>
    ''' <param name="data">data to write</param>
    ''' <remarks></remarks>
    Public Function CommonUBRGRead(header As HeaderCode, cmd As COMMONUBRGCMD, ByRef data() As Byte, RdBufSize As Byte) As Byte()
        Dim cnt As Integer
        '1 cmd + 2 Addr + 1 Value 
        Dim nBuffer As Integer = 8
        If cmd = COMMONUBRGCMD.GET_FIRMWARE_VERSION Then 'the firmware version command uses a 5 byte buffer
            nBuffer = 5
        End If
        Dim buffer(nBuffer - 1) As Byte
        Dim numOfBytesWrited As Integer
        numOfBytesWrited = 0
        buffer(0) = header
        buffer(1) = cmd
        ' Copies at most nBuffer - 3 bytes, which is 5 for the 8-byte packet and 2 for the 5-byte
        ' one, and leaves byte 2 at 0. GetFirmwareVersion's {0} therefore goes out as FF 01 00 00
        ' 00.
        If data.Length > nBuffer - 3 Then
            For i As Integer = 0 To nBuffer - 4
                buffer(i + 3) = data(i)
            Next

        Else
            For i As Integer = 0 To data.Length - 1
                buffer(i + 3) = data(i)
            Next
        End If


        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        ' RdBufSize must be at least 1. A size of 0 gives an empty array, and then taking bt(0)
        ' for SI_Read throws.
        Dim bt(RdBufSize - 1) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), RdBufSize, numOfBytesWrited, 0)
        ' bt is returned whatever SI_Read reported. The status held in cnt never leaves the
        ' method.
        If cnt = 0 Then
            cnt = -1
        Else
            cnt = 0
        End If
        Return bt
    End Function
    ''' <summary>
    ''' Same layout as CommmonUBRGWrite, but with a two-byte header: high byte, low byte, cmd, then
    ''' up to five value bytes. COMMON_UBRG_CMD with SET_UBRG_INTERFACE and {2} sends 00 FF 40 02 00
    ''' 00 00 00.
    ''' </summary>
    Public Sub UBRGWrite(header As HeaderCode, cmd As UBRGCMD, ByRef value() As Byte)

        Dim cnt As Integer
        '1 cmd + 2 Addr + 1 Value 
        Dim nBuffer As Integer
        Dim numOfBytesWrited As Integer

        nBuffer = 8
        Dim buffer(nBuffer - 1) As Byte
        numOfBytesWrited = 0


        buffer(0) = (header >> 8) And &HFF
        buffer(1) = header And &HFF
        ' cmd is stored whole into one byte, so only UBRGCMD codes up to &HFF belong here.
        buffer(2) = cmd
        If value.Length > 5 Then
            For i As Integer = 0 To 4
                buffer(i + 3) = value(i)
            Next

        Else
            For i As Integer = 0 To value.Length - 1
                buffer(i + 3) = value(i)
            Next
        End If
        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)

        System.Threading.Thread.Sleep(1)
        Dim bt(0) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), 1, numOfBytesWrited, 0)
        If bt(0) = &HB Then
            cnt = -1
        Else
            cnt = 0
        End If
    End Sub

    ''' <summary>Writes a RISC1 bridge command with the value in the fourth byte</summary>
    ''' <param name="header">header of command</param>
    ''' <param name="cmd">command index</param>
    ''' <param name="value">value to write</param>
    ''' <remarks></remarks>
    Public Sub UBRGWriteRISC1_1(header As HeaderCode, cmd As UBRGCMD, ByRef value() As Byte)
        'write throuth Usb 
        Dim cnt As Integer 'variable count of data 
        Dim nBuffer As Integer = 8 'max size of buffer
        Dim numOfBytesWrited As Integer 'varibale numOfBytesWrited count of bytes copy to buffer 

        Dim buffer(nBuffer - 1) As Byte 'variable to store bytes need write
        numOfBytesWrited = 0

        Dim bt(0) As Byte

        ' Only the low byte of header and of cmd is kept, so &H701 would go out as 01.
        buffer(0) = header And &HFF
        buffer(1) = cmd And &HFF
        buffer(2) = 0

        ' value must hold at least one element. Elements after the first are ignored.
        buffer(3) = value(0)
        buffer(4) = 0
        buffer(5) = 0
        buffer(6) = 0
        buffer(7) = 0


        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        cnt = SI_Read(hUSBDevice, bt(0), 1, numOfBytesWrited, 0)
        If bt(0) = &HB Then
            cnt = -1
        Else
            cnt = 0
        End If
    End Sub

    ''' <summary>Writes a RISC1 bridge command with the value in the third byte</summary>
    ''' <param name="header">header of command</param>
    ''' <param name="cmd">command index</param>
    ''' <param name="value">value to write</param>
    ''' <remarks></remarks>
    Public Sub UBRGWriteRISC1_2(header As HeaderCode, cmd As UBRGCMD, ByRef value() As Byte)
        'write throuth Usb 
        Dim cnt As Integer 'variable count of data 
        Dim nBuffer As Integer = 8 'max size of buffer
        Dim numOfBytesWrited As Integer 'varibale numOfBytesWrited count of bytes copy to buffer 

        Dim buffer(nBuffer - 1) As Byte 'variable to store bytes need write
        numOfBytesWrited = 0
        Dim bt(0) As Byte


        ' Same as UBRGWriteRISC1_1 except the value sits at offset 2 and offset 3 is 0.
        ' SetUBRGInterface on RISC1 with {2} sends FF 40 02 00 00 00 00 00.
        buffer(0) = header And &HFF
        buffer(1) = cmd And &HFF
        buffer(2) = value(0)
        buffer(3) = 0
        buffer(4) = 0
        buffer(5) = 0
        buffer(6) = 0
        buffer(7) = 0


        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        cnt = SI_Read(hUSBDevice, bt(0), 1, numOfBytesWrited, 0)
        If bt(0) = &HB Then
            cnt = -1
        Else
            cnt = 0
        End If
    End Sub

    ''' <summary>
    ''' Sends a 5-byte packet with the command split high byte first.
    ''' WRITE_UBRG_CONTROL_REGISTER_RISC1 (&amp;H704) with {&amp;H5A} goes out as FF 07 04 5A 00.
    ''' Only value(0) is used, and nothing is read after the pause.
    ''' </summary>
    Public Sub UBRGWriteRISC1(header As HeaderCode, cmd As UBRGCMD, ByRef value() As Byte)

        'write throuth Usb 
        Dim cnt As Integer 'variable count of data 
        Dim nBuffer As Integer = 5 'max size of buffer
        Dim numOfBytesWrited As Integer 'varibale numOfBytesWrited count of bytes copy to buffer 

        Dim buffer(nBuffer - 1) As Byte 'variable to store bytes need write
        numOfBytesWrited = 0


        buffer(0) = header And &HFF
        buffer(1) = (cmd >> 8) And &HFF
        buffer(2) = cmd And &HFF

        buffer(3) = value(0)
        buffer(4) = 0

        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)

        System.Threading.Thread.Sleep(1)
    End Sub

    ''' <summary>
    ''' Same 8-byte layout as UBRGWrite, followed by a read of RdBufSize bytes that are returned as
    ''' read. ReadUBRGControlRegister on C51 sends 00 03 09 00 00 00 00 00 and gets 2 bytes back.
    ''' </summary>
    Public Function UBRGRead(header As HeaderCode, cmd As UBRGCMD, ByRef data() As Byte, RdBufSize As Byte) As Byte()
        Dim cnt As Integer
        '1 cmd + 2 Addr + 1 Value
        Dim nBuffer As Integer = 8
        Dim buffer(nBuffer - 1) As Byte
        Dim numOfBytesWrited As Integer
        numOfBytesWrited = 0

        buffer(0) = (header >> 8) And &HFF
        buffer(1) = header And &HFF
        buffer(2) = cmd
        If data.Length > 5 Then
            For i As Integer = 0 To 4
                buffer(i + 3) = data(i)
            Next

        Else
            For i As Integer = 0 To data.Length - 1
                buffer(i + 3) = data(i)
            Next
        End If
        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        Dim bt(RdBufSize - 1) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), RdBufSize, numOfBytesWrited, 0)
        If cnt = 0 Then
            cnt = -1
        Else
            cnt = 0
        End If
        Return bt
    End Function


    ''' <summary>Sends a RISC1 bridge command and reads the reply from the Usb Device</summary>
    ''' <param name="header">header of command</param>
    ''' <param name="cmd">command index</param>
    ''' <param name="data">data to write</param>
    ''' <remarks></remarks>
    Public Function UBRGReadRISC1(header As HeaderCode, cmd As UBRGCMD, ByRef data() As Byte, RdBufSize As Byte) As Byte()

        Dim cnt As Integer
        '1 cmd + 2 Addr + 1 Value 
        Dim nBuffer As Integer = 5
        Dim buffer(nBuffer - 1) As Byte
        Dim numOfBytesWrited As Integer
        numOfBytesWrited = 0

        ' The packet is the header low byte, the cmd high byte and the cmd low byte, then at most
        ' two data bytes at offsets 3 and 4. Data bytes beyond the second are dropped.
        ' ReadUBRGControlRegister on RISC1 sends FF 07 02 00 00.
        buffer(0) = header And &HFF
        buffer(1) = (cmd >> 8) And &HFF
        buffer(2) = cmd And &HFF

        If data.Length > 2 Then
            For i As Integer = 0 To 1
                buffer(i + 3) = data(i)
            Next

        Else
            For i As Integer = 0 To data.Length - 1
                buffer(i + 3) = data(i)
            Next
        End If
        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        Dim bt(RdBufSize - 1) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), RdBufSize, numOfBytesWrited, 0)
        If cnt = 0 Then
            cnt = -1
        Else
            cnt = 0
        End If
        Return bt
    End Function

    ''' <summary>
    ''' Sends header, cmd and five zero bytes, then reads one status byte. The Integer cnt converts
    ''' to the Boolean result, so a reply of &amp;HB (cnt -1) returns True and any other reply
    ''' returns False.
    ''' </summary>
    Public Function IcWriteCmdOnly(header As HeaderCode, cmd As Byte) As Boolean
        Dim cnt As Integer
        '1 cmd + 2 Addr + 1 Value 
        Dim nBuffer As Integer = 8
        Dim buffer(nBuffer - 1) As Byte
        Dim numOfBytesWrited As Integer
        numOfBytesWrited = 0

        ' IAP_ONLY_CMD (&H481) gives 04 81, and IC_ONLY_CMD (&H81) gives 00 81.
        buffer(0) = (header >> 8) And &HFF
        buffer(1) = header And &HFF
        buffer(2) = cmd
        buffer(3) = 0
        buffer(4) = 0
        buffer(5) = 0
        buffer(6) = 0
        buffer(7) = 0


        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        Dim bt(0) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), 1, numOfBytesWrited, 0)
        If bt(0) = &HB Then
            cnt = -1
        Else
            cnt = 0
        End If
        Return cnt

    End Function


    ''' <summary>
    ''' Same layout as UBRGWrite with a raw byte command, so any cmd from 0 to 255 fits.
    ''' IapCMDandSingleDataWrite2Byte(&amp;H10, {&amp;HAA, &amp;HBB}) sends 04 09 10 AA BB 00 00 00.
    ''' </summary>
    Public Sub IcWriteCmdData(header As HeaderCode, cmd As Byte, ByRef data() As Byte)

        Dim cnt As Integer
        '1 cmd + 2 Addr + 1 Value 
        Dim nBuffer As Integer = 8
        Dim buffer(nBuffer - 1) As Byte
        Dim numOfBytesWrited As Integer
        numOfBytesWrited = 0

        buffer(0) = (header >> 8) And &HFF
        buffer(1) = header And &HFF
        buffer(2) = cmd
        If data.Length > 5 Then
            For i As Integer = 0 To 4
                buffer(i + 3) = data(i)
            Next
        Else
            For i As Integer = 0 To data.Length - 1
                buffer(i + 3) = data(i)
            Next
        End If


        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        Dim bt(0) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), 1, numOfBytesWrited, 0)
        If bt(0) = &HB Then
            cnt = -1
        Else
            cnt = 0
        End If

    End Sub
    ''' <summary>
    ''' Does two writes. The first is an 8-byte header packet whose offsets 3 to 5 carry length as
    ''' 24 bits, high byte first. The second sends RowData in full. Declared without a return type,
    ''' it returns the Integer cnt as an Object: -1 when the final status byte is &amp;HF, and 0
    ''' otherwise.
    ''' </summary>
    Public Function IcWriteCmdSequenceData(header As HeaderCode, cmd As Byte, ByRef length As Integer, ByRef RowData() As Byte)

        Dim cnt As Integer
        '1 cmd + 2 Addr + 1 Value 
        Dim nBuffer As Integer = 8
        Dim buffer(nBuffer - 1) As Byte
        Dim numOfBytesWrited As Integer
        numOfBytesWrited = 0

        buffer(0) = (header >> 8) And &HFF
        buffer(1) = header And &HFF
        buffer(2) = cmd
        ' length 300 (&H12C) goes out as 00 01 2C. Bits above the lowest 24 are dropped.
        buffer(3) = (length >> 16) And &HFF
        buffer(4) = (length >> 8) And &HFF
        buffer(5) = length And &HFF
        buffer(6) = 0
        buffer(7) = 0

        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)


        ' RowData must hold at least one byte, since RowData(0) is where the write starts. Its
        ' length is independent of the length sent above.
        cnt = SI_Write(hUSBDevice, RowData(0), RowData.Length, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        Dim bt(0) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), 1, numOfBytesWrited, 0)
        ' a reply of &HF means an error
        If bt(0) = &HF Then
            cnt = -1
        Else
            cnt = 0
        End If
        Return cnt
    End Function

    ''' <summary>
    ''' Same packet as IcWriteCmdData, then RdBufSize bytes are read and returned. The
    ''' IapCMDandSingleDataReadN wrappers pass N as RdBufSize and {0} as data.
    ''' </summary>
    Public Function IcReadCommandData(header As HeaderCode, cmd As Byte, ByRef data() As Byte, RdBufSize As Byte) As Byte()
        Dim cnt As Integer
        '1 cmd + 2 Addr + 1 Value 
        Dim nBuffer As Integer = 8
        Dim buffer(nBuffer - 1) As Byte
        Dim numOfBytesWrited As Integer
        numOfBytesWrited = 0

        ' The high byte is shifted without a mask. Every HeaderCode value is at most &H481, so
        ' this still fits one byte, and &H449 gives 04 49.
        buffer(0) = header >> 8
        buffer(1) = header And &HFF
        buffer(2) = cmd
        If data.Length > 5 Then
            For i As Integer = 0 To 4
                buffer(i + 3) = data(i)
            Next
        Else
            For i As Integer = 0 To data.Length - 1
                buffer(i + 3) = data(i)
            Next
        End If
        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        Dim bt(RdBufSize - 1) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), RdBufSize, numOfBytesWrited, 0)
        If cnt = 0 Then
            cnt = -1
        Else
            cnt = 0
        End If
        Return bt
    End Function
    ''' <summary>
    ''' Sends only the header packet, with length in offsets 3 to 5 and no data after it, then reads
    ''' RdBufSize bytes. RdBufSize is an Integer here, so replies longer than 255 bytes can be
    ''' requested, unlike the Byte-sized readers.
    ''' </summary>
    Public Function IcReadCommandSequenceData(header As HeaderCode, cmd As Byte, ByRef length As Integer, RdBufSize As Integer) As Byte()
        Dim cnt As Integer
        '1 cmd + 2 Addr + 1 Value 

        Dim nBuffer As Integer = 8
        Dim buffer(nBuffer - 1) As Byte
        Dim numOfBytesWrited As Integer
        numOfBytesWrited = 0

        buffer(0) = (header >> 8) And &HFF
        buffer(1) = header And &HFF
        buffer(2) = cmd
        buffer(3) = (length >> 16) And &HFF
        buffer(4) = (length >> 8) And &HFF
        buffer(5) = length And &HFF
        buffer(6) = 0
        buffer(7) = 0

        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        Dim bt(RdBufSize - 1) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), RdBufSize, numOfBytesWrited, 0)
        If cnt = 0 Then
            cnt = -1
        Else
            cnt = 0
        End If
        Return bt
    End Function
    ''' <summary>
    ''' Same packet as UBRGWriteRISC1_1: FF, cmd low byte, 00, value(0), then zeros.
    ''' SetSWI2cClockRate on RISC1 with {&amp;H03} sends FF 42 00 03 00 00 00 00.
    ''' </summary>
    Public Sub UBRGWriteRISC1_8(header As HeaderCode, cmd As UBRGCMD, ByRef value() As Byte)

        'write throuth Usb 
        Dim cnt As Integer 'variable count of data 
        Dim nBuffer As Integer = 8 'max size of buffer
        Dim numOfBytesWrited As Integer 'varibale numOfBytesWrited count of bytes copy to buffer 

        Dim buffer(nBuffer - 1) As Byte 'variable to store bytes need write
        Dim readDataByteCount As Integer = 1

        numOfBytesWrited = 0


        buffer(0) = header And &HFF
        buffer(1) = cmd And &HFF
        buffer(2) = 0
        buffer(3) = value(0)
        buffer(4) = 0
        buffer(5) = 0
        buffer(6) = 0
        buffer(7) = 0


        cnt = SI_Write(hUSBDevice, buffer(0), nBuffer, numOfBytesWrited, 0)
        System.Threading.Thread.Sleep(1)
        Dim bt(readDataByteCount - 1) As Byte
        cnt = SI_Read(hUSBDevice, bt(0), readDataByteCount, numOfBytesWrited, 0)
        If cnt = 0 Then
            cnt = -1
        Else
            cnt = 0
        End If
        ' This test replaces the cnt just derived from SI_Read's return, so only the reply byte
        ' decides the final value.
        If bt(0) = &HB Then
            cnt = -1
        Else
            cnt = 0
        End If
    End Sub

#End Region

#Region "Public Function To System"
    ''' <summary>
    ''' C51 sends the eight-byte form with up to five data bytes, while RISC1 sends only data(0).
    ''' Any other BridgeType, including the default 0, sends nothing.
    ''' </summary>
    Public Sub SetUBRGInterface(ByRef data() As Byte)
        Select Case BridgeType
            Case BRIGDETYPE.C51
                UBRGWrite(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.SET_UBRG_INTERFACE, data)
            Case BRIGDETYPE.RISC1
                UBRGWriteRISC1_2(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.SET_UBRG_INTERFACE, data)
        End Select

    End Sub
    ''' <summary>
    ''' Uses the same command code (&amp;H42) as SetI2cClockRate, but with COMMON_UBRG_CMD, so C51
    ''' packets start 00 FF instead of 00 03.
    ''' </summary>
    Public Sub SetSWI2cClockRate(ByRef data() As Byte)
        Select Case BridgeType
            Case BRIGDETYPE.C51
                UBRGWrite(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.SET_I2C_CLOCK_RATE, data)
            Case BRIGDETYPE.RISC1
                UBRGWriteRISC1_8(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.SET_I2C_CLOCK_RATE, data)
        End Select

    End Sub
    ''' <summary>
    ''' Ignores BridgeType and always uses the two-byte M8051 header, so the packet starts 00 03 05
    ''' and data follows.
    ''' </summary>
    Public Sub ICSeriesSetting(ByRef data() As Byte)
        UBRGWrite(HeaderCode.M8051_UBRG_COMMAND, UBRGCMD.IC_SERIES_SETTING, data)
    End Sub
    Public Sub SetI2cClockRate(ByRef data() As Byte)
        UBRGWrite(HeaderCode.M8051_UBRG_COMMAND, UBRGCMD.SET_I2C_CLOCK_RATE, data)
    End Sub
    Public Sub Change2W_SCL_Clock_Rate(data() As Byte)
        UBRGWrite(HeaderCode.M8051_UBRG_COMMAND, UBRGCMD.CHANGE_2W_SCL_CLOCK_RATE, data)
    End Sub
    ''' <summary>
    ''' The Boolean from IcWriteCmdOnly is discarded here. IapOnlyCmd is the form that returns it.
    ''' </summary>
    Public Sub IcOnlyCmd(cmd As Byte)
        IcWriteCmdOnly(HeaderCode.IC_ONLY_CMD, cmd)
    End Sub
    ''' <summary>
    ''' These four differ only in header (&amp;H1, &amp;H9, &amp;H11, &amp;H19). Each still copies
    ''' up to five data bytes into the packet, whatever the header's byte count.
    ''' </summary>
    Public Sub IcCMDandSingleDataWrite1Byte(cmd As Byte, ByRef data() As Byte)
        IcWriteCmdData(HeaderCode.IC_CMD_AND_SINGLE_DATA_WRITE_1BYTE, cmd, data)
    End Sub
    Public Sub IcCMDandSingleDataWrite2Byte(cmd As Byte, ByRef data() As Byte)
        IcWriteCmdData(HeaderCode.IC_CMD_AND_SINGLE_DATA_WRITE_2BYTE, cmd, data)
    End Sub
    Public Sub IcCMDandSingleDataWrite3Byte(cmd As Byte, ByRef data() As Byte)
        IcWriteCmdData(HeaderCode.IC_CMD_AND_SINGLE_DATA_WRITE_3BYTE, cmd, data)
    End Sub
    Public Sub IcCMDandSingleDataWrite4Byte(cmd As Byte, ByRef data() As Byte)
        IcWriteCmdData(HeaderCode.IC_CMD_AND_SINGLE_DATA_WRITE_4BYTE, cmd, data)
    End Sub
    ''' <summary>
    ''' length goes into the header packet, while rawdata is sent in full as its own write. Nothing
    ''' here checks that the two agree.
    ''' </summary>
    Public Sub IcCmdAndSequenceDataWrite1Byte(cmd As Byte, length As Integer, ByRef rawdata() As Byte)
        IcWriteCmdSequenceData(HeaderCode.IC_CMD_AND_SEQUENCE_DATA_WRITE_1BYTE, cmd, length, rawdata)
    End Sub
    Public Sub IcCmdAndSequenceDataWrite2Byte(cmd As Byte, length As Integer, ByRef rawdata() As Byte)
        IcWriteCmdSequenceData(HeaderCode.IC_CMD_AND_SEQUENCE_DATA_WRITE_2BYTE, cmd, length, rawdata)
    End Sub
    Public Sub IcCmdAndSequenceDataWrite3Byte(cmd As Byte, length As Integer, ByRef rawdata() As Byte)
        IcWriteCmdSequenceData(HeaderCode.IC_CMD_AND_SEQUENCE_DATA_WRITE_3BYTE, cmd, length, rawdata)
    End Sub
    Public Sub IcCmdAndSequenceDataWrite4Byte(cmd As Byte, length As Integer, ByRef rawdata() As Byte)
        IcWriteCmdSequenceData(HeaderCode.IC_CMD_AND_SEQUENCE_DATA_WRITE_4BYTE, cmd, length, rawdata)
    End Sub
    ''' <summary>
    ''' Sends the same 1BYTE header as IcCmdAndSequenceDataWrite1Byte.
    ''' </summary>
    Public Sub IcCmdAndSequenceDataWriteNbyte(cmd As Byte, length As Integer, ByRef rawdata() As Byte)
        IcWriteCmdSequenceData(HeaderCode.IC_CMD_AND_SEQUENCE_DATA_WRITE_1BYTE, cmd, length, rawdata)
    End Sub

    ''' <summary>
    ''' Returns True when the one-byte reply is &amp;HB and False otherwise, through
    ''' IcWriteCmdOnly's Integer-to-Boolean conversion.
    ''' </summary>
    Public Function IapOnlyCmd(cmd As Byte) As Boolean
        Return IcWriteCmdOnly(HeaderCode.IAP_ONLY_CMD, cmd)
    End Function
    Public Sub IapCMDandSingleDataWrite1Byte(cmd As Byte, ByRef data() As Byte)
        IcWriteCmdData(HeaderCode.IAP_CMD_AND_SINGLE_DATA_WRITE_1BYTE, cmd, data)
    End Sub
    Public Sub IapCMDandSingleDataWrite2Byte(cmd As Byte, ByRef data() As Byte)
        IcWriteCmdData(HeaderCode.IAP_CMD_AND_SINGLE_DATA_WRITE_2BYTE, cmd, data)
    End Sub
    Public Sub IapCMDandSingleDataWrite3Byte(cmd As Byte, ByRef data() As Byte)
        IcWriteCmdData(HeaderCode.IAP_CMD_AND_SINGLE_DATA_WRITE_3BYTE, cmd, data)
    End Sub
    Public Sub IapCMDandSingleDataWrite4Byte(cmd As Byte, ByRef data() As Byte)
        IcWriteCmdData(HeaderCode.IAP_CMD_AND_SINGLE_DATA_WRITE_4BYTE, cmd, data)
    End Sub
    Public Sub IapCmdAndSequenceDataWrite1Byte(cmd As Byte, length As Integer, ByRef rawdata() As Byte)
        IcWriteCmdSequenceData(HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_WRITE_1BYTE, cmd, length, rawdata)
    End Sub
    Public Sub IapCmdAndSequenceDataWrite2Byte(cmd As Byte, length As Integer, ByRef rawdata() As Byte)
        IcWriteCmdSequenceData(HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_WRITE_2BYTE, cmd, length, rawdata)
    End Sub
    Public Sub IapCmdAndSequenceDataWrite3Byte(cmd As Byte, length As Integer, ByRef rawdata() As Byte)
        IcWriteCmdSequenceData(HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_WRITE_3BYTE, cmd, length, rawdata)
    End Sub
    Public Sub IapCmdAndSequenceDataWrite4Byte(cmd As Byte, length As Integer, ByRef rawdata() As Byte)
        IcWriteCmdSequenceData(HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_WRITE_4BYTE, cmd, length, rawdata)
    End Sub
    ''' <summary>
    ''' Passes rawdata.Length as the length, so the header and the payload agree. The Object result
    ''' converts to True for a reply of &amp;HF (cnt -1) and to False otherwise.
    ''' </summary>
    Public Function IapCmdAndSequenceDataWriteNbyte(cmd As Byte, ByRef rawdata() As Byte) As Boolean
        Return IcWriteCmdSequenceData(HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_WRITE_1BYTE, cmd, rawdata.Length, rawdata)
    End Function

    ''' <summary>
    ''' Picks the header from rawdata's size: 1 to 4 bytes select the 1BYTE to 4BYTE sequence
    ''' headers, and any other size falls to 1BYTE. That includes an empty array, where Length - 1
    ''' is -1. A 3-byte rawdata selects &amp;H415, sent as 04 15. An empty array still reaches
    ''' RowData(0), which has no element to take.
    ''' </summary>
    Public Sub IapCmdWrite(cmd As Byte, ByRef rawdata() As Byte)
        Dim header As HeaderCode
        Select Case rawdata.Length - 1
            Case 0
                header = HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_WRITE_1BYTE
            Case 1
                header = HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_WRITE_2BYTE
            Case 2
                header = HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_WRITE_3BYTE
            Case 3
                header = HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_WRITE_4BYTE
            Case Else
                header = HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_WRITE_1BYTE
        End Select


        IcWriteCmdSequenceData(header, cmd, rawdata.Length, rawdata)
    End Sub
    ''' <summary>
    ''' C51 reads 2 bytes and RISC1 reads 1, so the length of the result depends on BridgeType. An
    ''' unknown type returns {0} without any USB traffic.
    ''' </summary>
    Public Function ReadUBRGControlRegister() As Byte()
        Select Case BridgeType
            Case BRIGDETYPE.C51
                Dim txdbuf() As Byte = New Byte() {0}
                Return UBRGRead(HeaderCode.M8051_UBRG_COMMAND, UBRGCMD.READ_UBRG_CONTROL_REGISTER_C51, txdbuf, 2)
            Case BRIGDETYPE.RISC1
                Dim txdbuf() As Byte = New Byte() {0}
                Return UBRGReadRISC1(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.READ_UBRG_CONTROL_REGISTER_RISC1, txdbuf, 1)
            Case Else
                Return New Byte() {0}
        End Select
    End Function
    ''' <summary>
    ''' C51 passes all of data, up to five bytes. RISC1 sends only data(1), so data needs at least
    ''' two elements there, and data(0) is not sent.
    ''' </summary>
    Public Sub WriteUBRGCtrlReg(ByRef data() As Byte)
        Select Case BridgeType
            Case BRIGDETYPE.C51
                UBRGWrite(HeaderCode.M8051_UBRG_COMMAND, UBRGCMD.WRITE_UBRG_CONTROL_REGISTER, data)
            Case BRIGDETYPE.RISC1
                Dim txdbuf() As Byte = New Byte() {data(1)}
                ' This path reads no reply.
                UBRGWriteRISC1(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.WRITE_UBRG_CONTROL_REGISTER_RISC1, txdbuf)
            Case Else
                'Do Nothing
        End Select
    End Sub
    ''' <summary>
    ''' RISC1 uses the 5-byte UBRGWriteRISC1, sends only data(0) and reads no reply. C51 reads one
    ''' status byte.
    ''' </summary>
    Public Sub UBRGIOControl(ByRef data() As Byte)
        Select Case BridgeType
            Case BRIGDETYPE.C51
                UBRGWrite(HeaderCode.M8051_UBRG_COMMAND, UBRGCMD.UBRG_IO_CONTROL, data)
            Case BRIGDETYPE.RISC1
                UBRGWriteRISC1(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.UBRG_IO_CONTROL_RISC1, data)
            Case Else
                ' Do Nothing
        End Select

    End Sub
    ''' <summary>
    ''' Both layouts read a 2-byte reply. C51 forwards up to five data bytes and RISC1 at most two.
    ''' </summary>
    Public Function LDOSet(data() As Byte) As Byte()
        Select Case BridgeType
            Case BRIGDETYPE.C51
                Return UBRGRead(HeaderCode.M8051_UBRG_COMMAND, UBRGCMD.LDO_SETTING, data, 2)
            Case BRIGDETYPE.RISC1
                Return UBRGReadRISC1(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.LDO_SETTING_RISC1, data, 2)
            Case Else
                Return New Byte() {0}
        End Select
    End Function
    ''' <summary>
    ''' Follows the SetSWI2cClockRate pattern. C51 uses the COMMON header in the eight-byte form,
    ''' and RISC1 uses the FF, cmd, 00, value(0) form.
    ''' </summary>
    Public Sub ChangeSwI2cSlaveAddress(ByRef data() As Byte)
        Select Case BridgeType
            Case BRIGDETYPE.C51
                UBRGWrite(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.CHANGE_SW_I2C_SLAVE_ADDRESS, data)
            Case BRIGDETYPE.RISC1
                UBRGWriteRISC1_8(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.CHANGE_SW_I2C_SLAVE_ADDRESS, data)
        End Select

    End Sub
    ''' <summary>
    ''' Does not depend on BridgeType. It sends FF 01 00 00 00 and returns the 3-byte reply.
    ''' </summary>
    Public Function GetFirmwareVersion() As Byte()
        Return CommonUBRGRead(HeaderCode.COMMON_UBRG_CMD, COMMONUBRGCMD.GET_FIRMWARE_VERSION, New Byte() {0}, 3)
    End Function
    Public Function IapCMDandSingleDataRead1Byte(cmd As Byte) As Byte()
        Return IcReadCommandData(HeaderCode.IAP_CMD_AND_SINGLE_DATA_READ_1BYTE, cmd, New Byte() {0}, 1)
    End Function
    Public Function IapCMDandSingleDataRead2Byte(cmd As Byte) As Byte()
        Return IcReadCommandData(HeaderCode.IAP_CMD_AND_SINGLE_DATA_READ_2BYTE, cmd, New Byte() {0}, 2)
    End Function
    Public Function IapCMDandSingleDataRead3Byte(cmd As Byte) As Byte()
        Return IcReadCommandData(HeaderCode.IAP_CMD_AND_SINGLE_DATA_READ_3BYTE, cmd, New Byte() {0}, 3)
    End Function
    Public Function IapCMDandSingleDataRead4Byte(cmd As Byte) As Byte()
        Return IcReadCommandData(HeaderCode.IAP_CMD_AND_SINGLE_DATA_READ_4BYTE, cmd, New Byte() {0}, 4)
    End Function
    Public Function IapCMDandSequenceDataRead1Byte(cmd As Byte, length As Integer) As Byte()
        ' length doubles as the reply size, so it must be at least 1, since 0 leaves an empty array.
        Return IcReadCommandSequenceData(HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_READ_1BYTE, cmd, length, length)
    End Function
    Public Function IapCMDandSequenceDataRead2Byte(cmd As Byte, length As Integer) As Byte()
        Return IcReadCommandSequenceData(HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_READ_2BYTE, cmd, length, length)
    End Function
    Public Function IapCMDandSequenceDataRead3Byte(cmd As Byte, length As Integer) As Byte()
        Return IcReadCommandSequenceData(HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_READ_3BYTE, cmd, length, length)
    End Function
    Public Function IapCMDandSequenceDataRead4Byte(cmd As Byte, length As Integer) As Byte()
        Return IcReadCommandSequenceData(HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_READ_4BYTE, cmd, length, length)
    End Function
    ''' <summary>
    ''' Identical to IapCMDandSequenceDataRead1Byte, header included.
    ''' </summary>
    Public Function IapCMDandSequenceDataReadNbyte(cmd As Byte, length As Integer) As Byte()
        Return IcReadCommandSequenceData(HeaderCode.IAP_CMD_AND_SEQUENCE_DATA_READ_1BYTE, cmd, length, length)
    End Function
    ''' <summary>
    ''' With ctrl True it opens device usbno only once. While isOpen is True, a later call leaves
    ''' the handle unchanged and returns True even if usbno differs, though deviceNo is still
    ''' overwritten. With ctrl False it calls SI_Close, clears isOpen whatever SI_Close reports, and
    ''' returns False.
    ''' </summary>
    Public Function Open(usbno As UInteger, ctrl As Boolean) As Boolean

        deviceNo = usbno

        If ctrl Then
            If (isOpen = False) Then
                Status = SI_SetTimeouts(10000, 10000)
                Status = SI_Open(deviceNo, hUSBDevice)
                ' Only a return code of 0 counts as opened.
                If (Status = 0) Then
                    isOpen = True
                Else
                    isOpen = False
                End If
            End If
        Else
            Status = SI_Close(hUSBDevice)
            isOpen = False
        End If

        Return isOpen
    End Function
    ''' <summary>
    ''' An unknown BridgeType returns {0}, a single byte, with no USB traffic. C51 sends 00 03 07
    ''' followed by zeros, and RISC1 sends FF 07 03 00 00.
    ''' </summary>
    Public Function Get_power_pin_voltage() As Byte()
        Select Case BridgeType
            Case BRIGDETYPE.C51
                Dim txdbuf() As Byte = New Byte() {0}
                Return UBRGRead(HeaderCode.M8051_UBRG_COMMAND, UBRGCMD.GET_POWER_PIN_VOLTAGE, txdbuf, 2)
            Case BRIGDETYPE.RISC1
                Dim txdbuf() As Byte = New Byte() {0}
                ' Both branches read two bytes.
                Return UBRGReadRISC1(HeaderCode.COMMON_UBRG_CMD, UBRGCMD.GET_POWER_PIN_VOLTAGE_RISC1, txdbuf, 2)
            Case Else
                Return New Byte() {0}
        End Select
    End Function
#End Region
End Class
