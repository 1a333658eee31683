''' <summary>
''' Lists active portfolio resources for multi-selection and adds the chosen ones to the active
''' project plan through ProjectManager.AddResource. The constructor loads and filters the list
''' once. The add button handler walks the selection, retrying each item up to three times, and
''' closes the window after reporting either success or the first item that fails for good.
''' </summary>
Public Class ResourcePicker

    Sub New()
        InitializeComponent()

        'Get the list of portfolio resources
        Dim resourceManager As New ProjectGooManager.ResourceManager
        ' Starts as an empty list, so if GetItems throws, the filter loop runs over nothing and
        ' the list box is bound to an empty list while the posted Close waits.
        Dim resources As New List(Of ProjectGooManager.ResourceItem)
        Try
            resources = resourceManager.GetItems(True)
        Catch ex As Exception
            MessageBox.Show("Retrieving Portfolio Resources Has Failed. Please Select 'Add Portfolio Resources To Project Plan' Again To Retry." & Environment.NewLine & ex.Message, "Portfolio Resources Not Retrieved", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
        End Try

        Dim activeResources As New List(Of ProjectGooManager.ResourceItem)

        For Each portfolioResource In resources
            ' Only resources whose status equals "Active" are offered for selection.
            If (portfolioResource.ResourceStatus = "Active") Then activeResources.Add(portfolioResource)
        Next

        'Add the resources the user can choose from
        addResourcesListBox.ItemsSource = activeResources

    End Sub

    ''' <summary>
    ''' With no selection the handler does nothing and the window stays open.
    ''' </summary>
    Private Sub addResourcesToPlanButton_Click(sender As Object, e As Windows.RoutedEventArgs) Handles addResourcesToPlanButton.Click
        Dim projectManager As New ProjectGooManager.ProjectManager

        'Check any items have been selected
        If (addResourcesListBox.SelectedItems.Count <> 0) Then

            For Each resource In addResourcesListBox.SelectedItems
                Dim item As ProjectGooManager.ResourceItem = resource
                Dim attempts As Integer = 0

                Try
                    'Add the resource to the project plan
                    'Try to add the resource 3 times incase there is an issue
                    Do While True
                        attempts += 1
                        Try
                            projectManager.AddResource(item)
                            Exit Do
                        Catch retryEx As Exception
                            If (attempts = 3) Then Throw retryEx
                        End Try
                    Loop
                Catch ex As Exception
                    ' A final failure closes the picker and skips the remaining selected items.
                    ' Items already added earlier in the loop are not undone.
                    MessageBox.Show("Adding The Resource: " & item.ResourceName & ". Has Failed. Please ReTry Adding Resources To The Plan Again." & Environment.NewLine & ex.Message, "Portfolio Resources Not Added To Project Plan", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                    Me.Close()
                    Exit Sub
                End Try
            Next

            'Display completion status
            MessageBox.Show("Adding The Selected Resources To The Project Plan Has Completed Successfully. Please Review The Resource Sheet To See The New Resources.", "Portfolio Resources Added To Project Plan", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.None)
            Me.Close()
        End If
    End Sub
End Class
