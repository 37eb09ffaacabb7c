Imports QualeLor
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test here reads and changes SiUSBXp's module-level fields (AttachedBoards, WrittenBlocks,
''' QueuedReplies), so the assembly turns off test parallelization. xUnit builds a new instance for
''' each test, so this constructor runs before every one.
''' </summary>
Public Class BridgeTests
    Private ReadOnly bridge As UBRG_Bridge

    Public Sub New()
        ' This resets the board count and drops unread reply bytes, so a test that sets zero
        ' boards or leaves replies queued cannot change the next test. WrittenBlocks is left alone
        ' here because Sent clears it.
        SiUSBXp.AttachedBoards = 1
        SiUSBXp.QueuedReplies.Clear()
        Dim present As Boolean
        bridge = New UBRG_Bridge(present)
        bridge.Open(bridge.deviceNo, True)
    End Sub

    ''' <summary>The blocks that action sent to the board, each in hex.</summary>
    Private Shared Function Sent(action As Action) As String()
        ' Clearing first means only the blocks written by this action are returned.
        SiUSBXp.WrittenBlocks.Clear()
        action()
        ' Each block becomes space-separated hex, so {0, &HFF, &H40, 2, 0, 0, 0, 0} reads "00 FF
        ' 40 02 00 00 00 00".
        Return SiUSBXp.WrittenBlocks.Select(Function(b) BitConverter.ToString(b).Replace("-", " ")).ToArray()
    End Function

    ''' <summary>
    ''' SI_Read takes bytes from the queue in order and pads with zeros once it is empty. Replies
    ''' must therefore be queued in the same order the bridge's reads happen.
    ''' </summary>
    Private Shared Sub Reply(ParamArray bytes() As Byte)
        For Each b As Byte In bytes
            SiUSBXp.QueuedReplies.Enqueue(b)
        Next
    End Sub

    <Fact>
    Public Sub FindsAndOpensTheBoard()
        Dim present As Boolean
        Dim found As New UBRG_Bridge(present)
        Assert.True(present)
        Assert.Equal(0UI, found.deviceNo)
        ' Open returns the resulting open state: True after opening and False after Open(0, False)
        ' closes it.
        Assert.True(found.Open(0, True))
        Assert.False(found.Open(0, False))
        Assert.False(found.isOpen)
    End Sub

    <Fact>
    Public Sub MissingBoardIsNotFoundNorOpened()
        ' With no boards, SI_GetNumDevices reports failure. Starting present at True shows the
        ' constructor writes False into it.
        SiUSBXp.AttachedBoards = 0
        Dim present As Boolean = True
        Dim found As New UBRG_Bridge(present)
        Assert.False(present)
        SiUSBXp.AttachedBoards = 1
        ' With one board attached, device 1 is out of range, so SI_Open fails and Open returns
        ' False.
        Assert.False(New UBRG_Bridge().Open(1, True))
    End Sub

    ''' <summary>
    ''' A VB lambda cannot use a ByRef parameter, so LDOSet's result goes through the local result
    ''' and is copied to ldo afterwards.
    ''' </summary>
    Private Function Configure(type As UBRG_Bridge.BRIGDETYPE, ByRef ldo() As Byte) As String()
        bridge.BridgeType = type
        Dim result() As Byte = Nothing
        Dim blocks() As String = Sent(Sub()
                                          bridge.SetUBRGInterface({2})
                                          bridge.SetSWI2cClockRate({3})
                                          bridge.ChangeSwI2cSlaveAddress({&H50})
                                          bridge.WriteUBRGCtrlReg({1, 2})
                                          bridge.UBRGIOControl({4})
                                          ' The reply is queued just before LDOSet so that its
                                          ' read receives &H12 &H34.
                                          Reply(&H12, &H34)
                                          result = bridge.LDOSet({&H21})
                                      End Sub)
        ldo = result
        Return blocks
    End Function

    <Fact>
    Public Sub ConfiguresTheBridgeForItsType()
        Dim ldo() As Byte = Nothing
        ' For C51, the first three calls send "00 FF" frames with the value in the fourth byte.
        ' The rest send "00 03" frames with a sub-command, and every block is 8 bytes.
        Assert.Equal({"00 FF 40 02 00 00 00 00", "00 FF 42 03 00 00 00 00", "00 FF 41 50 00 00 00 00",
                      "00 03 0A 01 02 00 00 00", "00 03 08 04 00 00 00 00", "00 03 06 21 00 00 00 00"},
                     Configure(UBRG_Bridge.BRIGDETYPE.C51, ldo))
        Assert.Equal(New Byte() {&H12, &H34}, ldo)
        ' For RISC1, SetSWI2cClockRate({3}) becomes "FF 42 00 03" instead of C51's "00 FF 42 03",
        ' so the value sits one byte later. The three I/O calls become 5-byte "FF 07" frames.
        Assert.Equal({"FF 40 02 00 00 00 00 00", "FF 42 00 03 00 00 00 00", "FF 41 00 50 00 00 00 00",
                      "FF 07 04 02 00", "FF 07 05 04 00", "FF 07 01 21 00"},
                     Configure(UBRG_Bridge.BRIGDETYPE.RISC1, ldo))
        Assert.Equal(New Byte() {&H12, &H34}, ldo)
        ' BridgeType is still RISC1 here, yet these three calls send 8-byte "00 03" frames.
        Assert.Equal({"00 03 05 01 00 00 00 00", "00 03 42 02 00 00 00 00", "00 03 0B 03 00 00 00 00"},
                     Sent(Sub()
                              bridge.ICSeriesSetting({1})
                              bridge.SetI2cClockRate({2})
                              bridge.Change2W_SCL_Clock_Rate({3})
                          End Sub))
    End Sub

    <Fact>
    Public Sub UnsetBridgeTypeSendsNothing()
        Dim ldo() As Byte = Nothing
        ' Passing 0 leaves the type unset, so none of the six calls writes anything and LDOSet
        ' returns a single zero byte. The &H12 &H34 queued inside Configure stays unread until the
        ' next constructor clears it.
        Assert.Empty(Configure(0, ldo))
        Assert.Equal(New Byte() {0}, ldo)
        Dim register() As Byte = Nothing, voltage() As Byte = Nothing
        Assert.Empty(Sent(Sub()
                              register = bridge.ReadUBRGControlRegister()
                              voltage = bridge.Get_power_pin_voltage()
                          End Sub))
        ' With the type unset, both reads return {0} without writing a block.
        Assert.Equal(New Byte() {0}, register)
        Assert.Equal(New Byte() {0}, voltage)
    End Sub

    <Fact>
    Public Sub ReadsTheBridge()
        Dim version() As Byte = Nothing, register() As Byte = Nothing, voltage() As Byte = Nothing
        ' The type is unset here, yet GetFirmwareVersion still sends "FF 01 00 00 00" and takes
        ' three reply bytes.
        Reply(1, 2, 3)
        Assert.Equal({"FF 01 00 00 00"}, Sent(Sub() version = bridge.GetFirmwareVersion()))
        Assert.Equal(New Byte() {1, 2, 3}, version)

        bridge.BridgeType = UBRG_Bridge.BRIGDETYPE.C51
        Reply(4, 5, 6, 7)
        Assert.Equal({"00 03 09 00 00 00 00 00", "00 03 07 00 00 00 00 00"},
                     Sent(Sub()
                              register = bridge.ReadUBRGControlRegister()
                              voltage = bridge.Get_power_pin_voltage()
                          End Sub))
        ' For C51, the register and voltage reads each take two bytes from the queue: 4,5 and then
        ' 6,7.
        Assert.Equal(New Byte() {4, 5}, register)
        Assert.Equal(New Byte() {6, 7}, voltage)

        bridge.BridgeType = UBRG_Bridge.BRIGDETYPE.RISC1
        Reply(8, 9, 10)
        Assert.Equal({"FF 07 02 00 00", "FF 07 03 00 00"},
                     Sent(Sub()
                              register = bridge.ReadUBRGControlRegister()
                              voltage = bridge.Get_power_pin_voltage()
                          End Sub))
        ' For RISC1, the register read takes one byte (8) and the voltage read takes two (9,10).
        Assert.Equal(New Byte() {8}, register)
        Assert.Equal(New Byte() {9, 10}, voltage)
    End Sub

    <Fact>
    Public Sub SendsICCommands()
        Dim data(299) As Byte
        For i As Integer = 0 To 299
            ' Masking wraps 256..299 back to 0..43, so every value fits in a Byte.
            data(i) = i And &HFF
        Next
        Dim blocks() As String = Sent(Sub()
                                          bridge.IcOnlyCmd(&H10)
                                          bridge.IcCMDandSingleDataWrite1Byte(&H10, {1})
                                          bridge.IcCMDandSingleDataWrite2Byte(&H10, {1, 2})
                                          bridge.IcCMDandSingleDataWrite3Byte(&H10, {1, 2, 3})
                                          bridge.IcCMDandSingleDataWrite4Byte(&H10, {1, 2, 3, 4})
                                          bridge.IcCmdAndSequenceDataWrite1Byte(&H10, 1, {1})
                                          bridge.IcCmdAndSequenceDataWrite2Byte(&H10, 2, {1, 2})
                                          bridge.IcCmdAndSequenceDataWrite3Byte(&H10, 3, {1, 2, 3})
                                          bridge.IcCmdAndSequenceDataWrite4Byte(&H10, 4, {1, 2, 3, 4})
                                          bridge.IcCmdAndSequenceDataWriteNbyte(&H10, 300, data)
                                      End Sub)
        ' The second byte encodes the command kind and width. Single writes use 01, 09, 11 and 19,
        ' with each extra byte adding 8. Sequence writes use 05, 0D, 15 and 1D, carry a big-endian
        ' count in bytes four and five, and send their data as a separate block. For example, 300
        ' = &H012C gives "01 2C".
        Assert.Equal({"00 81 10 00 00 00 00 00",
                      "00 01 10 01 00 00 00 00", "00 09 10 01 02 00 00 00",
                      "00 11 10 01 02 03 00 00", "00 19 10 01 02 03 04 00",
                      "00 05 10 00 00 01 00 00", "01", "00 0D 10 00 00 02 00 00", "01 02",
                      "00 15 10 00 00 03 00 00", "01 02 03", "00 1D 10 00 00 04 00 00", "01 02 03 04",
                      "00 05 10 00 01 2C 00 00"}, blocks.Take(14))
        ' The 300-byte payload is the fifteenth block and is compared as raw bytes rather than hex
        ' text.
        Assert.Equal(data, SiUSBXp.WrittenBlocks(14))
    End Sub

    <Fact>
    Public Sub SendsIAPWrites()
        Dim answered As Boolean
        ' IapOnlyCmd returns True when it reads back &HB. The second call finds the queue empty,
        ' gets zero and returns False.
        Reply(&HB)
        Assert.Equal({"04 81 20 00 00 00 00 00"}, Sent(Sub() answered = bridge.IapOnlyCmd(&H20)))
        Assert.True(answered)
        Assert.False(bridge.IapOnlyCmd(&H20))

        Assert.Equal({"04 01 20 01 00 00 00 00", "04 09 20 01 02 00 00 00",
                      "04 11 20 01 02 03 00 00", "04 19 20 01 02 03 04 00"},
                     Sent(Sub()
                              bridge.IapCMDandSingleDataWrite1Byte(&H20, {1})
                              bridge.IapCMDandSingleDataWrite2Byte(&H20, {1, 2})
                              bridge.IapCMDandSingleDataWrite3Byte(&H20, {1, 2, 3})
                              bridge.IapCMDandSingleDataWrite4Byte(&H20, {1, 2, 3, 4})
                          End Sub))

        ' IapCmdWrite chooses the header from the data length: 1 to 4 bytes use 05, 0D, 15 and 1D.
        ' Five bytes fall back to 05 with count 05.
        Assert.Equal({"04 05 20 00 00 01 00 00", "01", "04 0D 20 00 00 02 00 00", "01 02",
                      "04 15 20 00 00 03 00 00", "01 02 03", "04 1D 20 00 00 04 00 00", "01 02 03 04",
                      "04 05 20 00 00 05 00 00", "01 02 03 04 05"},
                     Sent(Sub()
                              bridge.IapCmdWrite(&H20, {1})
                              bridge.IapCmdWrite(&H20, {1, 2})
                              bridge.IapCmdWrite(&H20, {1, 2, 3})
                              bridge.IapCmdWrite(&H20, {1, 2, 3, 4})
                              bridge.IapCmdWrite(&H20, {1, 2, 3, 4, 5})
                          End Sub))

        ' The N-byte sequence write reports success only when it reads &HF. The repeat call sees
        ' an empty queue and returns False.
        Reply(&HF)
        Assert.Equal({"04 05 20 00 00 02 00 00", "09 08"},
                     Sent(Sub() answered = bridge.IapCmdAndSequenceDataWriteNbyte(&H20, {9, 8})))
        Assert.True(answered)
        Assert.False(bridge.IapCmdAndSequenceDataWriteNbyte(&H20, {9, 8}))
    End Sub

    <Fact>
    Public Sub SendsIAPReads()
        Dim replies As New List(Of Byte())
        Reply(1, 2, 3, 4, 5, 6, 7, 8, 9, 10)
        Assert.Equal({"04 41 30 00 00 00 00 00", "04 49 30 00 00 00 00 00",
                      "04 51 30 00 00 00 00 00", "04 59 30 00 00 00 00 00"},
                     Sent(Sub()
                              replies.Add(bridge.IapCMDandSingleDataRead1Byte(&H30))
                              replies.Add(bridge.IapCMDandSingleDataRead2Byte(&H30))
                              replies.Add(bridge.IapCMDandSingleDataRead3Byte(&H30))
                              replies.Add(bridge.IapCMDandSingleDataRead4Byte(&H30))
                          End Sub))
        ' The ten queued bytes are split 1+2+3+4 across the reads in call order.
        Assert.Equal({New Byte() {1}, New Byte() {2, 3}, New Byte() {4, 5, 6}, New Byte() {7, 8, 9, 10}}, replies)

        replies.Clear()
        Reply(1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15)
        ' Single reads use 41, 49, 51 and 59, and sequence reads use 45, 4D, 55 and 5D. The N-byte
        ' read uses 45 with count 05 and consumes the last five of the fifteen bytes.
        Assert.Equal({"04 45 30 00 00 01 00 00", "04 4D 30 00 00 02 00 00", "04 55 30 00 00 03 00 00",
                      "04 5D 30 00 00 04 00 00", "04 45 30 00 00 05 00 00"},
                     Sent(Sub()
                              replies.Add(bridge.IapCMDandSequenceDataRead1Byte(&H30, 1))
                              replies.Add(bridge.IapCMDandSequenceDataRead2Byte(&H30, 2))
                              replies.Add(bridge.IapCMDandSequenceDataRead3Byte(&H30, 3))
                              replies.Add(bridge.IapCMDandSequenceDataRead4Byte(&H30, 4))
                              replies.Add(bridge.IapCMDandSequenceDataReadNbyte(&H30, 5))
                          End Sub))
        Assert.Equal({New Byte() {1}, New Byte() {2, 3}, New Byte() {4, 5, 6}, New Byte() {7, 8, 9, 10}, New Byte() {11, 12, 13, 14, 15}}, replies)
    End Sub

    <Fact>
    Public Sub CommandsHoldTheirOwnTables()
        Dim first As New Command, second As New Command
        Assert.Equal(New Byte() {0, &H12, 0, 0, 0, &H40, 0, 0, 0}, first.PowerOnSequence.Step1)
        Assert.Equal(New Byte() {0, &H12, 0, 0, 0, &H21, 0, 0, 0}, first.PowerOffSequence.Step1)
        Assert.Equal(New Byte() {0, &HC, 4, 1}, first.ChipSelection.ePL6800)
        Assert.Equal(New Byte() {0, &HC, 2, 1, 0, 0}, first.Run.ReadStart)
        Assert.Equal(New Byte() {0, &HC, 1, 1}, first.SingleMode.Step1)
        ' Changing the first instance's tables leaves the second's defaults unchanged, which shows
        ' each Command holds its own arrays.
        first.PowerOnSequence.Step1(5) = 0
        first.ReadReport.Step1(2) = 9
        Assert.Equal(&H40, second.PowerOnSequence.Step1(5))
        Assert.Equal(1, second.ReadReport.Step1(2))
    End Sub
End Class
