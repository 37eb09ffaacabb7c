''' <summary>
''' Holds one fixed three-byte command, rebuilt for each new instance.
''' </summary>
Public Class ReadReport
    Public Step1 As Byte()


    Public Sub New()
        Step1 = New Byte() {&H0, &HB, &H1}
    End Sub
End Class
