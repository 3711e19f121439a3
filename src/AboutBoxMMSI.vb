''' <summary>
''' Explains that the MMSI is already programmed in the unit and cannot be changed from here.
''' </summary>
Public Class AboutBoxMMSI

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
