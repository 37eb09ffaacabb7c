''' <summary>
''' Holds fixed byte commands that all begin &amp;H0, &amp;HC and then diverge at the third byte.
''' </summary>
Public Class StartAddByteCount
    Public Step1 As Byte()
    Public Sub New()
        Step1 = New Byte() {&H0, &HC, &H3, &H0}
    End Sub
End Class


Public Class Run
    Public ReadStart As Byte()
    Public ReadStop As Byte()

    Public Sub New()

        ReadStart = New Byte() {&H0, &HC, &H2, &H1, &H0, &H0}
        ' Identical to ReadStart except the fourth byte, which is &H0 rather than &H1.
        ReadStop = New Byte() {&H0, &HC, &H2, &H0, &H0, &H0}
    End Sub
End Class
