Imports System.Windows
Imports System.Windows.Input
Imports ProjectGooManager


''' <summary>
''' Interaction logic for NewIssue.xaml
''' </summary>
Public Class NewIssue
    ''' <summary>
    ''' A fresh item per window; a retried save after a failure reuses this same instance.
    ''' </summary>
    Dim _newIssueItem As IssueItem
    Dim _projects As List(Of String)


    Sub New(projects As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _projects = projects
        '------  Setup Local Member Variables
        _newIssueItem = New IssueItem

        '----Default selected issue status to NEW
        newissueStatusComboBox.ItemsSource = My.Settings.issueStatuses
        ' Set after ItemsSource so "NEW" can match an entry of the status list.
        newissueStatusComboBox.Text = "NEW"

        newissueCategoryComboBox.ItemsSource = My.Settings.issueCategory
        newissuePriorityComboBox.ItemsSource = My.Settings.issuePriority
        newissueProjectNameComboBox.ItemsSource = _projects

        Dim resources As New ResourceManager
        Dim resourcesProvided = resources.GetItems

        newissueReporterNameComboBox.ItemsSource = resourcesProvided
        newissueOwnerComboBox.ItemsSource = resourcesProvided

        newissueTaskLinkComboBox.IsEnabled = False

    End Sub

End Class
