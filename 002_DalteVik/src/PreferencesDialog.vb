''' <summary>
''' Checks the timeout, search series limit and series-per-read entries when OK is pressed, in
''' order, stopping at the first failure; the dialog returns DialogResult OK only once all pass,
''' while Cancel closes it with DialogResult Cancel.
''' </summary>
Public Class PreferencesDialog
    ''' <summary>
    ''' Upper bound for the search limit: 1000 passes, 1001 is rejected.
    ''' </summary>
    Private Const ServerMaxSearchResults As Integer = 1000

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' A failed check only shows a message and leaves DialogResult unset, so the dialog stays
        ' open.
        If Not IsNumeric(Timeout.Text) Then
            MsgBox("Invalid timeout value. Please enter the number of seconds to wait for operations to complete.")
        ElseIf Not IsNumeric(MaxSearchResults.Text) Then
            MsgBox("Invalid search series limit. Please enter the maximum number of series to be returned during a search.")
        ElseIf MaxSearchResults.Text > ServerMaxSearchResults Then
            MsgBox("Invalid search series limit. Maximum number of series returned during a search cannot be set above server limit of " & ServerMaxSearchResults & ".")
        ElseIf Not IsNumeric(SeriesPerRead.Text) OrElse SeriesPerRead.Text < 0 Then
            MsgBox("Invalid read series value. Please enter the number of series to include in each server request.")
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
