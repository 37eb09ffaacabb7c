''' <summary>
''' Holds fixed short byte commands in public fields, and each constructor builds fresh arrays per
''' instance.
''' </summary>
Public Class SetI2CDelay
    Public Step1 As Byte()


    Public Sub New()
        '---------------------------------------------------- Delay
        Step1 = New Byte() {&H0, &HC, &H0, &H0}
    End Sub

End Class

Public Class SetI2CAddress
    Public Step1 As Byte()
    Public Step2 As Byte()

    Public Sub New()
        Step1 = New Byte() {&H0, &H2, &H0}
        ' Has the same length as Step1 but differs in both its second and third bytes.
        Step2 = New Byte() {&H0, &H1, &H2}
    End Sub
End Class
