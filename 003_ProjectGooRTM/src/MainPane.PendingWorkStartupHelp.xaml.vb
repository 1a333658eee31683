' Handles part of the main window: it keeps the pending assignment's percent complete in step with
' the actual and remaining hour boxes, runs the startup sequence and looks after the help popup
' and tutorial menu. On load, the tools menu, tabs and sign-out item are disabled. Registration is
' shown first if needed, then sign-in, both as modal dialogs. SignInClosed runs when sign-in
' closes.
Imports System.Data.SqlClient
Imports Xceed.Wpf.DataGrid
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ProjectGooManager
Partial Public Class MainPane
    Inherits System.Windows.Window

    Private Sub pendingActualWorkTextBox_TextChanged(sender As Object, e As TextChangedEventArgs) Handles pendingActualWorkTextBox.TextChanged

        Try
            If Not editAssignmentButton.IsEnabled Then
                ' Runs only while editAssignmentButton is disabled. Percent complete is actual /
                ' (actual + remaining) * 100, so 6 actual and 2 remaining gives 75, and no hours
                ' at all give 0, as Save stores. Math.Round rounds halves to even, so 62.5 shows
                ' as 62.
                pendingPercentCompleteTextBox.Text = CStr(If(Convert.ToDouble(pendingActualWorkTextBox.Text) + Convert.ToDouble(pendingRemainingWorkTextBox.Text) = 0, 0, Math.Round((Convert.ToDouble(pendingActualWorkTextBox.Text) / (Convert.ToDouble(pendingActualWorkTextBox.Text) + Convert.ToDouble(pendingRemainingWorkTextBox.Text))) * 100, 0)))
            End If
        Catch ex As Exception
            MessageBox.Show("Please Enter In Numeric Values Only When Updating Your Assignment.", "Non-Numeric Values Entered", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            pendingActualWorkTextBox.BorderBrush = Brushes.Red
            pendingRemainingWorkTextBox.BorderBrush = Brushes.Red
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the actual-work handler so the percentage updates whichever hour box is edited,
    ''' since both handlers read both boxes.
    ''' </summary>
    Private Sub pendingRemainingWorkTextBox_TextChanged(sender As Object, e As TextChangedEventArgs) Handles pendingRemainingWorkTextBox.TextChanged
        Try
            If Not editAssignmentButton.IsEnabled Then
                pendingPercentCompleteTextBox.Text = CStr(If(Convert.ToDouble(pendingActualWorkTextBox.Text) + Convert.ToDouble(pendingRemainingWorkTextBox.Text) = 0, 0, Math.Round((Convert.ToDouble(pendingActualWorkTextBox.Text) / (Convert.ToDouble(pendingActualWorkTextBox.Text) + Convert.ToDouble(pendingRemainingWorkTextBox.Text))) * 100, 0)))
            End If
        Catch ex As Exception
            MessageBox.Show("Please Enter In Numeric Values Only When Updating Your Assignment.", "Non-Numeric Values Entered", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            pendingActualWorkTextBox.BorderBrush = Brushes.Red
            pendingRemainingWorkTextBox.BorderBrush = Brushes.Red
        End Try
    End Sub

    Private Sub MainPane_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        RepositionScreen()
        ' These stay disabled after this handler returns; nothing here turns them back on.
        toolsMenuItem.IsEnabled = False
        entityTabControl.IsEnabled = False
        signOutMenuItem.IsEnabled = False
        ' Registration opens on every start until an activation has stored regRunTimes.
        If My.Settings.regRunTimes <> Helper.EncryptString("Registered") Then
            Dim _registrationWindow As New Registration
            ' ShowDialog blocks until Registration closes, so registration always finishes before
            ' sign-in appears.
            _registrationWindow.ShowDialog()
        End If
        Dim _signInWindow = New SignIn
        ' The handler must be attached before ShowDialog, because ShowDialog returns only after
        ' the window has closed.
        AddHandler _signInWindow.Closed, AddressOf SignInClosed
        _signInWindow.ShowDialog()

    End Sub 'MainPane_Loaded

    ''' <summary>
    ''' Any mouse press inside the popup dismisses it and clears its text, the same as
    ''' CloseHelpBoxes does for callers in code.
    ''' </summary>
    Private Sub helpPopUp_PreviewMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles helpPopUp.PreviewMouseDown
        helpPopUp.IsOpen = False
        helpTextBlock.Text = Nothing
    End Sub
    Private Sub CloseHelpBoxes()
            helpPopUp.IsOpen = False
            helpTextBlock.Text = Nothing
    End Sub

    ''' <summary>
    ''' The header names the action a click would take, so when tutorial mode is on it reads
    ''' "Tutorial Mode Off".
    ''' </summary>
    Private Sub helpMenuItem_PreviewMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles helpMenuItem.PreviewMouseDown
        If My.Settings.tutorialModeOn Then
            helpTutorialModeMenuItem.Header = "Tutorial Mode Off"
        Else
            helpTutorialModeMenuItem.Header = "Tutorial Mode On"
        End If


    End Sub
End Class
