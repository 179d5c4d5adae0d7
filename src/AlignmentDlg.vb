''' <summary>
''' Records whether the dialog was closed with OK or Cancel, and hides the form instead of closing
''' it so callers can still read OK after ShowDialog returns.
''' </summary>
Public Class AlignmentDlg

    Private OKED As Boolean = False

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        OKED = True
        Me.Hide()
    End Sub

    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelButton.Click
        OKED = False
        Me.Hide()
    End Sub

    Public ReadOnly Property OK() As Boolean
        Get
            OK = OKED
        End Get
    End Property

End Class
