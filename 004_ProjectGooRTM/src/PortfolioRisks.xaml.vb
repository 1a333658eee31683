Imports System.ComponentModel
Imports System.Windows
Imports Xceed.Wpf.DataGrid
Imports ProjectGooManager

''' <summary>
''' Window listing every portfolio risk, grouped by project name and sorted by status. The grid is
''' read-only, so all changes go through the toolbar dialogs.
''' </summary>
Public Class PortfolioRisks

    Public Sub New()

        'This performs whatever initialization code the debugger put in, otherwisae it's annoying.
        Me.InitializeComponent()

        'Retrieve the level of authorization.
        Dim userAuth As New AuthManager

        'If the user's resource group is not "Portfolio Administrator"....
        If userAuth.ResourceGroup <> "Portfolio Administrator" Then

            'Do not allow access to the following buttons.
            deletePortfolioRisksButton.IsEnabled = False
            ' Discuss stays enabled for every user. The click handlers never repeat this group
            ' check, so disabling these buttons is what limits New, Edit and Delete to
            ' administrators.
            newPortfolioRisksButton.IsEnabled = False
            editPortfolioRisksButton.IsEnabled = False
        End If

        'Create a new project manager object.
        Dim projMgr As New ProjectManager

        'Create a new Risk manager object
        Dim riskMgr As New RiskManager

        'Declare a list
        Dim risks As New List(Of RiskItem)

        'Try this.
        Try

            'Retrieve the list of items from the manager using the "getitems" function.
            risks = riskMgr.GetItems("")
        Catch ex As Exception

            'If the attempt to retrieve items fails, display an error message explaining
            'that the items could not be retrieved.
            MessageBox.Show("Retrieving Project Risks Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Risks Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)

            'Close the form.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))

            'Leave this part of code.
            Exit Sub

        End Try

        'Create a new "Data Grid Group Description" object.
        Dim groupByProject As New DataGridGroupDescription

        'Set the propertyname to the project name.
        groupByProject.PropertyName = "projName"

        'Create a new "group configuration object.
        Dim groupConfig As New GroupConfiguration

        'Set the group configuration object to initially expanded (true).
        groupConfig.InitiallyExpanded = True

        'Set the groupconfiguration for objects in the grid to that of the grouplevel description.
        groupByProject.GroupConfiguration = groupConfig

        'Add the group description to the grid.
        portfolioRisksDataGrid.Items.GroupDescriptions.Add(groupByProject)


        'Create a new "SortDescription" object.  This sorts the grid by status.
        Dim sortByStatus As New SortDescription

        'Set the datagrid to be sorted by the riskstatus property of the object
        sortByStatus.PropertyName = "riskStatus"
        'Set the sort direction of the datagrid to ascending. 
        'For descending order use ListSortDirection.Descending
        sortByStatus.Direction = ListSortDirection.Ascending

        'Add the sort description to the grid.
        portfolioRisksDataGrid.Items.SortDescriptions.Add(sortByStatus)


        'connect to an itemssource for the datagrid using a list created from the manager
        portfolioRisksDataGrid.ItemsSource = risks


    End Sub

    ''' <summary>
    ''' Opens the new-risk dialog with a risk prefilled with the current user as reporter and a
    ''' status of "Active".
    ''' </summary>
    Private Sub newPortfolioRisksButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newPortfolioRisksButton.Click
        Dim risk As New RiskItem
        Dim user As New AuthManager

        '****Build the Manager
        Dim rmgr As New ResourceManager

        Dim resources As New List(Of ResourceItem)
        Dim reporter As ResourceItem

        resources = rmgr.GetItems(True)

        ' The login name is matched against resource email addresses, so it has to be the user's
        ' email for a reporter to be found.
        reporter = ListSorter.findResourceItemByEmail(user.Username, resources)

        ' With no matching resource the reporter is simply left unset.
        If Not reporter Is Nothing Then
            risk.riskReporter = reporter.ResourceName
        End If

        risk.riskStatus = "Active"

        Dim newRiskWindow As New NewRisk(risk)

        ' This is attached before ShowDialog, which blocks until the dialog closes, so the grid
        ' reloads once the dialog unloads.
        AddHandler newRiskWindow.Unloaded, AddressOf editRiskClosing
        newRiskWindow.ShowDialog()
    End Sub

    ''' <summary>
    ''' Reloads the whole list from the store after a new or edit dialog unloads, whether or not
    ''' anything was saved.
    ''' </summary>
    Private Sub editRiskClosing(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)


    'We set this to null first, then back to the risk manager's list, due to a refresh issue.
    portfolioRisksDataGrid.ItemsSource = Nothing

    'Create a new risk manager.
    Dim rskmgr As New RiskManager
        ' This uses the same empty filter as the constructor, so the refreshed list holds the same
        ' set of risks.
        Dim risks As New List(Of RiskItem)
        Try
            risks = rskmgr.GetItems("")
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Risks Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Risks Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End Try
        portfolioRisksDataGrid.ItemsSource = risks


    End Sub

    Private Sub editPortfolioRisksButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editPortfolioRisksButton.Click

        Dim toBeEdited As RiskItem

        ' SelectedItem is Nothing when no row is selected, which the check below catches.
        toBeEdited = portfolioRisksDataGrid.SelectedItem

        If Not toBeEdited Is Nothing Then

            'Create a new EditRisk object and pass the selected item.
            Dim editRisk As New EditRisk(toBeEdited)

            AddHandler editRisk.Unloaded, AddressOf editRiskClosing

            'Show the edit risk form.
            editRisk.ShowDialog()

        Else

            MessageBox.Show("Please Select A Risk To Edit Before Selecting 'Edit'.", "No Risk Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

        End If

    End Sub

    Private Sub deletePortfolioRisksButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles deletePortfolioRisksButton.Click

        Dim toBeDeleted As RiskItem

        toBeDeleted = portfolioRisksDataGrid.SelectedItem

        If Not toBeDeleted Is Nothing Then

            'Create a new risk manager.
            Dim toBeDeletedMgr As New RiskManager
            'Delete the item specified.
            Try
                toBeDeletedMgr.DeleteItem(toBeDeleted)

                'Set the dgControl to nothing.
                portfolioRisksDataGrid.ItemsSource = Nothing

                'Retrieve the list from the manager.
                Dim items As List(Of RiskItem)
                ' The list is fetched again after deleting rather than the row being removed locally,
                ' so the grid shows what the store holds.
                items = toBeDeletedMgr.GetItems("")

                'Reconnect the list to the datagrid.
                portfolioRisksDataGrid.ItemsSource = items
            Catch ex As Exception
                MessageBox.Show("Deleting This Risk Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Deleting Risk Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            End Try

        Else

            MessageBox.Show("Please Select A Risk To Delete Before Selecting 'Delete'.", "No Risk Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

        End If

    End Sub

    ''' <summary>
    ''' Open to every user. The discussion is keyed by the risk's ID, with "Risk" as its kind.
    ''' </summary>
    Private Sub discussPortfolioRisksButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussPortfolioRisksButton.Click

        Dim toBeDiscussed As RiskItem

        toBeDiscussed = portfolioRisksDataGrid.SelectedItem

        If Not toBeDiscussed Is Nothing Then

            'Create a new Discussion object and pass the selected item.
            Dim discuss As New Discussion(toBeDiscussed.ID, "Risk")

            'Show the discussion form.
            discuss.ShowDialog()

        Else

            MessageBox.Show("Please Select A Risk To Discuss Before Selecting 'Discuss'.", "No Risk Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

        End If

    End Sub
End Class
