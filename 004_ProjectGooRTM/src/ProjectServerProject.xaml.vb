' A dialog that takes a typed project name and reports it through ProjectServerProjectSelected.
' Both buttons close the dialog.
Imports System.Windows
Partial Public Class ProjectServerProject

    Public Event ProjectServerProjectSelected(projectServerProject As String)

    Private Sub openProjectServerProjectButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles openProjectServerProjectButton.Click

        'If the project is not valid, do not continue!
        If Not String.IsNullOrEmpty(projectServerProjectNameTextBox.Text) Then

            ' Listeners receive the typed name behind a fixed prefix. An empty box raises nothing,
            ' but the dialog still closes.
            RaiseEvent ProjectServerProjectSelected("<>\" & projectServerProjectNameTextBox.Text)

        End If

        Me.Close()

    End Sub

    Private Sub cancelProjectServerProjectButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cancelProjectServerProjectButton.Click
        Me.Close()

    End Sub

End Class
