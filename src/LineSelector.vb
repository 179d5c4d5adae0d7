Partial Public Class LineSelector

    'A line selector as used in the export routine to allow specific feature line selection.
    Private OKED As Boolean = False
    'OK button has been clicked

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        OKED = True
        ' Hide rather than Close keeps the form, its checked items and the OK flag readable by the
        ' caller afterwards.
        Me.Hide()
    End Sub
    Public ReadOnly Property OK As Boolean
        Get
            'Function to return the state of the OK button.
            OK = OKED
        End Get
    End Property
    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelButton.Click
        'Cancel has been clicked. Hide the form.
        OKED = False
        ' Resetting the flag matters when the same form is shown again after an earlier OK.
        Me.Hide()

    End Sub
    ''' <summary>
    ''' Any other choice leaves every box unchanged; an empty list does nothing.
    ''' </summary>
    Private Sub BlockSelection(ByVal choice As Integer)
        '0 = all
        '1 = none
        '2 = invert
        Dim i As Integer = 0

        For i = 0 To linesList.Items.Count - 1
            Select Case choice
                Case 0
                    linesList.SetItemChecked(i, True)
                    'Check all boxes.
                Case 1
                    linesList.SetItemChecked(i, False)
                    'Uncheck all boxes.
                Case 2
                    ' Each box flips from its own state, so a mixed selection swaps.
                    linesList.SetItemChecked(i, linesList.GetItemChecked(i) = False)
                    'Invert all boxes.
            End Select
        Next
    End Sub

    Private Sub allButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles allButton.Click
        BlockSelection(0)
    End Sub

    Private Sub noneButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles noneButton.Click
        BlockSelection(1)
    End Sub

    Private Sub invertButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles invertButton.Click
        BlockSelection(2)
    End Sub
End Class
