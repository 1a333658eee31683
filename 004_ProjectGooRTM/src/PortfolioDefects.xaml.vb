Imports System.Windows
Imports ProjectGooManager
Imports Xceed.Wpf.DataGrid

Public Class PortfolioDefects
    ''' <summary>
    ''' This is the class constructor. All elements of the page are initialized in this constructor.
    ''' In addition, a check is performed to ensure that a user has appropriate rights to administer 
    ''' portfolio defects. If a user does not have rights to administer portfolio defects, they will NOT
    ''' be able add, delete or edit portfolio defects. The user will still have the option to discuss
    ''' portfolio defects.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This method is required to initialize elements in the user interface.
        InitializeComponent()

        'Retrieve user credentials in order to determine which buttons should be visible.
        Dim objAuth As New AuthManager
        ' Only this exact resource group keeps New, Delete and Edit enabled. Discuss is never
        ' disabled here, so every user can open a discussion.
        If objAuth.ResourceGroup <> "Portfolio Administrator" Then
            deletePortfolioDefectButton.IsEnabled = False
            newPortfolioDefectButton.IsEnabled = False
            editPortfolioDefectButton.IsEnabled = False
        End If

        'Retrieve defect list
        Dim objDefectManager As New DefectManager
        Dim arrDefectList As New List(Of DefectItem)

        Try
            ' Same call and argument as the refresh handlers use, so the first list and the
            ' reloaded lists come from the same query.
            arrDefectList = objDefectManager.GetItems("")
        Catch ex As Exception
            MessageBox.Show("Retrieving Portfolio Defects Has Failed. Please Review The Message Below And Try Again." & System.Environment.NewLine & System.Environment.NewLine & ex.Message, "Retrieving Defects Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' Exit Sub skips the grid setup, so no grouping, sorting or ItemsSource is applied
            ' when loading fails.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
            Exit Sub
        End Try

        ' Group By Project Name
        Dim itemsGroupByPortfolioReferences As New DataGridGroupDescription()
        ' This string must match a DefectItem property name exactly. Renaming the property without
        ' updating it stops the grouping.
        itemsGroupByPortfolioReferences.PropertyName = "projName"
        Dim porfolioDefectsGroupConfiguration As New GroupConfiguration()
        porfolioDefectsGroupConfiguration.InitiallyExpanded = True
        itemsGroupByPortfolioReferences.GroupConfiguration = porfolioDefectsGroupConfiguration
        portfolioDataGrid.Items.GroupDescriptions.Add(itemsGroupByPortfolioReferences)

        'Sort the datagrid by Severity in ascending order.
        Dim srtItemsBySeverity As New System.ComponentModel.SortDescription
        srtItemsBySeverity.PropertyName = "severity"
        ' Sorting applies within each project group, so the lowest severity value is listed first
        ' in every group.
        srtItemsBySeverity.Direction = System.ComponentModel.ListSortDirection.Ascending
        portfolioDataGrid.Items.SortDescriptions.Add(srtItemsBySeverity)

        portfolioDataGrid.ItemsSource = arrDefectList
    End Sub


    ''' <summary>
    ''' This subroutine opens a new defect window, allowing the user to capture details about the
    ''' defect.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub newPortfolioDefectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newPortfolioDefectButton.Click
        'Preset the reporter of the new defect to the current user.
        Dim objDefect As New DefectItem
        Dim objAuth As New AuthManager
        Dim objResources As New ResourceManager
        Dim arrResources As List(Of ResourceItem) = objResources.GetItems(True)
        ' The logged-in username is matched against resource email addresses. If none matches, the
        ' reporter is left unset and the dialog still opens.
        Dim objReporter As ResourceItem = ListSorter.findResourceItemByEmail(objAuth.Username, arrResources)

        If objReporter IsNot Nothing Then
            objDefect.defectReporter = objReporter.ResourceName
        End If

        Dim objNewDefect As New NewDefect(objDefect)
        ' Unloaded fires after the modal dialog has closed, so the grid reloads whether the user
        ' saved or cancelled.
        AddHandler objNewDefect.Unloaded, AddressOf editDefectClosing
        objNewDefect.ShowDialog()

    End Sub


    ''' <summary>
    ''' This subroutine allows the user to delete a defect from the datagrid. If the user does not 
    ''' have sufficient rights, the delete button on this page is disabled.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub deletePortfolioDefectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles deletePortfolioDefectButton.Click

        'Retrieve the selected defect
        Dim objDefect As DefectItem
        objDefect = portfolioDataGrid.SelectedItem

        'Call the delete method and refresh the page so that the defect the datagrid reflect the changes to the database.
        If objDefect IsNot Nothing Then
            Dim objDefectManager As New DefectManager
            ' The defect is deleted as soon as the button is clicked. The list is then reloaded
            ' from DefectManager rather than removing the row from the grid.
            Try
                objDefectManager.DeleteItem(objDefect)
                'Refresh the datagrid

                Dim refreshedList As New List(Of DefectItem)
                refreshedList = objDefectManager.GetItems("")

                portfolioDataGrid.ItemsSource = refreshedList
            Catch ex As Exception
                MessageBox.Show("Deleting This Defect Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Deleting Defect Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            End Try
        Else
            MessageBox.Show("Please Select A Defect To Delete Before Selecting 'Delete'.", "No Defect Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

        End If

    End Sub

    ''' <summary>
    ''' This subroutine opens a new defect window, allowing the user to edit the postition.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub editPortfolioDefectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editPortfolioDefectButton.Click
        Dim objDefect As DefectItem
        objDefect = portfolioDataGrid.SelectedItem

        If objDefect IsNot Nothing Then
            Dim objEditDefect As New EditDefect(objDefect)
            ' Same handler as for new defects, so an edit that was saved or cancelled is followed
            ' by a full reload.
            AddHandler objEditDefect.Unloaded, AddressOf editDefectClosing
            objEditDefect.ShowDialog()
        Else
            MessageBox.Show("Please Select A Defect To Edit Before Selecting 'Edit'.", "No Defect Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    ''' <summary>
    ''' This subroutine is used to refresh the portfolio defect datagrid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub editDefectClosing(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        portfolioDataGrid.ItemsSource = Nothing

        Dim objDefectManager As New DefectManager
        Dim refreshedList As New List(Of DefectItem)
        Try
            refreshedList = objDefectManager.GetItems("")
        Catch ex As Exception
            MessageBox.Show("Retrieving Portfolio Defects Has Failed. Please Review The Message Below And Try Again." & System.Environment.NewLine & System.Environment.NewLine & ex.Message, "Retrieving Defects Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End Try

        portfolioDataGrid.ItemsSource = refreshedList
    End Sub

    ''' <summary>
    ''' This subroutine open the Disuccion page for the selected defect. 
    ''' 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub discussPortfolioDefectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussPortfolioDefectButton.Click
        Dim objDefect As DefectItem
        objDefect = portfolioDataGrid.SelectedItem

        If objDefect IsNot Nothing Then
            ' The ID is passed together with the "Defect" label. The discussion is opened modally,
            ' and the list is not reloaded afterwards.
            Dim objDiscussion As New Discussion(objDefect.ID, "Defect")
            objDiscussion.ShowDialog()
        Else
            MessageBox.Show("Please Select A Defect To Discuss Before Selecting 'Discuss'.", "No Defect Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub
End Class
