''' <summary>
''' The date picker for date cells. OK hands the date back in sPickDate and sets SelectPickDate;
''' Cancel leaves both as the caller set them.
''' </summary>
Public Class ADPickDate

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        sPickDate = Format(PickDate.Value, sDtQuery)
        SelectPickDate = True
        Me.Close()
    End Sub

End Class
