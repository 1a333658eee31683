' Switches the MainPane's tabs, menus and buttons between UI states. Callers first assign
' DetailSetting, which is one of "Initial", "Authenticated", "ProjectClosed" or "ProjectOpened",
' and then call UpdateMenuController to apply it. Each state sets only its own group of controls
' and leaves all other controls as the previous update left them. If DetailSetting holds any other
' value, or was never set, the call changes nothing.
Imports System.Windows.Controls
Imports ProjectGooManager
Public Class MenuController

    ''' <summary>
    ''' The pane whose controls are toggled. It is assigned only by the constructor and must not be
    ''' Nothing before UpdateMenuController runs.
    ''' </summary>
    Private _mainPane As MainPane
    Private _tabSelected As TabItem
    Private _detailSetting As String

    ''' <summary>
    ''' Write-only and read back only by UpdateMenuController, so a value takes effect only when
    ''' that method is called next.
    ''' </summary>
    Public WriteOnly Property DetailSetting() As String
        Set(ByVal value As String)
            _detailSetting = value
        End Set
    End Property

    Public Sub New(ByVal mainPane As MainPane)
        _mainPane = mainPane
    End Sub

    Public Sub UpdateMenuController()
        ' A new AuthManager is created on each call, but only the Authenticated branch reads it,
        ' to get ResourceGroup.
        Dim authMan As New AuthManager
        ' Exact string match on the state name. An unlisted name falls through with no Case Else,
        ' so no control changes.
        Select Case _detailSetting
            ' Before sign-in, every tab and the client menu are locked and only the sign-in fields
            ' and button are usable. The project buttons are not touched here.
            Case "Initial"
                _mainPane.defectsTabItem.IsEnabled = False
                _mainPane.issuesTabItem.IsEnabled = False
                _mainPane.risksTabItem.IsEnabled = False
                _mainPane.resourcesTabItem.IsEnabled = False
                _mainPane.analysisTabItem.IsEnabled = False
                _mainPane.portfolioTabItem.IsEnabled = False
                _mainPane.documentsTabItem.IsEnabled = False
                _mainPane.clientMenu.IsEnabled = False

                _mainPane.googlePasswordBox.IsEnabled = True
                _mainPane.googleUsernameTextBox.IsEnabled = True
                _mainPane.signInButton.IsEnabled = True
                _mainPane.rememberSignInInfoCheckBox.IsEnabled = True
            ' This branch reverses the Initial state. It also puts the project controls into the
            ' same no-project-open layout that ProjectClosed uses.
            Case "Authenticated"
                _mainPane.defectsTabItem.IsEnabled = True
                _mainPane.issuesTabItem.IsEnabled = True
                _mainPane.risksTabItem.IsEnabled = True
                _mainPane.resourcesTabItem.IsEnabled = True
                _mainPane.analysisTabItem.IsEnabled = True
                _mainPane.portfolioTabItem.IsEnabled = True
                _mainPane.documentsTabItem.IsEnabled = True
                _mainPane.clientMenu.IsEnabled = True

                _mainPane.googlePasswordBox.IsEnabled = False
                _mainPane.googleUsernameTextBox.IsEnabled = False
                _mainPane.signInButton.IsEnabled = False
                _mainPane.rememberSignInInfoCheckBox.IsEnabled = False

                _mainPane.openProjectButton.IsEnabled = True
                _mainPane.newProjectButton.IsEnabled = True
                _mainPane.fileMenuOpenProjectMenuItem.IsEnabled = True
                _mainPane.fileMenuNewProjectMenuItem.IsEnabled = True

                ' The server-project menu item is enabled only when this setting equals "True";
                ' any other value disables it.
                If (My.Settings.workWithProjectServer = "True") Then
                    _mainPane.fileMenuOpenProjectServerProjectMenuItem.IsEnabled = True
                Else
                    _mainPane.fileMenuOpenProjectServerProjectMenuItem.IsEnabled = False
                End If

                ' Publish, update and delete stay disabled until a ProjectOpened update enables
                ' them.
                _mainPane.toolMenuPublishProjectMenuItem.IsEnabled = False
                _mainPane.toolMenuUpdateProjectMenuItem.IsEnabled = False
                _mainPane.toolMenuDeleteProjectMenuItem.IsEnabled = False

                _mainPane.openProjectDefectsButton.IsEnabled = False
                _mainPane.openProjectRisksButton.IsEnabled = False
                _mainPane.openProjectIssuesButton.IsEnabled = False
                _mainPane.openProjectDocumentsButton.IsEnabled = False
                _mainPane.openProjectAnalysisButton.IsEnabled = False
                _mainPane.openProjectDocumentsButton.IsEnabled = False

                ' The new-client buttons follow the signed-in user's group: enabled for a
                ' "Portfolio Administrator", disabled for every other group.
                Dim isAdministrator As Boolean = authMan.ResourceGroup = "Portfolio Administrator"
                _mainPane.newClientDefectButton.IsEnabled = isAdministrator
                _mainPane.newClientRisksButton.IsEnabled = isAdministrator
                _mainPane.newClientIssuesButton.IsEnabled = isAdministrator

                ' Moves the client tab control to the portfolio tab, scrolls it into view and
                ' restores the arrow cursor.
                _mainPane.clientTabControl.SelectedItem = _mainPane.portfolioTabItem
                _mainPane.portfolioTabItem.BringIntoView()
                _mainPane.Cursor = System.Windows.Input.Cursors.Arrow
            ' Only the project controls change here. The tabs, sign-in fields and new-client
            ' buttons keep whatever state Authenticated gave them.
            Case "ProjectClosed"
                _mainPane.openProjectButton.IsEnabled = True
                _mainPane.newProjectButton.IsEnabled = True
                _mainPane.fileMenuOpenProjectMenuItem.IsEnabled = True
                _mainPane.fileMenuNewProjectMenuItem.IsEnabled = True
                If (My.Settings.workWithProjectServer = "True") Then
                    _mainPane.fileMenuOpenProjectServerProjectMenuItem.IsEnabled = True
                Else
                    _mainPane.fileMenuOpenProjectServerProjectMenuItem.IsEnabled = False
                End If
                _mainPane.toolMenuPublishProjectMenuItem.IsEnabled = False
                _mainPane.toolMenuUpdateProjectMenuItem.IsEnabled = False
                _mainPane.toolMenuDeleteProjectMenuItem.IsEnabled = False

                _mainPane.openProjectDefectsButton.IsEnabled = False
                _mainPane.openProjectRisksButton.IsEnabled = False
                _mainPane.openProjectIssuesButton.IsEnabled = False
                _mainPane.openProjectDocumentsButton.IsEnabled = False
                _mainPane.openProjectAnalysisButton.IsEnabled = False
                _mainPane.openProjectDocumentsButton.IsEnabled = False
            ' The mirror image of ProjectClosed. Opening and creating projects are blocked, and
            ' the server-project item is disabled whatever the setting says. Publish, update,
            ' delete and the per-project buttons are enabled.
            Case "ProjectOpened"
                _mainPane.openProjectButton.IsEnabled = False
                _mainPane.newProjectButton.IsEnabled = False
                _mainPane.fileMenuOpenProjectMenuItem.IsEnabled = False
                _mainPane.fileMenuNewProjectMenuItem.IsEnabled = False
                _mainPane.fileMenuOpenProjectServerProjectMenuItem.IsEnabled = False

                _mainPane.toolMenuPublishProjectMenuItem.IsEnabled = True
                _mainPane.toolMenuUpdateProjectMenuItem.IsEnabled = True
                _mainPane.toolMenuDeleteProjectMenuItem.IsEnabled = True

                _mainPane.openProjectDefectsButton.IsEnabled = True
                _mainPane.openProjectRisksButton.IsEnabled = True
                _mainPane.openProjectIssuesButton.IsEnabled = True
                _mainPane.openProjectDocumentsButton.IsEnabled = True
                _mainPane.openProjectAnalysisButton.IsEnabled = True
                _mainPane.openProjectDocumentsButton.IsEnabled = True
        End Select

    End Sub
End Class
