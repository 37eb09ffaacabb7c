''' <summary>
''' Each Command creates its own sequence objects; the byte arrays are public and writable, so
''' editing one changes only that instance.
''' </summary>
Public Class Command
    Public PowerOnSequence As New PowerOnSequence
    Public PowerOffSequence As New PowerOffSequence
    Public SetI2CDelay As New SetI2CDelay
    Public SetI2CAddress As New SetI2CAddress
    Public ReadReport As New ReadReport
    Public ChipSelection As New ChipSelection
    Public StartAddByteCount As New StartAddByteCount
    Public Run As New Run
    Public SingleMode As New SingleMode
    Public Continuous As New Continuous

End Class
''' <summary>
''' Differs from Continuous only in the final byte: 1 here, 0 there.
''' </summary>
Public Class SingleMode
    Public Step1() As Byte = New Byte() {0, &HC, &H1, &H1}
End Class
Public Class Continuous
    Public Step1() As Byte = New Byte() {0, &HC, &H1, &H0}
End Class
''' <summary>
''' Every step here is nine bytes long and starts with 0.
''' </summary>
Public Class PowerOnSequence
    Public Step1() As Byte = New Byte() {0, &H12, &H0, &H0, &H0, &H40, &H0, &H0, &H0} 'Turn off chip protect (AMIC, EON , MDY, MxIC, Sanyo, ST Maicron(C or T))
    Public Step2() As Byte = New Byte() {0, &H12, &H0, &H0, &H0, &H41, &H0, &H0, &H0} 'xfrSetFUSTRAP 'Atmel u1 command
    Public Step3() As Byte = New Byte() {0, &H11, &H0, &H80, &H81, &H41, &H0, &H0, &H0} 'Disable internal pull up/down resistors, obsolete command for INTEL
    Public Step4() As Byte = New Byte() {0, &H10, &H0, &H0, &H0, &H8, &H0, &H0, &H0} ' ISSI Extented Command
    Public Step5() As Byte = New Byte() {0, &H12, &H0, &H0, &H0, &H61, &H0, &H0, &H0} 'xfrSetStandBy
End Class
