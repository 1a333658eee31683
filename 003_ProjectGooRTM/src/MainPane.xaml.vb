Imports System.ComponentModel

Imports ProjectGooManager
Imports Xceed.Wpf.DataGrid

Partial Public Class MainPane
    Inherits System.Windows.Window

    'Define class level variables/objects
    Private _projects As List(Of String)
    Private _resources As List(Of ResourceItem)
    Private _tasks As List(Of TaskItem)
    Private _statusBarText As String

    ''' <summary>
    ''' The Handles clauses in this class bind only to WithEvents fields, so a control whose events
    ''' are handled here must stay declared WithEvents under the same name.
    ''' </summary>

#Region "Subs"

    ''' <summary>
    ''' Grouping and sorting are set once here and are not changed when a grid's ItemsSource is
    ''' replaced at sign-in or cleared at sign-out.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        'create a new data group description
        Dim grouping As New DataGridGroupDescription()

        'specify the group by in this case Name regardless of the column header
        grouping.PropertyName = "ProjectName"

        'create a new data group description for the defect, issue, risk, and Document data grids
        Dim projNameGrouping As New DataGridGroupDescription()

        'specify the group by in this case Name regardless of the column header
        projNameGrouping.PropertyName = "projName"

        ' The same projNameGrouping instance is also added to the defects, issues, risks and documents
        ' grids below, so those four share one group description while the assignments grid has
        ' its own.
        assignmentsDataGridControl.Items.GroupDescriptions.Add(grouping)

        'add grouping descriptions for the defects, issues, risk, and documents data grids based on projName
        defectsDataGridControl.Items.GroupDescriptions.Add(projNameGrouping)

        ' Grouping matches on the property name only, so the items bound to these grids must
        ' expose "projName" while assignment items must expose "ProjectName"; a mismatch in either
        ' spelling leaves that grid without project groups.
        issuesDataGridControl.Items.GroupDescriptions.Add(projNameGrouping)

        risksDataGridControl.Items.GroupDescriptions.Add(projNameGrouping)

        documentsDataGridControl.Items.GroupDescriptions.Add(projNameGrouping)

        'add a sorting description for the assignment data grid
        Dim sortDescriptionAssignment As New System.ComponentModel.SortDescription()
        ' With a group description in place, this sort orders rows by StartTime inside each
        ' project group rather than across the whole grid.
        sortDescriptionAssignment.PropertyName = "StartTime"
        sortDescriptionAssignment.Direction = System.ComponentModel.ListSortDirection.Ascending
        assignmentsDataGridControl.Items.SortDescriptions.Add(sortDescriptionAssignment)

        ' The window shows itself at the end of construction, so creating a MainPane is enough to
        ' display it and the caller must not expect to call Show first.
        Me.Show()

    End Sub 'New

    Private Sub signInMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) _
            Handles signInMenuItem.Click

        Dim signInDialog As New SignIn
        ' ShowDialog blocks until the dialog has closed and Closed is raised before it returns, so
        ' the handler has to be attached before this call or it would never run.
        AddHandler signInDialog.Closed, AddressOf SignInClosed

        signInDialog.ShowDialog()

    End Sub

    Private Sub signOutMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) _
            Handles signOutMenuItem.Click

        'set the itemssource of the five data grid controls to no items
        assignmentsDataGridControl.ItemsSource = Nothing
        ' Clearing the sources empties the grids; the signed-out user's projects are forgotten below.
        defectsDataGridControl.ItemsSource = Nothing
        issuesDataGridControl.ItemsSource = Nothing
        risksDataGridControl.ItemsSource = Nothing
        documentsDataGridControl.ItemsSource = Nothing

        ' The Tools menu and the tab control stay disabled until sign-in enables them again, so
        ' the views opened from Tools and the entity tabs cannot act on the cleared grids.
        toolsMenuItem.IsEnabled = False
        entityTabControl.IsEnabled = False

        ' Exactly one of the sign-in and sign-out items is enabled at any time.
        signOutMenuItem.IsEnabled = False
        signInMenuItem.IsEnabled = True

        'sign out of google and forget the signed-out user's projects
        Call New AuthManager().SignOut()
        _projects = Nothing

    End Sub 'signOutMenuItem_Click

    Private Sub exitMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) _
            Handles exitMenuItem.Click

        Me.Close()

    End Sub 'exitMenuItem_Click

    Private Sub viewScheduleChangesMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) _
            Handles viewScheduleChangesMenuItem.Click

        ' The window receives whatever the assignments grid is bound to at the moment of the
        ' click, not a list held by this class.
        Dim scheduleChangesForm As New ScheduleChanges(_projects, _
        assignmentsDataGridControl.ItemsSource)

        scheduleChangesForm.Show()

    End Sub

    Private Sub viewAllDefectsMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) Handles viewAllDefectsMenuItem.Click

        ' Each click opens a new modeless window, so several copies can be open at once alongside
        ' the main pane.
        Dim projectDefectForm As New ProjectDefects
        projectDefectForm.Show()

    End Sub

    Private Sub viewAllIssuesMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) Handles viewAllIssuesMenuItem.Click

        ' Each click opens a new modeless window, as the other view windows do.
        Dim projectIssueForm As New ProjectIssues
        projectIssueForm.Show()

    End Sub

    Private Sub viewAllRisksMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) Handles viewAllRisksMenuItem.Click

        ' Each click opens a new modeless window, as the other view windows do.
        Dim projectRiskForm As New ProjectRisks
        projectRiskForm.Show()

    End Sub

    Private Sub helpMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) Handles helpMenuItem.Click

        ' The header is refreshed every time the Help menu is opened, so it always names the
        ' action a click will take, which is the opposite of the current setting.
        If My.Settings.tutorialModeOn = True Then
            helpTutorialModeMenuItem.Header = "Tutorial Mode Off"
        Else
            helpTutorialModeMenuItem.Header = "Tutorial Mode On"
        End If

    End Sub

    Private Sub helpTutorialModeMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) Handles helpTutorialModeMenuItem.Click

        ' The setting is saved in both branches, so the new mode persists to the next run without
        ' waiting for application exit.
        If My.Settings.tutorialModeOn = True Then
            My.Settings.tutorialModeOn = False
            My.Settings.Save()
        Else
            My.Settings.tutorialModeOn = True
            My.Settings.Save()
        End If

    End Sub

    Private Sub onlineUserDocMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) Handles onlineUserDocMenuItem.Click

        'read url from application settings
        Dim startInfo As New ProcessStartInfo
        ' Shell execute is what lets a URL be opened with its registered handler, normally the
        ' default browser; without it the text would be started as a program file.
        startInfo.UseShellExecute = True

        'get the url from application settings
        startInfo.FileName = My.Settings.projectGooOnlineHelpURL

        ' There is no error handling here, so a setting that the shell cannot open raises its
        ' exception out of this click handler.
        Process.Start(startInfo)

    End Sub

    Private Sub checkForUpdatesMenuItem_Click(ByVal sender As System.Object, _
        ByVal e As System.Windows.RoutedEventArgs) Handles checkForUpdatesMenuItem.Click

        'read url from application settings
        Dim startInfo As New ProcessStartInfo
        ' Shell execute is required for the same reason as in onlineUserDocMenuItem_Click.
        startInfo.UseShellExecute = True

        'get the url from application settings
        startInfo.FileName = My.Settings.projectGooCheckForUpdatesURL

        ' As with the online help, a failure to start propagates out of the click handler.
        Process.Start(startInfo)

    End Sub

    Private Sub aboutProjectGooMenuItem_Click(ByVal sender As System.Object, _
            ByVal e As System.Windows.RoutedEventArgs) Handles aboutProjectGooMenuItem.Click

        Dim projectGooInfo As New AboutProjectGoo
        ' Unlike the view windows, the about box is modal and blocks the main pane until it is
        ' closed.
        projectGooInfo.ShowDialog()

    End Sub

#End Region 'Subs

End Class 'MainPane 
