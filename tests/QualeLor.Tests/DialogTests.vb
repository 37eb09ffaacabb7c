Imports System.Windows.Forms
Imports QualeLor
Imports Xunit

Public Class DialogTests
    <Fact>
    Public Sub ExitRaisesFromExitBeforeHidingAndCanBeShownAgain()
        Using dialog As New TP_Error()
            Dim visibleAtExit As New List(Of Boolean)
            ' The handler records Visible at the moment FromExit is raised. Getting True proves
            ' the event fires before the dialog hides.
            AddHandler dialog.FromExit, Sub() visibleAtExit.Add(dialog.Visible)
            dialog.Show()
            Dim exitButton = dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Exit")
            exitButton.PerformClick()
            Assert.Equal({True}, visibleAtExit)
            Assert.False(dialog.Visible)
            ' Exit only hides the dialog, so it can be shown again, and a second click raises
            ' FromExit again.
            dialog.Show()
            Assert.True(dialog.Visible)
            exitButton.PerformClick()
            Assert.Equal({True, True}, visibleAtExit)
        End Using
    End Sub
End Class
