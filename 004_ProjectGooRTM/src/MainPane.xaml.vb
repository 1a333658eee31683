Imports System.Windows.Threading
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Input
Imports System.Windows.Media


Partial Public Class MainPane


#Region "Class Level Variables And Properties"

    'Properties For Verifying Communication With The Server
    Dim _clientType = "PMBasicClient"
    Dim _clientVersion = "2.0.1"

    'Property For Tracking Username For Use Later
    Dim usernameGoogle As String

    'Properties For Transferring Update Information From SynchManager
    Dim _backgroundProcessRunning As Boolean
    ''' <summary>
    ''' _statusText and _titleText hold the next text for the status bar and title. They are written
    ''' first and then copied to the UI by UpdateStatus and UpdateTitle. Worker threads may write
    ''' them, but only the Dispatcher-invoked copy touches the controls.
    ''' </summary>
    Dim _statusText As String
    Dim _titleText As String
    Private _projectManager As New ProjectGooManager.ProjectManager
    ''' <summary>
    ''' Field initializers run before the body of Sub New, so this controller receives the window
    ''' before InitializeComponent has created its named controls. UpdateMenuController is only
    ''' called after InitializeComponent.
    ''' </summary>
    Private _menuController As New MenuController(Me)

#End Region

#Region "Initialization Procedures"

    ''' <summary>
    ''' Any exception during setup is shown in a message box and swallowed, so the window can still
    ''' open partly initialised. InitializeComponent must run first because the steps below use
    ''' named controls.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        Try
            InitializeComponent()

            'Add Any Handles For The ProjectManager
            AddHandler _projectManager.ProjectPlanClosed, AddressOf ProjectPlanClosed
            AddHandler _projectManager.ProjectPlanChanged, AddressOf ProjectPlanChanged

            'Set Up Initial Menu Options
            _menuController.DetailSetting = "Initial"
            ' The DetailSetting string is set before UpdateMenuController reads it. The values
            ' used in this window are "Initial", "Authenticated" and "ProjectOpened".
            _menuController.UpdateMenuController()

            'If There Is A User In The Database Then Prepopulate The Username Field
            If Not String.IsNullOrEmpty(My.Settings.savedUserName) Then
                'Prepopulate The Username
                Me.googleUsernameTextBox.Text = My.Settings.savedUserName
                'Set Username For Later
                Me.usernameGoogle = Me.googleUsernameTextBox.Text
                'Set The Focus To The Password
                Me.googlePasswordBox.Focus()
            End If

            'Set The Remember Me Box To Checked
            Me.rememberSignInInfoCheckBox.IsChecked = True

            'Set The Authenticate Button To Be The Default
            Me.signInButton.IsDefault = True

            'Background Process Is Not Running
            Me._backgroundProcessRunning = False

        Catch ex As Exception
            'Show A Message To The User
            System.Windows.Forms.MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, "Initializing Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)
        End Try

    End Sub

#End Region

#Region "Methods That Handle Closing And Loading Activities For the MainPane Form"

    'Implement Closing Event Handler For Warning User About Nonresponsive Objects
    Private Sub MainPane_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        'Close Window If No Process Is Running, Else Warn User That Background Threads May Be Running
        Dim choice As Windows.Forms.DialogResult = Windows.Forms.DialogResult.OK
        ' The prompt appears only while the flag is set. Otherwise choice stays OK and the window
        ' closes.
        If Me._backgroundProcessRunning Then
            choice = System.Windows.Forms.MessageBox.Show("Configuration is still in progress. Do you really want to close the application?", "Do you want to quit?", Windows.Forms.MessageBoxButtons.OKCancel)
        End If
        ' Any answer other than OK cancels the close and leaves the window open.
        If choice <> Windows.Forms.DialogResult.OK Then
            e.Cancel = True
        End If

    End Sub

    'Add Load Event Handler Method To Set Window To The Bottom Right Of The Screen
    Private Sub MainPane_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'Set The Form To Appear In The Lower Right Corner
        RepositionScreen()

    End Sub

    'Method To Set The Window To The Bottom Right Hand Corner Of The Screen
    Private Sub RepositionScreen()

        'Create The Necessary Variables
        Dim workingHeight As Double = System.Windows.SystemParameters.WorkArea.Size.Height
        Dim workingWidth As Double = System.Windows.SystemParameters.WorkArea.Size.Width

        'Set The Left And The Top Properties
        Me.Left = workingWidth - (Me.Width + 10)
        ' Example: with a 1920 x 1040 work area and the 520 x 420 size from XAML, Left = 1920 -
        ' 530 = 1390 and Top = 1040 - 420 = 620. This leaves a 10 px gap from the right edge and
        ' sits flush with the bottom. It uses the declared Width and Height, not the rendered
        ' size.
        Me.Top = workingHeight - Me.Height

    End Sub

#End Region

#Region "Methods That Handle Status Functions And Processes"

    ''' <summary>
    ''' This goes through the Dispatcher, so it works whichever thread raises the event. BeginInvoke
    ''' is asynchronous: if the title changes twice before the queued call runs, the later text is
    ''' shown.
    ''' </summary>
    Private Sub ProjectPlanChanged()

        'Set The Title To Show The ProjectGoo Project
        Me._titleText = "ProjectGoo v2.0: " & Me._projectManager.GetActiveProject

        'Call UpdateTitle To Show The Change In ProjectGoo Project
        Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateTitle))

    End Sub

    ''' <summary>
    ''' Like ProjectPlanChanged, this goes through the Dispatcher: the title goes back and the
    ''' menus take the "ProjectClosed" state.
    ''' </summary>
    Private Sub ProjectPlanClosed()

        'Set The Title Back And The Menus To The Closed State
        Me._titleText = "ProjectGoo v2.0"
        Me._menuController.DetailSetting = "ProjectClosed"

        'Call UpdateTitle And UpdateMenuController To Show The Closed Project
        Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateTitle))
        Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf Me._menuController.UpdateMenuController))

    End Sub

#End Region

#Region "Event Handling Methods For Authentication"

    'Implement Event Handling Method When User Clicks Sign In
    Private Sub signInButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles signInButton.Click

        'Turn Cursor Into Loader
        Me.Cursor = Cursors.Wait

        'If There Is Not A Username Or Password Then Warn User
        If Not String.IsNullOrEmpty(Me.googleUsernameTextBox.Text) And Not String.IsNullOrEmpty(Me.googlePasswordBox.Password) Then

            'If No @ Sign Then Warn User To Use Full Username
            If Me.googleUsernameTextBox.Text.Contains("@") = False Then
                ' The wait cursor was set at the top of the handler, so each early exit resets it
                ' before showing a message. Returning here also skips saving the username.
                Me.Cursor = Nothing
                System.Windows.Forms.MessageBox.Show("Please Sign In With Your Full Google User Account Information (e.g. username@gmail.com)", "Use Full Google User Account", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)
                Return
            End If

            'Set The Local Variable
            Me.usernameGoogle = Me.googleUsernameTextBox.Text

            'If Remember Box Is Checked, Then Store Username
            If Me.rememberSignInInfoCheckBox.IsChecked Then
                ' The name is saved before authentication, so a failed sign-in still remembers it.
                ' Leaving the box unchecked does not clear a name saved earlier.
                My.Settings.savedUserName = Me.googleUsernameTextBox.Text
                My.Settings.Save()
            End If

            'Sign In To Google Docs
            Dim theAuthenticator As New ProjectGooManager.AuthManager

            'If Authencation Is Successful ...
            If theAuthenticator.Authenticate(Me.usernameGoogle, Me.googlePasswordBox.Password, _clientType) = True Then

                'Confirm That There Is At Least One Resource Setup With Portfolio Administrator Role
                Dim theResourceManager As New ProjectGooManager.ResourceManager()
                Dim resourceCollection As List(Of ProjectGooManager.ResourceItem)
                Try
                    'Get All The Resources
                    resourceCollection = theResourceManager.GetItems(False)

                    'If There Are No Resources Then Create One With The Role Of Resource Manager To Serve As The Portfolio Administrator
                    If resourceCollection.Count = 0 Then

                        'Create The ProjectGoo Sheets Of A New Portfolio
                        Call New ProjectGooManager.GoogleConfigurationManager().UploadConfigFiles()

                        'Show MessageBox To The User
                        Me.Cursor = Nothing
                        ' An empty resource list means nobody has set up this portfolio yet, so
                        ' the signed-in user is asked to become the Portfolio Administrator.
                        System.Windows.Forms.MessageBox.Show("Please Enter In Your Resource Information Into The New Resource Form. Since You Are The First Resource, You Will Be The Portfolio Administrator. It Is Extremely Critical To Establish Your Portfolio Administrator Account Now.", "Resource Information Required", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)

                        'Make Sure This Resource Gets Set As Portfolio Administrator
                        Dim administratorResource As New ProjectGooManager.ResourceItem()
                        ' These values are preset so the NewResource form opens as an active work
                        ' resource in the Portfolio Administrator group.
                        administratorResource.ResourceStatus = "Active"
                        administratorResource.ResourceType = "Work"
                        administratorResource.ResourceGroup = "Portfolio Administrator"

                        'Show The Pop Up For The Resource
                        Dim newResourcePopUp As New NewResource(administratorResource, New List(Of ProjectGooManager.ResourceItem))
                        ' ShowDialog blocks until the form closes, and the list is fetched again
                        ' afterwards. If the user cancels, the list can still be empty.
                        newResourcePopUp.ShowDialog()

                        'Recheck And Refresh The Resources
                        resourceCollection = theResourceManager.GetItems(False)

                    End If

                Catch ex As Exception

                    'Inform User
                    Me.Cursor = Nothing
                    ' Returning here leaves the sign-in tab visible and the menus at the "Initial"
                    ' setting, even though Authenticate succeeded.
                    System.Windows.Forms.MessageBox.Show("There Was A Problem Getting Resource Information From Your Google Account, Please Try Again. If You Continue To Get This Error, You May Need To Run ProjectGooConfigurator.exe Again.", "Failed To Get Resource Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)
                    Return

                End Try

                'Set The Resource Group For The Relevant Menu Items
                Dim resourceHelpers As New ProjectGooManager.Helpers
                ' This also runs when the list is still empty after the new-resource form was
                ' cancelled.
                resourceHelpers.SetAuthenticatedUserResourceGroup(resourceCollection)

                'Enable Relevant Menu Items
                Me._menuController.DetailSetting = "Authenticated"
                ' This moves the menus from "Initial" to the signed-in state. Sign-out sets
                ' "Initial" again.
                Me._menuController.UpdateMenuController()

                'Set The Status Text To The Username Assuming That Login Has Succeeded
                Me._statusText = usernameGoogle

                'Make The Sign In Tab Not Visible
                Me.signInTabItem.Visibility = Windows.Visibility.Collapsed

                'Update The Status Bar
                Me.UpdateStatus()

                'Stop The Cursor
                Me.Cursor = Nothing

            Else
                'Provide Feedback If Log In Is Not Succesful ...

                'Stop The Cursor
                Me.Cursor = Nothing

                'Show An MsgBox
                System.Windows.Forms.MessageBox.Show("ProjectGoo Is Unable To Login With The Provided Credentials. Please Check Your Username And Password And Try To Authenticate Again.", "Authentication Failed", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)
                Me.googleUsernameTextBox.BorderBrush = Brushes.DarkRed
                Me.googlePasswordBox.BorderBrush = Brushes.DarkRed

            End If

        Else
            'Make Sure The Cursor Is Stopped
            Me.Cursor = Nothing

            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show("Please Enter A Username And A Password To Log Into Your Google Accounts", "Missing Credential", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)

        End If

    End Sub

#End Region

#Region "EventHandlers For Links From The Authentication Tab"

    'Open The Google Sign Up Pages
    Private Sub signUpGoogleLabel_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles signUpGoogleLabel.MouseDoubleClick


        'Create The Start Info Object
        Dim LoadFile As New ProcessStartInfo

        'Set To The Register Page
        Dim signUpCalendarURL As String = My.Settings.googleCalendarSignUpURL
        ' The Sleep below runs on the UI thread, so the window stops responding for the 5 seconds
        ' between opening the two sign-up pages.
        Dim signUpDocsURL As String = My.Settings.googleDocsSignUpURL

        'Set The Format Of The LoadFile
        LoadFile.UseShellExecute = True

        'Assign The Calendar Sign Up URL To Load As A File Path
        LoadFile.FileName = signUpCalendarURL

        'Start The Link
        Process.Start(LoadFile)

        'Pause For A Few Seconds To Let The User Register Before Proceeding
        Threading.Thread.Sleep(5000)

        'Assign The Docs Sign Up URL To Load As A File Path
        LoadFile.FileName = signUpDocsURL

        'Start The Link
        Process.Start(LoadFile)

    End Sub

#End Region

#Region "Event Handling Methods For Client Data Tabs"

    'Implement Refresh Data When Selecting The Tab
    Private Sub portfolioTabItem_RequestBringIntoView(ByVal sender As System.Object, ByVal e As System.Windows.RequestBringIntoViewEventArgs) Handles portfolioTabItem.RequestBringIntoView

        'Set Focus Back Onto The Tabs
        Me.Focus()

        'Check To Verify The Select Isn't Be Propagated By Lower Level Controls
        If e.OriginalSource Is Me.portfolioTabItem Then

            'Create Relevant Window And Pass Required Objects
            Dim theChartController As New ChartController
            ' The OriginalSource check above ignores bring-into-view requests that bubble up from
            ' controls inside the tab. Otherwise every child scroll or focus change would start
            ' another load.
            Dim asyncGetChartThread As Thread

            'Set Up Chart Controller For Use
            theChartController._mainPane = Me
            theChartController._tabSelected = Me.portfolioTabItem
            theChartController._detailSetting = "Open"

            'Check Number Of Resources Loaded And Trigger Information Load If Necessary
            asyncGetChartThread = New Thread(AddressOf theChartController.UpdateChartControllerInMainThread)
            ' A new ChartController and thread start every time the tab itself asks to be brought
            ' into view, so repeated selection can start overlapping loads. A new Thread defaults
            ' to a foreground thread, so it keeps the process alive until it finishes.
            asyncGetChartThread.Start()

        End If

    End Sub

#End Region

#Region "Event Handlers For Menus"

    'Create Eventhandler That Opens The File Explorer
    Private Sub openProjectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openProjectButton.Click

        'Initialize File Dialog Object
        Dim fileFinder As New System.Windows.Forms.OpenFileDialog

        'Set The OpenFileDialogFilter To Only Show MPP Files
        fileFinder.Filter = "Microsoft Project Files|*.mpp"

        'Set The Default Folder
        If Not String.IsNullOrEmpty(My.Settings.savedPortfolioDirectory) Then
            fileFinder.InitialDirectory = My.Settings.savedPortfolioDirectory
            ' The tutorial popup opens before ShowDialog so it is visible while the file dialog is
            ' up. CloseHelpBoxes then closes it whether or not a file was picked.
            If My.Settings.tutorialModeOn = True Then

                'Turn On Help
                Me.helpPopUpMainPane.IsOpen = True

                'Provide Tutorial Message
                Me.helpTextBlockMainPane.Text = "By opening this project plan with ProjectGoo, you have set this project to the active project and when you click in the Defects, Documents, Issues, Risks or Analysis Tabs, you will see the buttons for the Project Level have been enabled. When you click for instance, Project Defects, you will see the defects associated with this project." & Environment.NewLine & Environment.NewLine & "Tip: Portfolio Level Defects, Documents, Issues, Risks and Analysis are always enabled if you have the appropriate permissions. Only Project Level entities are dependent on having the appropriate project plan open."

            End If

            ' The dialog result is ignored. A cancelled dialog leaves FileName empty, which the
            ' check below relies on.
            fileFinder.ShowDialog()

            'Make Sure The Help Messages Go Away After User Selects The External Project
            CloseHelpBoxes()

        Else
            ' This falls back to My Documents when no portfolio directory has been saved.
            fileFinder.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            If My.Settings.tutorialModeOn = True Then

                'Turn On Help
                Me.helpPopUpMainPane.IsOpen = True

                'Provide Tutorial Message
                Me.helpTextBlockMainPane.Text = "By opening this project plan with ProjectGoo, you have set this project to the active project and when you click in the Defects, Documents, Issues, Risks or Analysis Tabs, you will see the buttons for the Project Level have been enabled. When you click for instance, Project Defects, you will see the defects associated with this project." & Environment.NewLine & Environment.NewLine & "Tip: Portfolio Level Defects, Documents, Issues, Risks and Analysis are always enabled if you have the appropriate permissions. Only Project Level entities are dependent on having the appropriate project plan open."

            End If
            fileFinder.ShowDialog()

            'Make Sure The Help Messages Go Away After User Selects The External Project
            CloseHelpBoxes()

        End If

        'Open The Project If One Is Selected Else Do Nothing
        Try
            ' An empty FileName means the dialog was cancelled, so nothing is opened.
            If Not String.IsNullOrEmpty(fileFinder.FileName) Then
                ' If OpenProject throws, the title and menus below are not touched and the
                ' previous state stays shown.
                Me._projectManager.OpenProject(fileFinder.FileName)

                'Update The Title
                Me._titleText = "ProjectGoo v2.0: " & Me._projectManager.GetActiveProject
                ' This is called directly because click handlers already run on the UI thread.
                Me.UpdateTitle()

                'Enable Appropriate Menus
                Me._menuController.DetailSetting = "ProjectOpened"
                Me._menuController.UpdateMenuController()


            End If
        Catch ex As Exception
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show(ex.Message, "Cannot Open Project Plan", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)

        End Try

    End Sub

    'Create Eventhandler That Creates A New Project
    Private Sub newProjectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newProjectButton.Click

        'Open A New Project
        Try
            ' The title, menus and tutorial text change only if NewProject does not throw.
            Me._projectManager.NewProject()

            'Update The Title
            Me._titleText = "ProjectGoo v2.0: " & Me._projectManager.GetActiveProject
            Me.UpdateTitle()

            'Enable Appropriate Menus
            Me._menuController.DetailSetting = "ProjectOpened"
            Me._menuController.UpdateMenuController()

            'Help If Tutorial Is On
            If My.Settings.tutorialModeOn = True Then

                'Turn On Help
                Me.helpPopUpMainPane.IsOpen = True

                'Provide Tutorial Message
                Me.helpTextBlockMainPane.Text = "Help: In order to add this project to the ProjectGoo Portfolio, this project will have to be published by ProjectGoo. Select 'Project Tools' and 'Publish Project' to add this project to the ProjectGoo Portfolio." & Environment.NewLine & Environment.NewLine & "Tip: To close this and other tutorial messages, simply click on the message."

            End If

        Catch ex As Exception
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show(ex.Message, "Cannot Create New Project Plan", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)

        End Try

    End Sub

    'Create EventHandler For Opening Portfolio Resources
    Private Sub resourcesTabItem_RequestBringIntoView(ByVal sender As System.Object, ByVal e As System.Windows.RequestBringIntoViewEventArgs) Handles resourcesTabItem.RequestBringIntoView

        'Set Focus Back Onto The Tabs
        Me.Focus()

        'Check To Verify The Select Isn't Be Propagated By Lower Level Controls
        If e.OriginalSource Is Me.resourcesTabItem Then

            'Create Relevant Window And Pass Required Objects
            Dim theChartController As New ChartController
            ' Same pattern as the portfolio tab: the load runs only for the tab itself and starts
            ' a new foreground thread each time.
            Dim asyncGetChartThread As Thread

            'Set Up Chart Controller For Use
            theChartController._mainPane = Me
            theChartController._tabSelected = Me.resourcesTabItem
            theChartController._detailSetting = "Open"

            'Check Number Of Resources Loaded And Trigger Information Load If Necessary
            asyncGetChartThread = New Thread(AddressOf theChartController.UpdateChartControllerInMainThread)
            asyncGetChartThread.Start()

        End If
    End Sub

    Private Sub openPortfolioResourcesButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openPortfolioResourcesButton.Click

        'Open Portfolio Resources Screen
        Dim newView As New PortfolioResources
        ' Each click opens another non-modal window, so several can be open at once.
        newView.Show()

    End Sub

    'Create Eventhandler For Issues Tab
    Private Sub issuesTabItem_RequestBringIntoView(ByVal sender As System.Object, ByVal e As System.Windows.RequestBringIntoViewEventArgs) Handles issuesTabItem.RequestBringIntoView
        'Set Focus Back Onto The Tabs
        Me.Focus()

        'Check To Verify The Select Isn't Be Propagated By Lower Level Controls
        If e.OriginalSource Is Me.issuesTabItem Then

            'Create Relevant Window And Pass Required Objects
            Dim theChartController As New ChartController
            ' Same pattern as the portfolio tab: the load runs only for the tab itself and starts
            ' a new foreground thread each time.
            Dim asyncGetChartThread As Thread

            'Set Up Chart Controller For Use
            theChartController._mainPane = Me
            theChartController._tabSelected = Me.issuesTabItem
            theChartController._detailSetting = "Open"

            'Check Number Of Resources Loaded And Trigger Information Load If Necessary
            asyncGetChartThread = New Thread(AddressOf theChartController.UpdateChartControllerInMainThread)
            asyncGetChartThread.Start()

        End If

    End Sub

    Private Sub openPortfolioIssuesButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openPortfolioIssuesButton.Click

        'Open Portfolio Issues Screen
        Dim newView As New PortfolioIssues
        newView.Show()

    End Sub

    Private Sub openProjectIssuesButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openProjectIssuesButton.Click

        'Open Project Issues Screen
        Dim newView As New ProjectIssues
        newView.Show()

    End Sub

    Private Sub newClientIssuesButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newClientIssuesButton.Click

        'Create New Local Issue
        Dim theIssue As New ProjectGooManager.IssueItem

        'Find The Resource Logged In
        Dim theAuthenticatedUser As New ProjectGooManager.AuthManager
        Dim theResourceManager As New ProjectGooManager.ResourceManager
        Dim resourceList As List(Of ProjectGooManager.ResourceItem) = theResourceManager.GetItems(True)
        ' The reporter is taken from the resource entry found for the signed-in username in the
        ' list from GetItems(True).
        Dim theResource As ProjectGooManager.ResourceItem = ListSorter.findResourceItemByEmail(theAuthenticatedUser.Username, resourceList)

        'Set reporter To The Name Of The Authenticated User
        theIssue.issueReporter = theResource.ResourceName

        'Create The NewIssue Window And Send Issue Object To Window
        Dim newIssueWindow As New NewIssue(theIssue)
        ' The window is modal, so the handler waits until the issue form is closed.
        newIssueWindow.ShowDialog()

    End Sub

    'Create Eventhandler For Risks Tab
    Private Sub risksTabItem_RequestBringIntoView(ByVal sender As System.Object, ByVal e As System.Windows.RequestBringIntoViewEventArgs) Handles risksTabItem.RequestBringIntoView
        'Set Focus Back Onto The Tabs
        Me.Focus()

        'Check To Verify The Select Isn't Be Propagated By Lower Level Controls
        If e.OriginalSource Is Me.risksTabItem Then

            'Create Relevant Window And Pass Required Objects
            Dim theChartController As New ChartController
            ' Same pattern as the portfolio tab: the load runs only for the tab itself and starts
            ' a new foreground thread each time.
            Dim asyncGetChartThread As Thread

            'Set Up Chart Controller For Use
            theChartController._mainPane = Me
            theChartController._tabSelected = Me.risksTabItem
            theChartController._detailSetting = "Open"

            'Check Number Of Resources Loaded And Trigger Information Load If Necessary
            asyncGetChartThread = New Thread(AddressOf theChartController.UpdateChartControllerInMainThread)
            asyncGetChartThread.Start()

        End If
    End Sub

    Private Sub openPortfolioRisksButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openPortfolioRisksButton.Click

        'Open Portfolio Risks Screen
        Dim newView As New PortfolioRisks
        newView.Show()

    End Sub

    Private Sub openProjectRisksButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openProjectRisksButton.Click

        'Open Project Risks Screen
        Dim newView As New ProjectRisks
        newView.Show()

    End Sub

    Private Sub newClientRisksButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newClientRisksButton.Click

        'Create New Local Risk
        Dim theRisk As New ProjectGooManager.RiskItem

        'Find The Resource Logged In
        Dim theAuthenticatedUser As New ProjectGooManager.AuthManager
        Dim theResourceManager As New ProjectGooManager.ResourceManager
        Dim resourceList As List(Of ProjectGooManager.ResourceItem) = theResourceManager.GetItems(True)
        ' The reporter is looked up as for new issues. The status is preset to "Active" before the
        ' form opens.
        Dim theResource As ProjectGooManager.ResourceItem = ListSorter.findResourceItemByEmail(theAuthenticatedUser.Username, resourceList)

        'Set reporter To The Name Of The Authenticated User
        theRisk.riskReporter = theResource.ResourceName
        theRisk.riskStatus = "Active"

        'Create The NewRisk Window And Send Risk Object To Window
        Dim newRiskWindow As New NewRisk(theRisk)
        newRiskWindow.ShowDialog()

    End Sub

    'Create Eventhandler For Defects Tab
    Private Sub defectsTabItem_RequestBringIntoView(ByVal sender As System.Object, ByVal e As System.Windows.RequestBringIntoViewEventArgs) Handles defectsTabItem.RequestBringIntoView

        'Set Focus Back Onto The Tabs
        Me.Focus()

        'Check To Verify The Select Isn't Be Propagated By Lower Level Controls
        If e.OriginalSource Is Me.defectsTabItem Then

            'Create Relevant Window And Pass Required Objects
            Dim theChartController As New ChartController
            ' Same pattern as the portfolio tab: the load runs only for the tab itself and starts
            ' a new foreground thread each time.
            Dim asyncGetChartThread As Thread

            'Set Up Chart Controller For Use
            theChartController._mainPane = Me
            theChartController._tabSelected = Me.defectsTabItem
            theChartController._detailSetting = "Open"

            'Check Number Of Resources Loaded And Trigger Information Load If Necessary
            asyncGetChartThread = New Thread(AddressOf theChartController.UpdateChartControllerInMainThread)
            asyncGetChartThread.Start()

        End If

    End Sub

    Private Sub openPortfolioDefectsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openPortfolioDefectsButton.Click

        'Open Portfolio Defects Screen
        Dim newView As New PortfolioDefects
        newView.Show()

    End Sub

    Private Sub openProjectDefectsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openProjectDefectsButton.Click

        'Open Project Defects Screen
        Dim newView As New ProjectDefects
        newView.Show()

    End Sub

    Private Sub newClientDefectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newClientDefectButton.Click

        'Create New Local Defect
        Dim theDefect As New ProjectGooManager.DefectItem

        'Find The Resource Logged In
        Dim theAuthenticatedUser As New ProjectGooManager.AuthManager
        Dim theResourceManager As New ProjectGooManager.ResourceManager
        Dim resourceList As List(Of ProjectGooManager.ResourceItem) = theResourceManager.GetItems(True)
        ' The reporter is looked up as for new issues.
        Dim theResource As ProjectGooManager.ResourceItem = ListSorter.findResourceItemByEmail(theAuthenticatedUser.Username, resourceList)

        'Set reporter To The Name Of The Authenticated User
        theDefect.defectReporter = theResource.ResourceName

        'Create The NewDefect Window And Send Defect Object To Window
        Dim newDefectWindow As New NewDefect(theDefect)
        newDefectWindow.ShowDialog()

    End Sub

#End Region

#Region "Methods For Communicating With SynchManager"

    'Method To Pass An Update Of The Done Count
    Private Sub SyncManagerCountUpdate(ByVal _CountUpdate As String)

        'Set the statusText Based On Input
        Me._statusText = _CountUpdate

        'Call The UpdateTitle Method On The AppDispatcher To Allow Update In The Correct Thread
        Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateStatus))

    End Sub

    'Procedure To Handle DoneWithPublish
    Private Sub DoneWithPublish(ByVal _success As Boolean, ByVal _errorTasks As List(Of ProjectGooManager.TaskItem))

        'Background Process Is No Longer Running
        Me._backgroundProcessRunning = False

        'Alert User Of Error With Publish
        If _errorTasks.Count > 0 Then
            ' Invalid tasks are checked before the success flag, so this message wins even when
            ' _success is True. Only the first invalid task is named, and _errorTasks must not be
            ' Nothing.
            Dim msg As String = "Validation Of Project Tasks Has Failed. Please Review Your Project Plan Tasks And Then Select 'Publish Project' Again." & Environment.NewLine & Environment.NewLine & "First Invalid Task Name: " & _errorTasks.Item(0).taskName
            System.Windows.Forms.MessageBox.Show(msg, "Publish Failed Due To Invalid Tasks", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)

        ElseIf _success = False Then
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show("Publishing Project Has Failed. Please Send Your Log File To ProjectGoo Support. Your Log File Is Located In Your 'My Documents' Folder.", "Publish Failed", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)

        Else
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show("Publishing Project Has Succeeded And Project Tasks Are Now Published To Google.", "Publish Successful", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)

        End If

        'Set The Statustext
        Me._statusText = usernameGoogle

        'Update The Statustext
        Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateStatus))

    End Sub

    'Procedure To Handle DoneWithDelete
    Private Sub DoneWithDelete(ByVal _success As Boolean)

        'Background Process Is No Longer Running
        Me._backgroundProcessRunning = False

        'Alert User Of Error With Delete
        If _success = False Then
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show("Deletion Of Project Tasks Has Failed. Please Select 'Delete Project' To Remove Any Remaining Tasks.", "Deletion Failed", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)

        Else
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show("Deletion Of The Project Has Succeeded And All Project Tasks Are Now Deleted From Google.", "Deletion Successful", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)

        End If

        'Set The Statustext
        Me._statusText = usernameGoogle

        'Update The Statustext
        Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateStatus))

    End Sub

    'Procedure To Handle DoneWithUpdate
    Private Sub DoneWithUpdate(ByVal _success As Boolean)

        'Background Process Is No Longer Running
        Me._backgroundProcessRunning = False

        'Alert User Of Error With Update
        If _success = False Then
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show("Updating Project Has Failed. Please Send Your Log File To ProjectGoo Support. Your Log File Is Located In Your 'My Documents' Folder.", "Update Failed", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)

        Else
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show("Updating Project Has Succeeded And All Project Task Updates Are Now Retrieved. Please Click OK And View Any Proposed Schedule Changes", "Update Successful", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)

        End If

        'Set The Statustext
        Me._statusText = usernameGoogle

        'Update The Statustext
        Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateStatus))

        'If Success Is True Then Open The Form To Find Out What Has Changed
        If _success Then
            ' The schedule window is created through the Dispatcher because a WPF window needs the
            ' UI thread. This is queued only after the user dismisses the success box above, since
            ' that box blocks the calling thread.
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf OpenScheduleChangesScreen))
        End If

    End Sub

    'Method To Open The Schedule Changes Screen After Update
    Private Sub OpenScheduleChangesScreen()

        'Open The ScheduleChanges Window
        Dim ScheduleChangesFrm As New ScheduleChanges
        ScheduleChangesFrm.Show()

    End Sub

#End Region

#Region "Methods To Show The Status Of The Server Connection"

    'Method To Set The Status Displayed To The User Of Changes
    Private Sub UpdateTitle()

        'Set The Title Display
        Me.Title = Me._titleText

    End Sub

    'Create a Method To Set The Status Displayed To The User
    Private Sub UpdateStatus()

        'Set The StatusText
        Me.clientStatusBarTextBlock.Text = Me._statusText

    End Sub

#End Region

#Region "Documents Related Functionality"

    Private Sub openPortfolioDocumentsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openPortfolioDocumentsButton.Click

        'Open Portfolio Documents Screen
        Dim newView As New PortfolioDocuments
        newView.Show()

    End Sub

    Private Sub openProjectDocumentsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openProjectDocumentsButton.Click

        'Open Project Documents Screen
        Dim newView As New ProjectDocuments
        newView.Show()

    End Sub

    'Create EventHandler For Documents Tab
    Private Sub documentsTabItem_RequestBringIntoView(ByVal sender As System.Object, ByVal e As System.Windows.RequestBringIntoViewEventArgs) Handles documentsTabItem.RequestBringIntoView
        'Set Focus Back Onto The Tabs
        Me.Focus()

        'Check To Verify The Select Isn't Be Propagated By Lower Level Controls
        If e.OriginalSource Is Me.documentsTabItem Then

            'Create Relevant Window And Pass Required Objects
            Dim theChartController As New ChartController
            ' Same pattern as the portfolio tab: the load runs only for the tab itself and starts
            ' a new foreground thread each time.
            Dim asyncGetChartThread As Thread

            'Set Up Chart Controller For Use
            theChartController._mainPane = Me
            theChartController._tabSelected = Me.documentsTabItem
            theChartController._detailSetting = "Open"

            'Check Number Of Resources Loaded And Trigger Information Load If Necessary
            asyncGetChartThread = New Thread(AddressOf theChartController.UpdateChartControllerInMainThread)
            asyncGetChartThread.Start()

        End If


    End Sub
#End Region

#Region "Handle Events To Menu Options"

    'Create Eventhandler For File Menu - Add A New Project
    Private Sub fileMenuNewProjectMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles fileMenuNewProjectMenuItem.Click
        Try
            Me._projectManager.NewProject()
            'Update The Title
            Me._titleText = "ProjectGoo v2.0: " & Me._projectManager.GetActiveProject
            Me.UpdateTitle()

            'Enable Appropriate Menus
            Me._menuController.DetailSetting = "ProjectOpened"
            Me._menuController.UpdateMenuController()

        Catch ex As Exception
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show(ex.Message, "Cannot Create New Project Plan", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)

        End Try

    End Sub

    'Create Eventhandler For File Menu - Open Project
    Private Sub fileMenuOpenProjectMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles fileMenuOpenProjectMenuItem.Click

        'Initialize File Dialog Object
        Dim fileFinder As New System.Windows.Forms.OpenFileDialog

        'Set The OpenFileDialogFilter To Only Show MPP Files
        fileFinder.Filter = "Microsoft Project Files|*.mpp"

        'Set The Default Folder
        If Not String.IsNullOrEmpty(My.Settings.savedPortfolioDirectory) Then
            fileFinder.InitialDirectory = My.Settings.savedPortfolioDirectory
            fileFinder.ShowDialog()
        Else
            fileFinder.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            fileFinder.ShowDialog()
        End If

        'Open The Project If One Is Selected Else Do Nothing
        Try
            If Not String.IsNullOrEmpty(fileFinder.FileName) Then
                Me._projectManager.OpenProject(fileFinder.FileName)

                'Update The Title
                Me._titleText = "ProjectGoo v2.0: " & Me._projectManager.GetActiveProject
                Me.UpdateTitle()

                'Enable Appropriate Menus
                Me._menuController.DetailSetting = "ProjectOpened"
                Me._menuController.UpdateMenuController()

            End If
        Catch ex As Exception
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show(ex.Message, "Cannot Open Project Plan", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)

        End Try

    End Sub

    'Create Eventhandler For File Menu - Open Project Server Project
    Private Sub fileMenuOpenProjectServerProjectMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles fileMenuOpenProjectServerProjectMenuItem.Click

        'Initialize Dialog Object
        Dim theProjectSelector As New ProjectServerProject

        'Set The Eventhandler For ProjectServerProjectSelected
        AddHandler theProjectSelector.ProjectServerProjectSelected, AddressOf ProjectServerProjectSelected

        'Show The Dialog
        theProjectSelector.ShowDialog()

    End Sub

    'Add EventHandler For When ProjectServerProject Is Selected
    Private Sub ProjectServerProjectSelected(ByVal projectServerProject As String)

        'Open The Project If One Is Selected Else Do Nothing
        Try
            ' The selected Project Server name goes to the same OpenProject call used for file
            ' paths.
            Me._projectManager.OpenProject(projectServerProject)

            'Update The Title
            Me._titleText = "ProjectGoo v2.0: " & Me._projectManager.GetActiveProject
            Me.UpdateTitle()

            'Enable Appropriate Menus
            Me._menuController.DetailSetting = "ProjectOpened"
            Me._menuController.UpdateMenuController()

        Catch ex As Exception
            'Show MessageBox To The User
            System.Windows.Forms.MessageBox.Show("There Was A Problem Opening The Project Server Project Plan." & Environment.NewLine & Environment.NewLine & "Please Make Sure The Following Is True Before ReTrying:" & Environment.NewLine & Environment.NewLine & "  1. Project Professional Is Installed." & Environment.NewLine & "  2. Connection State Is Automatically Detected" & Environment.NewLine & "  3. Project Professional Is Currently Open" & Environment.NewLine & "  4. The Project Name You Entered Is Correct", "Project Server Project Open Failed", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)
        End Try

    End Sub

    'Create Eventhandler For File Menu - Sign Out
    Private Sub fileMenuSignOutMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles fileMenuSignOutMenuItem.Click

        'Sign Out Of Client
        Dim theAuthenticator As New ProjectGooManager.AuthManager
        ' Signing out clears the password but keeps the saved username prefilled below.
        theAuthenticator.SignOut()

        'Update The Menu Based On This Change
        Me._menuController.DetailSetting = "Initial"
        Me._menuController.UpdateMenuController()

        'Select The Sign In Tab
        Me.clientTabControl.SelectedItem = Me.signInTabItem

        'Clear The Password
        Me.googlePasswordBox.Password = ""

        'Set The Client Statusbar To Provide No Information
        Me._statusText = "Not Logged In ..."

        'Update The Status Bar
        Me.UpdateStatus()

        'Show The Sign In Tab
        Me.signInTabItem.Visibility = Windows.Visibility.Visible

        'Initialize The Sign In Information If A Username Is Saved
        If Not String.IsNullOrEmpty(My.Settings.savedUserName) Then
            'Prepopulate The Username
            Me.googleUsernameTextBox.Text = My.Settings.savedUserName
            'Set Username For Later
            Me.usernameGoogle = Me.googleUsernameTextBox.Text
            'Set The Focus To The Password
            Me.googlePasswordBox.Focus()
        End If

    End Sub

    'Create Eventhandler For File Menu - Exit
    Private Sub fileMenuExitMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles fileMenuExitMenuItem.Click

        'Close The App
        Me.Close()

    End Sub

    ''====================================================================================
    'Start Of Settings Menu EventHandlers
    'Create Eventhandler For Application Settings
    Private Sub settingsMenuOptionsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles settingsMenuOptionsMenuItem.Click

        'Open The Form
        Dim UserSettingsForm As New UserSettings
        UserSettingsForm.ShowDialog()

        'If WorkWithProjectServer Is True Then Enable The Project Server Button On The FileMenu Else Disable
        If My.Settings.workWithProjectServer = True Then
            Me.fileMenuOpenProjectServerProjectMenuItem.IsEnabled = True
        Else
            Me.fileMenuOpenProjectServerProjectMenuItem.IsEnabled = False
        End If

    End Sub

    'End Of Settings Menu EventHandlers
    ''====================================================================================

#Region "EventHandlers For Help Menu"

    'Add Event Handling Method For Launching Online Help
    Private Sub helpMenuOnlineHelpMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles helpMenuOnlineHelpMenuItem.Click

        'Create The Start Info Object
        Dim LoadFile As New ProcessStartInfo

        'Set The Format Of The LoadFile
        LoadFile.UseShellExecute = True

        'Set To The Online Help Page
        Dim onlineHelpURL As String = My.Settings.projectGooOnlineHelpURL

        'Assign The Online Help URL To Load As A File Path
        LoadFile.FileName = onlineHelpURL

        'Start The Link
        Process.Start(LoadFile)

    End Sub

    'Add Event Handling Method For Checking For Updates
    Private Sub helpMenuCheckForUpdatesMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles helpMenuCheckForUpdatesMenuItem.Click

        'Create The Start Info Object
        Dim LoadFile As New ProcessStartInfo

        'Set The Format Of The LoadFile
        LoadFile.UseShellExecute = True

        'Set To The Check For Updates Page
        Dim checkForUpdatesURL As String = My.Settings.projectGooCheckForUpdatesURL

        'Assign The Check For Updates URL To Load As A File Path
        LoadFile.FileName = checkForUpdatesURL

        'Start The Link
        Process.Start(LoadFile)

    End Sub

    'Add Event Handling Method For Showing The About Window
    Private Sub helpMenuAboutProjectGooMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles helpMenuAboutProjectGooMenuItem.Click

        'Create The About Window And Show It
        Dim newAboutProjectGooWindow As New AboutProjectGoo
        newAboutProjectGooWindow.ShowDialog()

    End Sub


#End Region

#End Region

    Private Sub openProjectAnalysisButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openProjectAnalysisButton.Click

        'Open Project Analysis Screen
        Dim newView As New ProjectAnalysis
        newView.Show()

    End Sub

    Private Sub openPortfolioAnalysisButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openPortfolioAnalysisButton.Click

        'Open Portfolio Analysis Screen
        Dim newView As New PortfolioAnalysis
        newView.Show()

    End Sub

    Private Sub viewPortfolioButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles viewPortfolioButton.Click

        'Open Portfolio Screen
        Dim newView As New Portfolio

        'Provide Tutorial On First Login With Valid Client
        If My.Settings.tutorialModeOn = True Then

            'Turn On Help
            Me.helpPopUpMainPane.IsOpen = True

            'Provide Tutorial Message
            Me.helpTextBlockMainPane.Text = "Help: The ProjectGoo Portfolio contains information pertaining to your published projects (e.g. Budgeted vs. Actuals). Additionally, you are able to check on the relative health of your project by selecting 'Project Health'." & Environment.NewLine & Environment.NewLine & "Tip: To close this and other tutorial messages, simply click on the message."

        End If

        ' CloseHelpBoxes takes no parameters, yet VB's relaxed delegate conversion lets it handle
        ' Unloaded. The tutorial popup therefore stays open until the Portfolio window unloads or
        ' the user clicks it.
        AddHandler newView.Unloaded, AddressOf CloseHelpBoxes

        'Show New Portfolio Window
        newView.Show()

    End Sub

    'Create Eventhandler For Delete Project
    Private Sub toolMenuDeleteProjectMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles toolMenuDeleteProjectMenuItem.Click

        'Let User Delete Project
        Dim syncManager As New ProjectGooManager.SynchManager
        AddHandler syncManager.DoneWithDelete, AddressOf Me.DoneWithDelete
        AddHandler syncManager.DeleteCountUpdate, AddressOf Me.SyncManagerCountUpdate
        ' The delete runs on its own foreground thread. Progress reaches the status bar through
        ' DeleteCountUpdate and the result through DoneWithDelete.
        Dim deleteProjectThread As New System.Threading.Thread(AddressOf syncManager.DeleteProject)
        Me._backgroundProcessRunning = True
        deleteProjectThread.Start()

    End Sub

    'Create Eventhandler For Update Project
    Private Sub toolMenuUpdateProjectMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles toolMenuUpdateProjectMenuItem.Click

        'Verify Update Options In Project Plan
        Dim syncManager As New ProjectGooManager.SynchManager
        AddHandler syncManager.DoneWithUpdate, AddressOf Me.DoneWithUpdate

        'Use A Separate Thread To Allow UI To Continue
        Me._statusText = "Updating Project Plan..."
        Me.UpdateStatus()
        ' The update has no count handler, so the status text is set here before the thread
        ' starts. DoneWithUpdate later restores the username.
        Dim updateProjectThread As New System.Threading.Thread(AddressOf syncManager.UpdateProject)
        Me._backgroundProcessRunning = True
        updateProjectThread.Start()

    End Sub

    'Create Eventhandler For Publish Project
    Private Sub toolMenuPublishProjectMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles toolMenuPublishProjectMenuItem.Click

        Dim syncManager As New ProjectGooManager.SynchManager
        AddHandler syncManager.DoneWithPublish, AddressOf Me.DoneWithPublish
        ' The publish options are fixed here rather than read from settings: notify, reminders and
        ' email are on and SMS is off.
        AddHandler syncManager.PublishCountUpdate, AddressOf Me.SyncManagerCountUpdate
        syncManager.notify = True
        syncManager.reminders = True
        syncManager.sms = False
        syncManager.email = True
        syncManager.reminderTime = 240
        Dim publishThread As New System.Threading.Thread(AddressOf syncManager.PublishProject)
        ' The publish runs on a foreground thread. Results come back through DoneWithPublish,
        ' which may run off the UI thread.
        Me._backgroundProcessRunning = True
        publishThread.Start()

    End Sub

    Private Sub helpMenuTutorialModeMenuItem_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles helpMenuTutorialModeMenuItem.Click

        ' The toggle is saved at once. The Help menu header is refreshed the next time the menu is
        ' pressed.
        If My.Settings.tutorialModeOn Then
            My.Settings.tutorialModeOn = False
            My.Settings.Save()
        Else
            My.Settings.tutorialModeOn = True
            My.Settings.Save()
        End If

    End Sub

    ''' <summary>
    ''' PreviewMouseDown tunnels, so a press anywhere on the popup closes it before any child sees
    ''' the click.
    ''' </summary>
    Private Sub helpPopUpMainPane_PreviewMouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles helpPopUpMainPane.PreviewMouseDown

        'A Mouse Click Closes The Help Popup
        Me.helpPopUpMainPane.IsOpen = False
        ' The text is cleared so the next popup never shows a stale message.
        Me.helpTextBlockMainPane.Text = Nothing

    End Sub

    Private Sub CloseHelpBoxes()

        'Turn Off Help
        Me.helpPopUpMainPane.IsOpen = False
        Me.helpTextBlockMainPane.Text = Nothing

    End Sub

    Private Sub mainHelpMenuItem_PreviewMouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles mainHelpMenuItem.PreviewMouseDown

        'Set Up Header For Tutorial Mode
        If My.Settings.tutorialModeOn Then
            ' The header is set on PreviewMouseDown, just before the menu opens, so it always
            ' reflects the current setting.
            Me.helpMenuTutorialModeMenuItem.Header = "Tutorial Mode Off"
        Else
            Me.helpMenuTutorialModeMenuItem.Header = "Tutorial Mode On"
        End If


    End Sub

    Private Sub toolMenuViewTaskMenuItem_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles toolMenuViewTaskMenuItem.Click

        Dim newTasksScreen As New Tasks
        ' This window is non-modal, and each click opens another one.
        newTasksScreen.Show()

    End Sub

End Class
