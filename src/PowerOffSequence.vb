''' <summary>
''' Holds four fixed nine-byte commands in public fields, with each array created anew by the
''' constructor.
''' </summary>
Public Class PowerOffSequence
    Public Step1 As Byte()
    Public Step2 As Byte()
    Public Step3 As Byte()
    Public Step4 As Byte()

    Public Sub New()
        Step1 = New Byte() {&H0, &H12, &H0, &H0, &H0, &H21, &H0, &H0, &H0}
        ' Identical to Step1 except the sixth byte, which is &H0 rather than &H21.
        Step2 = New Byte() {&H0, &H12, &H0, &H0, &H0, &H0, &H0, &H0, &H0}


        ' Step3 and Step4 share the sixth byte &H41 and differ only in their second byte.
        Step3 = New Byte() {&H0, &H11, &H0, &H0, &H0, &H41, &H0, &H0, &H0}
        Step4 = New Byte() {&H0, &H10, &H0, &H0, &H0, &H41, &H0, &H0, &H0}

    End Sub

End Class
