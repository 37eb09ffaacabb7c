' Fixed-border error window whose button raises FromExit to subscribers, then hides the form
' without closing it.
Imports System.Windows.Forms

Public Class TP_Error
    Public UBRGBridge As UBRG_Bridge

    Public Event FromExit()

    Public Sub New()
        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Handlers run before Hide, while the form is still shown.
        RaiseEvent FromExit()
        Me.Hide()
    End Sub

End Class
