' Lists portfolio projects in a grid and opens a modal detail or discussion window for the
' selected row. The list is fetched once in the constructor and bound as the grid's ItemsSource.
' Both buttons read the grid's SelectedItem and show an error instead when no row is selected.
Imports System.Windows
Imports ProjectGooManager

Partial Public Class Portfolio
    Dim _projects As List(Of PortfolioItem)

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Dim portfolioManager As New PortfolioManager
        Try
            _projects = portfolioManager.GetItems("", False)
            portfolioProjectsDataGrid.ItemsSource = _projects
        Catch ex As Exception
            MessageBox.Show("Retrieving Portfolio Projects Has Failed. Please Select 'View Portfolio ...' Again To Retry." & _
                            Environment.NewLine & ex.Message, "Portfolio Projects Not Retrieved", MessageBoxButton.OK, MessageBoxImage.Error)
            ' After a failed load, the close is queued on the dispatcher instead of being called
            ' directly, so it runs only after the constructor has returned.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
        End Try
    End Sub

    Private Sub viewDetailPortfolioProjectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles viewDetailPortfolioProjectButton.Click
        If portfolioProjectsDataGrid.SelectedItem IsNot Nothing Then
            Dim portfolioSelectedItem As PortfolioItem

            portfolioSelectedItem = portfolioProjectsDataGrid.SelectedItem

            Dim portfolioDetailForm As New PortfolioDetail(portfolioSelectedItem)

            ' ShowDialog blocks until the detail window is closed.
            portfolioDetailForm.ShowDialog()
        Else
            MessageBox.Show("Please Select A Project Before Selecting 'Project Health'.", "No Project Selected", MessageBoxButton.OK, MessageBoxImage.Error)


        End If
    End Sub

    Private Sub discussDetailPortfolioProjectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussDetailPortfolioProjectButton.Click
        Dim portfolioSelectedItem As PortfolioItem

        portfolioSelectedItem = portfolioProjectsDataGrid.SelectedItem


        If portfolioSelectedItem IsNot Nothing Then
            ' The discussion window receives the selected project's ProjectID and the literal
            ' "Project" as its second argument.
            Dim discussionForm As New ProjectGooRTM.Discussion(portfolioSelectedItem.ProjectID, "Project")
            discussionForm.ShowDialog()
        Else
            MessageBox.Show("Please Select A Project To Discuss Before Selecting 'Discuss'.", "No Project Selected", MessageBoxButton.OK, MessageBoxImage.Error)
        End If


    End Sub
End Class
