' Lets the user enter a new resource in a WPF dialog, check the entries, save the resource and, if
' mail settings exist, notify the person by email. The constructor fills the combo boxes from
' application settings and seeds them from the incoming item. It also opens a tutorial popup when
' the pool is empty. The Save handler validates the form, copies it into the item held in
' _newResource, rejects a duplicate email against _allResources, then saves and closes. Both popup
' handlers clear the same help popup.
Imports Xceed.Wpf.DataGrid
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Resources
Imports System.Windows.Markup
Imports System
Imports System.Uri
Imports System.Windows.Media.Animation
Imports System.Net.Mail


Partial Public Class NewResource
    ''' <summary>
    ''' Receives every form value on Save and is the object passed to SaveItem and to the
    ''' notification.
    ''' </summary>
    Private _newResource As ProjectGooManager.ResourceItem
    ''' <summary>
    ''' Existing resources, used to detect a first-resource pool and to reject duplicate emails.
    ''' </summary>
    Private _allResources As List(Of ProjectGooManager.ResourceItem)


    ''' <summary>
    ''' An empty allResources list marks the new resource as the first one in the pool, which drives
    ''' both the group list trimming and the administrator prompt.
    ''' </summary>
    Public Sub New(newResource As ProjectGooManager.ResourceItem, allResources As List(Of ProjectGooManager.ResourceItem))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _newResource = newResource
        _allResources = allResources

        ' When the pool already has resources, the first group entry is dropped from the in-memory
        ' settings list before it is bound to the combo box.
        Dim removeFirstGroup As Boolean
        removeFirstGroup = allResources.Count > 0
        If removeFirstGroup = True Then
            My.Settings.resourceGroup.RemoveAt(0)
        End If


        newResourceStatusComboBox.ItemsSource = My.Settings.resourceStatus
        newResourceTypeComboBox.ItemsSource = My.Settings.resourceType
        newResourceGroupComboBox.ItemsSource = My.Settings.resourceGroup

        ' Pre-selects the item's current status, group and type by text, while the base calendar
        ' always starts from the saved default.
        newResourceStatusComboBox.Text = newResource.ResourceStatus
        newResourceBaseCalendarTextBox.Text = My.Settings.defaultResourceBaseCalendar
        newResourceGroupComboBox.Text = newResource.ResourceGroup
        newResourceTypeComboBox.Text = newResource.ResourceType


        ' Reload rereads settings from storage, discarding unsaved in-memory changes such as the
        ' RemoveAt above, after the combo boxes have already taken their item sources.
        My.Settings.Reload()

        Me.Topmost = True
        ' With no existing resources, the user is creating the administrator account, and the
        ' explanation appears only in tutorial mode.
        Dim promptAdmin As Boolean = allResources.Count = 0
        If promptAdmin = True Then
            If My.Settings.tutorialModeOn = True Then
                helpPopUpResources.IsOpen = True
                helpTextBlockResources.Text = "Help: You are being prompted to create the Portfolio Administrator Account since you are the first resource in the ProjectGoo Enterprise Resource Pool. Please enter your information and make sure that the email address you enter is the email address that you utilize to login to Google Docs and Google Calendar." & Environment.NewLine & Environment.NewLine & "Tip: The Portfolio Administrator is the only user that can create enterprise resources. It is recommended that you build your team by adding them as resources in ProjectGoo before doing anything else."
                ' Closes the help popup when the dialog unloads.
                AddHandler Me.Unloaded, AddressOf closeHelpPopUpResources

            End If
        End If
    End Sub


    Private Sub saveNewResourceButton_Click(sender As Object, e As RoutedEventArgs) Handles saveNewResourceButton.Click
        Dim invalidEmail As Boolean
        invalidEmail = Not newResourceEmailTextBox.ToString.Contains("@")
        If invalidEmail Then
            MessageBox.Show("The Full Google User Account Information (e.g. username@gmail.com) Is Required", "Use Full Google User Account", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.None)
            Exit Sub
        End If

        Dim invalidNumber As Boolean
        ' A rate or cost box may be left blank, but any text in it must be a number.
        invalidNumber = (Not String.IsNullOrEmpty(newResourceSTDRateTextBox.Text) AndAlso Not Double.TryParse(newResourceSTDRateTextBox.Text, Nothing)) Or _
            (Not String.IsNullOrEmpty(newResourceOVTRateTextBox.Text) AndAlso Not Double.TryParse(newResourceOVTRateTextBox.Text, Nothing)) Or _
            (Not String.IsNullOrEmpty(newResourceCostPerUseTextBox.Text) AndAlso Not Double.TryParse(newResourceCostPerUseTextBox.Text, Nothing))
        ' Each check exits before anything is copied, so a rejected entry leaves _newResource
        ' untouched.
        If invalidNumber Then
            MessageBox.Show("Standard Rate, Overtime Rate and Cost Per Use Must Be Numbers.", "Rate Or Cost Is Not A Number", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.None)
            Exit Sub
        End If

        ' From here every field is copied into _newResource before the required-field check, so a
        ' later rejection still leaves these values in it.
        Dim resManager As New ProjectGooManager.ResourceManager
        _newResource.ResourceName = newResourceNameTextBox.Text
        _newResource.ResourceEmail = newResourceEmailTextBox.Text.Trim
        _newResource.ResourcePhone = newResourcePhoneTextBox.Text
        _newResource.ResourceIM = newResourceIMTextBox.Text
        _newResource.ResourceType = newResourceTypeComboBox.Text
        _newResource.ResourceInitials = newResourceInitialsTextBox.Text
        _newResource.ResourceGroup = newResourceGroupComboBox.Text
        Dim stdRateEmpty As Boolean
        stdRateEmpty = String.IsNullOrEmpty(newResourceSTDRateTextBox.Text)
        ' Conversion cannot fail here because the box already passed TryParse; for example "12.5"
        ' becomes 12.5, and a blank box keeps whatever rate the item already had.
        If stdRateEmpty = False Then
            _newResource.ResourceStdRate = Convert.ToDouble(newResourceSTDRateTextBox.Text)
        End If

        Dim ovtRateEmpty As Boolean
        ovtRateEmpty = String.IsNullOrEmpty(newResourceOVTRateTextBox.Text)
        If ovtRateEmpty = False Then
            _newResource.ResourceOvtRate = Convert.ToDouble(newResourceOVTRateTextBox.Text)
        End If

        Dim costPerUseEmpty As Boolean
        costPerUseEmpty = String.IsNullOrEmpty(newResourceCostPerUseTextBox.Text)
        If costPerUseEmpty = False Then
            _newResource.CostUse = Convert.ToDouble(newResourceCostPerUseTextBox.Text)
        End If

        _newResource.BaseCalendar = newResourceBaseCalendarTextBox.Text
        _newResource.ResourceStatus = newResourceStatusComboBox.Text
        Dim requiredFieldsFilled As Boolean
        ' This is True only when name, group and email are all non-empty.
        ' Whitespace-only text counts as filled.
        requiredFieldsFilled = String.IsNullOrEmpty(newResourceNameTextBox.Text) = False And String.IsNullOrEmpty(newResourceGroupComboBox.Text) = False And String.IsNullOrEmpty(newResourceEmailTextBox.Text) = False
        ' Missing fields skip saving entirely and fall through to the error message and border
        ' highlighting below.
        If requiredFieldsFilled Then
            Try
                For Each resource As ProjectGooManager.ResourceItem In _allResources
                    Dim resEmailDuplicate As Boolean
                    resEmailDuplicate = resource.ResourceEmail.Trim = _newResource.ResourceEmail.Trim
                    If resEmailDuplicate Then
                        MessageBox.Show("This Email Address Has Already Been Used In Your Resource Pool. Please Choose Another Email Address.", "Duplicate Emails Not Allowed", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.None)
                        Exit Sub
                    End If

                Next
                ' The item is saved keyed by its trimmed email, which the loop above keeps unique
                ' within the pool.
                resManager.SaveItem(_newResource, _newResource.ResourceEmail)
                Dim checkEmailSettings As Boolean
                ' Notification needs username, password and host to all be non-empty; port and SSL
                ' are passed through without checks.
                checkEmailSettings = String.IsNullOrEmpty(My.Settings.smtpUsername) = False And String.IsNullOrEmpty(My.Settings.smtpPassword) = False And String.IsNullOrEmpty(My.Settings.smtpHost) = False
                If checkEmailSettings = True Then
                    Dim notifyResource As New ProjectGooManager.NotificationManager
                    Dim mail As New ProjectGooManager.MailItem
                    mail.smtpUsername = My.Settings.smtpUsername
                    ' The stored SMTP password is kept encrypted in settings and is decrypted only
                    ' for this mail item.
                    mail.smtpPassword = Helper.DecryptString(My.Settings.smtpPassword)
                    mail.smtpHost = My.Settings.smtpHost
                    mail.smtpPort = My.Settings.smtpPort
                    mail.smtpEnableSSL = My.Settings.smtpUseSSL
                    notifyResource.notifyNewEnterpriseResource(_newResource, mail)
                Else
                    MessageBox.Show("Mail Settings For Notification Are Not Specified. The New Resource Will Not Be Notified Of Their Addition To The Enterprise Resource Pool.", "New Resource Not Notified", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.None)
                End If

                ' The dialog closes only after the save and the notification step both complete
                ' without throwing.
                Me.Close()
            Catch ex As Exception
                ' Any exception from SaveItem or the notification lands here and leaves the dialog
                ' open, though SaveItem may already have run if only notification failed.
                MessageBox.Show("Saving The New Resource Has Failed. Please Select 'Save' Again To Retry." & Environment.NewLine & ex.Message, "New Resource Not Saved", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End Try

        Else
            MessageBox.Show("Resource Name, Resource Group and Resource Email Are Required Fields For New Resource(s).", "Required Field(s) Are Missing", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
            Dim nameEmpty As Boolean
            nameEmpty = String.IsNullOrEmpty(newResourceNameTextBox.Text)
            ' Only one box is outlined: the name box if it is empty, otherwise the email box if
            ' that is empty; the group box is never highlighted.
            If nameEmpty = True Then
                newResourceNameTextBox.BorderBrush = Brushes.DarkRed
            Else
                Dim emailEmpty As Boolean
                emailEmpty = String.IsNullOrEmpty(newResourceEmailTextBox.Text)
                If emailEmpty = True Then
                    newResourceEmailTextBox.BorderBrush = Brushes.DarkRed

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any mouse press on the open popup dismisses it and clears its text, so it does not reappear
    ''' with stale help.
    ''' </summary>
    Private Sub helpPopUpResources_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles helpPopUpResources.PreviewMouseDown
        If helpPopUpResources.IsOpen = True Then
            helpPopUpResources.IsOpen = False
            helpTextBlockResources.Text = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Same dismissal as the mouse handler, attached to Unloaded only when the tutorial popup was
    ''' shown.
    ''' </summary>
    Private Sub closeHelpPopUpResources()
        If helpPopUpResources.IsOpen = True Then
            helpPopUpResources.IsOpen = False
            helpTextBlockResources.Text = Nothing
        End If
    End Sub

End Class
