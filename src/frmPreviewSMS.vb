''' <summary>
''' Lists each number (mnoArray) with its text (msgarray), both filled from index 1 up. Send lets the
''' caller go on by setting ContinueFromPreview; Cancel leaves it False.
''' </summary>
Public Class frmPreviewSMS

    Private Sub frmPreviewSMS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For i As Integer = 1 To UBound(mnoArray)
            lstPreview.Items.Add(mnoArray(i)).SubItems.Add(msgarray(i))
        Next
    End Sub

    Private Sub cmdSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend.Click
        ContinueFromPreview = True
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

End Class
