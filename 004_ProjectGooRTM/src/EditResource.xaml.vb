' Backs the window that edits one resource from the pool. The constructor fills the combo boxes
' from the application settings and copies the item's fields into the controls, locking some of
' them for a Portfolio Administrator. The Save handler checks the rates, copies the controls back
' onto the same item, checks the required fields and looks for duplicate emails. It then hands the
' item to a ResourceManager and closes the window.
Imports System.Windows.Controls
Imports ProjectGooManager
Imports System.Windows
Imports System.Windows.Media

Partial Public Class EditResource
    ''' <summary>
    ''' The caller's item; Save writes the edited values straight onto this object.
    ''' </summary>
    Dim _editResource As ResourceItem
    Dim _allResources As List(Of ResourceItem)
    ''' <summary>
    ''' Trimmed email from when the window opened; Save uses it to tell a changed email from an
    ''' unchanged one.
    ''' </summary>
    Dim _currentEmail As String
    Public Sub New(ByVal editResource As ResourceItem, ByVal allResources As List(Of ResourceItem))
        InitializeComponent()
        _editResource = editResource
        _allResources = allResources
        _currentEmail = editResource.ResourceEmail.Trim

        ' Drops the first resource group from the shared settings list so a resource that is not a
        ' Portfolio Administrator is not offered that first entry.
        If editResource.ResourceGroup <> "Portfolio Administrator" Then
            My.Settings.resourceGroup.RemoveAt(0)
        End If

        editResourceStatusComboBox.ItemsSource = My.Settings.resourceStatus
        editResourceTypeComboBox.ItemsSource = My.Settings.resourceType
        editResourceGroupComboBox.ItemsSource = My.Settings.resourceGroup

        editResourceNameTextBox.Text = editResource.ResourceName
        editResourceEmailTextBox.Text = editResource.ResourceEmail
        editResourcePhoneTextBox.Text = editResource.ResourcePhone
        editResourceIMTextBox.Text = editResource.ResourceIM
        editResourceTypeComboBox.Text = editResource.ResourceType
        editResourceInitialsTextBox.Text = editResource.ResourceInitials
        editResourceGroupComboBox.Text = editResource.ResourceGroup
        editResourceSTDRateTextBox.Text = editResource.ResourceStdRate
        editResourceOVTRateTextBox.Text = editResource.ResourceOvtRate
        editResourceCostPerUseTextBox.Text = editResource.CostUse
        editResourceBaseCalendarTextBox.Text = editResource.BaseCalendar
        editResourceStatusComboBox.Text = editResource.ResourceStatus

        ' A Portfolio Administrator keeps its email, group, type and status; only the other fields
        ' stay editable.
        If editResource.ResourceGroup = "Portfolio Administrator" Then
            editResourceEmailTextBox.IsEnabled = False
            editResourceGroupComboBox.IsEnabled = False
            editResourceTypeComboBox.IsEnabled = False
            editResourceStatusComboBox.IsEnabled = False
        End If

        ' Re-reads the stored settings so the RemoveAt above is not kept as a change in
        ' My.Settings.
        My.Settings.Reload()
    End Sub
    Private Sub saveeditResourceButton_Click(sender As Object, e As RoutedEventArgs) Handles saveeditResourceButton.Click
        Dim _resourceManager As New ResourceManager
        ' Each check shows a warning and stops, so nothing is written to the item until all of
        ' them pass.
        If editResourceEmailTextBox.ToString.Contains("@") = False Then
            MessageBox.Show("The Full Google User Account Information (e.g. username@gmail.com) Is Required", "Use Full Google User Account", MessageBoxButton.OK, MessageBoxImage.Warning)
        ElseIf Not Double.TryParse(editResourceSTDRateTextBox.Text, Nothing) Or Not Double.TryParse(editResourceOVTRateTextBox.Text, Nothing) Or _
                Not Double.TryParse(editResourceCostPerUseTextBox.Text, Nothing) Then
            ' Or does not short-circuit, so all three boxes are parsed before this warning is
            ' chosen.
            MessageBox.Show("Standard Rate, Overtime Rate and Cost Per Use Must Be Numbers.", "Rate Or Cost Is Not A Number", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            ' Values are copied onto the shared item before the required-field and duplicate
            ' checks, so a save rejected below still leaves them on the caller's object.
            _editResource.ResourceName = editResourceNameTextBox.Text
            _editResource.ResourceEmail = editResourceEmailTextBox.Text.Trim
            _editResource.ResourcePhone = editResourcePhoneTextBox.Text
            _editResource.ResourceIM = editResourceIMTextBox.Text
            _editResource.ResourceType = editResourceTypeComboBox.Text
            _editResource.ResourceInitials = editResourceInitialsTextBox.Text
            _editResource.ResourceGroup = editResourceGroupComboBox.Text
            ' The rate and cost boxes were checked above to hold numbers.
            _editResource.ResourceStdRate = Convert.ToDouble(editResourceSTDRateTextBox.Text)
            _editResource.ResourceOvtRate = Convert.ToDouble(editResourceOVTRateTextBox.Text)
            _editResource.CostUse = Convert.ToDouble(editResourceCostPerUseTextBox.Text)
            _editResource.BaseCalendar = editResourceBaseCalendarTextBox.Text
            _editResource.ResourceStatus = editResourceStatusComboBox.Text

            ' And does not short-circuit; all three fields are tested.
            If Not String.IsNullOrEmpty(editResourceNameTextBox.Text) And _
                Not String.IsNullOrEmpty(editResourceGroupComboBox.Text) And _
                Not String.IsNullOrEmpty(editResourceEmailTextBox.Text) Then
                Try
                    For Each member As ResourceItem In _allResources
                        If member.ResourceEmail.Trim = _editResource.ResourceEmail.Trim And _
                                        _editResource.ResourceEmail.Trim <> _currentEmail Then
                            MessageBox.Show("This Email Address Has Already Been Used In Your Resource Pool. Please Choose Another Email Address.", "Duplicate Emails Not Allowed", MessageBoxButton.OK, MessageBoxImage.Warning)
                            Exit Sub
                        End If
                    Next
                    ' The original email is passed with the edited item, because the item's own
                    ' email may have changed.
                    _resourceManager.SaveItem(_editResource, _currentEmail)
                    Me.Close()
                Catch ex As Exception
                    ' The window stays open, so the user can press Save again.
                    MessageBox.Show("Saving The Edited Resource Has Failed. Please Select 'Save' Again To Retry." + Environment.NewLine + ex.Message, "Edited Resource Not Saved", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End Try
            Else
                MessageBox.Show("Resource Name, Resource Group and Resource Email Are Required Fields For Edit Resource(s).", _
                                    "Required Field(s) Are Missing", MessageBoxButton.OK, MessageBoxImage.Error)

                ' The name is marked first; the email is marked only when the name is filled, and
                ' the group is never marked.
                If String.IsNullOrEmpty(editResourceNameTextBox.Text) = True Then
                    editResourceNameTextBox.BorderBrush = Brushes.DarkRed
                Else
                    If String.IsNullOrEmpty(editResourceEmailTextBox.Text) = True Then
                        editResourceEmailTextBox.BorderBrush = Brushes.DarkRed
                    End If
                End If
            End If
        End If
    End Sub
End Class
