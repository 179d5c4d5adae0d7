''' <summary>
''' Dialog whose OK property reports whether it was last dismissed with OK or Cancel; both buttons
''' hide the form rather than close it, so the caller can still read OK afterwards.
''' </summary>
Public Class projectSelector
    Dim OKED As Boolean = False

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        OKED = True
        Me.Hide()

    End Sub

    Public ReadOnly Property OK As Boolean
        Get
            Return OKED
        End Get
    End Property

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        OKED = False
        Me.Hide()
    End Sub
End Class
