' Shows the portfolio's resources in a grid grouped by status and lets the user open forms to
' create, edit or delete them, add them to the open project plan, or view availability. The
' constructor loads the list into _portfolioResources, binds it to the grid and disables buttons
' based on the user's resource group and whether a project is active. The create and edit forms
' receive the same list, and when they unload, editResourceClosing reloads it from the resource
' manager and rebinds the grid. Delete reloads the same way after a successful deletion.
Imports System.Windows.Controls
Imports System.Collections.Generic
Imports Xceed.Wpf.DataGrid
Imports System.Windows
Imports System.Windows.Media.Effects
Imports Xceed.Wpf.DataGrid.Views
Imports Xceed.Wpf.DataGrid.Print
Imports System.Windows.Resources



Public Class PortfolioResources

    ''' <summary>
    ''' Current list shown in the grid. Each reload replaces it rather than updating it in place,
    ''' and it is handed to the create and edit forms.
    ''' </summary>
    Dim _portfolioResources As List(Of ProjectGooManager.ResourceItem)

    Sub New()
        'set up the form
        MyBase.New()
        InitializeComponent()
        'Restrict editing to the portfolio administrator
        Dim auth As New ProjectGooManager.AuthManager
        ' Only users whose resource group is exactly "Portfolio Administrator" keep the create,
        ' edit and delete buttons. The availability and add-to-plan buttons are not affected by
        ' this check.
        If (auth.ResourceGroup <> "Portfolio Administrator") Then
            deletePortfolioResourcesButton.IsEnabled = False
            newPortfolioResourceButton.IsEnabled = False
            editPortfolioResourceButton.IsEnabled = False
        End If

        'Retrieve the portfolio resources information
        Dim resourceManager As New ProjectGooManager.ResourceManager
        Try
            _portfolioResources = resourceManager.GetItems(False)
        Catch ex As Exception
            MessageBox.Show("Retrieving Portfolio Resources Has Failed. Please Select 'Portfolio Resources' Again To Retry." & Environment.NewLine & ex.Message, "Portfolio Resources Not Retrieved", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
            ' Exit Sub stops the grid setup and the open-plan check from running on a window
            ' that is about to close.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
            Exit Sub
        End Try

        'set up the datagrid control
        Dim resourceStatusGroup As New DataGridGroupDescription
        ' Rows are grouped by ResourceStatus with every group expanded at start, and sorted by
        ' ResourceType ascending within each group.
        resourceStatusGroup.PropertyName = "ResourceStatus"
        Dim resourceGroupConfig As New GroupConfiguration()
        resourceGroupConfig.InitiallyExpanded = True
        resourceStatusGroup.GroupConfiguration = resourceGroupConfig
        portfolioResourcesDataGrid.Items.GroupDescriptions.Add(resourceStatusGroup)
        Dim sort As New System.ComponentModel.SortDescription()
        sort.PropertyName = "ResourceType"
        sort.Direction = System.ComponentModel.ListSortDirection.Ascending
        portfolioResourcesDataGrid.Items.SortDescriptions.Add(sort)

        'Add the resources to the datagrid
        portfolioResourcesDataGrid.ItemsSource = _portfolioResources

        'Check if a project is open and a plan can be edited
        Dim projectManager As New ProjectGooManager.ProjectManager
        ' The state of the active project is read only once, here. The add-to-plan click handler
        ' checks again, so the state at click time decides what happens.
        If (String.IsNullOrEmpty(projectManager.GetActiveProject) = True) Then
            addPortfolioResourceButton.IsEnabled = False
        End If

    End Sub

    Private Sub newPortfolioResourceButton_Click(sender As Object, e As Windows.RoutedEventArgs) Handles newPortfolioResourceButton.Click
        'Create a new resource
        Dim newResourceItem As New ProjectGooManager.ResourceItem
        ' New resources default to status Active, which is the only status ResourcePicker offers.
        newResourceItem.ResourceStatus = "Active"
        Dim newResourceForm As New NewResource(newResourceItem, _portfolioResources)
        ' Unloaded fires as the dialog closes, which triggers the grid reload in
        ' editResourceClosing whether or not anything was saved.
        AddHandler newResourceForm.Unloaded, AddressOf editResourceClosing
        newResourceForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Without a selection nothing happens and no message is shown, unlike delete.
    ''' </summary>
    Private Sub editPortfolioResourceButton_Click(sender As Object, e As Windows.RoutedEventArgs) Handles editPortfolioResourceButton.Click
        'Check that a resource has been selected
        If portfolioResourcesDataGrid.SelectedItem IsNot Nothing Then

            'Get the selected resource
            Dim selectedResource As ProjectGooManager.ResourceItem = portfolioResourcesDataGrid.SelectedItem

            'Display the edit form
            Dim editResource As New EditResource(selectedResource, _portfolioResources)
            AddHandler editResource.Unloaded, AddressOf editResourceClosing
            editResource.ShowDialog()

        Else

        End If
    End Sub

    ''' <summary>
    ''' Clears ItemsSource, fetches a fresh list and rebinds it. If the fetch throws,
    ''' _portfolioResources keeps the previous list, so the grid is rebound to the old data after
    ''' the error message.
    ''' </summary>
    Private Sub editResourceClosing(ByVal sender As Object, ByVal e As RoutedEventArgs)

        'Refresh datagrid
        portfolioResourcesDataGrid.ItemsSource = Nothing
        Dim itemManager As New ProjectGooManager.ResourceManager
        Try
            _portfolioResources = itemManager.GetItems(False)
        Catch ex As Exception
            MessageBox.Show("Retrieving Portfolio Resources Has Failed. Please Select 'Portfolio Resources' Again To Retry." & Environment.NewLine & ex.Message, "Portfolio Resources Not Retrieved", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End Try
        portfolioResourcesDataGrid.ItemsSource = _portfolioResources
    End Sub

    ''' <summary>
    ''' Deletion needs a selected row and refuses any resource whose ResourceGroup is "Portfolio
    ''' Administrator", so resources in that group cannot be removed from this window.
    ''' </summary>
    Private Sub deletePortfolioResourcesButton_Click(sender As Object, e As Windows.RoutedEventArgs) Handles deletePortfolioResourcesButton.Click
        'Check that a resource has been selected
        If portfolioResourcesDataGrid.SelectedItem IsNot Nothing Then

            'Get the selected resource
            Dim selectedResource As ProjectGooManager.ResourceItem = portfolioResourcesDataGrid.SelectedItem

            'Delete the resource
            If (selectedResource.ResourceGroup <> "Portfolio Administrator") Then
                Dim resourceManager As New ProjectGooManager.ResourceManager
                Try
                    ' If DeleteItem throws, the grid is untouched. If GetItems throws after the
                    ' source was cleared, the grid stays empty until the next reload.
                    resourceManager.DeleteItem(selectedResource)

                    'Refresh datagrid
                    portfolioResourcesDataGrid.ItemsSource = Nothing
                    _portfolioResources = resourceManager.GetItems(False)
                    portfolioResourcesDataGrid.ItemsSource = _portfolioResources
                Catch ex As Exception
                    MessageBox.Show("Deleting The Resource Has Failed. Please Select 'Delete' Again To Retry." & Environment.NewLine & ex.Message, "Resource Not Deleted", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                End Try
            Else
                MessageBox.Show("The Portfolio Administrator Cannot Be Deleted.", "Not Allowed", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK, MessageBoxOptions.None)
            End If
        Else
            MessageBox.Show("Please Select A Resource To Delete Before Selecting 'Delete'.", "No Resource Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub addPortfolioResourceButton_Click(sender As Object, e As RoutedEventArgs) Handles addPortfolioResourceButton.Click
        'Check a project plan is open
        Dim projectManager As New ProjectGooManager.ProjectManager
        ' A non-empty active project name is taken as an open plan.
        If (String.IsNullOrEmpty(projectManager.GetActiveProject) = False) Then
            'Let the user pick resources to add to the active project plan
            Dim showPicker As New ResourcePicker
            ' ShowDialog blocks until the picker closes, and the grid is not reloaded afterwards.
            showPicker.ShowDialog()
        Else
            MessageBox.Show("A Project Plan Must Be Open To Add Portfolio Resources To A Project Plan. Please Open The Relevant Project Plan And Then Retry.", "No Project Plan Open", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub resourceAvailabilityButton_Click(sender As Object, e As Windows.RoutedEventArgs) Handles resourceAvailabilityButton.Click
        'Display the resource availability form
        Dim resourceAvailabilityForm As New ResourceAvailability
        ' Opens modally with no data passed in from this window.
        resourceAvailabilityForm.ShowDialog()
    End Sub

End Class
