''' <summary>
''' Holds two fixed four-byte commands, built anew for each instance, which differ only in their
''' last byte (&amp;H0 versus &amp;H1).
''' </summary>
Public Class ChipSelection
    Public ePL5800 As Byte()
    Public ePL6800 As Byte()

    Public Sub New()
        '---------------------------------------------------- Chip selection 5800
        ePL5800 = New Byte() {&H0, &HC, &H4, &H0}

        '---------------------------------------------------- Chip selection 6800
        ePL6800 = New Byte() {&H0, &HC, &H4, &H1}

    End Sub
End Class
