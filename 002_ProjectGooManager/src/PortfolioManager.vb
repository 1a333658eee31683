' Reads, adds, updates and deletes project portfolio rows kept in a Google spreadsheet worksheet,
' mapping each row's named columns to and from PortfolioItem fields. Each method builds a fresh
' GoogleFeedManager and follows the same chain: the spreadsheet feed, then the worksheet feed for
' the file named by the PortfolioSpreadSheetFile setting, then the list feed for the
' PortfolioWorksheetList setting narrowed by a project value. A cell is found by passing a probe
' built by Helpers.CreateListEntry, with the column name and an empty value, to Elements.IndexOf.
' Only GetItems keeps a shared cache, and saving or deleting does not refresh it. Every failure is
' logged with the method name and then rethrown.
Imports System.Configuration
Imports System.Reflection
Imports Google.GData.Spreadsheets

Public Class PortfolioManager


    ''' <summary>
    ''' Shared by all instances. It holds the list from the most recent uncached GetItems call,
    ''' whatever project filter that call used. A cached read can therefore return rows filtered for
    ''' another project, or rows that SaveItem or DeleteItem have changed since.
    ''' </summary>
    Private Shared cachedItems As List(Of PortfolioItem)

    ''' <summary>
    ''' When useCache is True and a cache exists, returns the cached list object itself. Otherwise
    ''' it reads every row the list feed returns for the project name and replaces the cache with
    ''' the new list.
    ''' </summary>
    Public Function GetItems(ByVal _projectName As String, ByVal useCache As Boolean) As List(Of PortfolioItem)

        ' With useCache False, or no cache yet, the spreadsheet is read again even if an earlier
        ' list is held.
        If (useCache And Not cachedItems Is Nothing) Then Return cachedItems

        Dim portfolioItems As New List(Of PortfolioItem)

        Try
            Dim gsm As New GoogleFeedManager()

            Dim feed As SpreadsheetFeed = gsm.GetSpreadsheetFeed()
            Dim worksheetFeed As WorksheetFeed = gsm.GetWorksheetFeed(feed, ConfigurationManager.AppSettings("PortfolioSpreadSheetFile"))
            ' A null project name is passed on as an empty string, which becomes the list feed's
            ' filter value.
            Dim listFeed As ListFeed = gsm.GetListFeed(worksheetFeed, ConfigurationManager.AppSettings("PortfolioWorksheetList"), CStr(IIf(String.IsNullOrEmpty(_projectName), "", _projectName)))

            For Each row As ListEntry In listFeed.Entries
                Dim portfolioItem As New PortfolioItem
                ' Each IndexOf lookup must find its column in the row. A row that lacks one makes
                ' the indexer throw, so the whole read ends in the Catch below.
                portfolioItem.Timestamp = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("timestamp", ""))).Value
                portfolioItem.ProjectID = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("projectid", ""))).Value
                portfolioItem.ProjName = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value
                portfolioItem.ProjectStartDate = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("projectstartdate", ""))).Value
                portfolioItem.ProjectFinishDate = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("projectfinishdate", ""))).Value
                portfolioItem.ActualProjectStartDate = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("actualprojectstartdate", ""))).Value
                portfolioItem.ActualProjectFinishDate = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("actualprojectfinishdate", ""))).Value
                portfolioItem.Cost = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("cost", ""))).Value
                portfolioItem.ActualCost = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("actualcost", ""))).Value
                portfolioItem.ProjectPercentComplete = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("projectpercentcomplete", ""))).Value
                portfolioItem.ProjectManager = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("projectmanager", ""))).Value
                portfolioItems.Add(portfolioItem)
            Next

        Catch ex As Exception
            LogManager.LogIt(MethodInfo.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        ' This line is reached only when every row was read, so a failed read leaves the previous
        ' cache in place and a partial list is never cached.
        cachedItems = portfolioItems

        Return portfolioItems
    End Function
    Public Sub SaveItem(ByVal _portfolioItem As PortfolioItem)

        Try
            Dim gsm As New GoogleFeedManager()


            Dim feed As SpreadsheetFeed = gsm.GetSpreadsheetFeed()
            Dim worksheetFeed As WorksheetFeed = gsm.GetWorksheetFeed(feed, ConfigurationManager.AppSettings("PortfolioSpreadSheetFile"))
            ' The feed is narrowed by ProjectID, but the loop below still compares the projectid
            ' cell exactly. Only a row whose cell equals ProjectID.ToString counts as the existing
            ' record, and the first such row is the one used.
            Dim listFeed As ListFeed = gsm.GetListFeed(worksheetFeed, ConfigurationManager.AppSettings("PortfolioWorksheetList"), _portfolioItem.ProjectID)

            Dim listEntry As ListEntry = Nothing

            For Each row As ListEntry In listFeed.Entries
                If _portfolioItem.ProjectID.ToString = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("projectid", ""))).Value Then
                    listEntry = row
                    Exit For
                End If
            Next

            ' When no row matches, a new row with all eleven columns is inserted, including
            ' timestamp and projectid.
            If listEntry Is Nothing Then
                Dim portfolioItemRow As New ListEntry

                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("timestamp", _portfolioItem.Timestamp))
                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("projectid", _portfolioItem.ProjectID))
                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("projectname", _portfolioItem.ProjName))
                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("projectstartdate", _portfolioItem.ProjectStartDate))
                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("projectfinishdate", _portfolioItem.ProjectFinishDate))
                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("actualprojectstartdate", _portfolioItem.ActualProjectStartDate))
                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("actualprojectfinishdate", _portfolioItem.ActualProjectFinishDate))
                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("cost", _portfolioItem.Cost))
                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("actualcost", _portfolioItem.ActualCost))
                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("projectpercentcomplete", _portfolioItem.ProjectPercentComplete))
                portfolioItemRow.Elements.Add(Helpers.CreateListEntry("projectmanager", _portfolioItem.ProjectManager))

                listFeed.Insert(portfolioItemRow)
            Else
                ' When a row matches, nine columns are overwritten and sent back with Update.
                ' Timestamp and projectid keep their stored values.
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value = _portfolioItem.ProjName
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("projectstartdate", ""))).Value = _portfolioItem.ProjectStartDate
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("projectfinishdate", ""))).Value = _portfolioItem.ProjectFinishDate
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("actualprojectstartdate", ""))).Value = _portfolioItem.ActualProjectStartDate
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("actualprojectfinishdate", ""))).Value = _portfolioItem.ActualProjectFinishDate
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("cost", ""))).Value = _portfolioItem.Cost
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("actualcost", ""))).Value = _portfolioItem.ActualCost
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("projectpercentcomplete", ""))).Value = _portfolioItem.ProjectPercentComplete
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("projectmanager", ""))).Value = _portfolioItem.ProjectManager
                listEntry.Update()

            End If

        Catch ex As Exception
            LogManager.LogIt(MethodInfo.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Uses the same exact projectid match as SaveItem and deletes only the first matching row.
    ''' When no row matches, nothing is changed and no error is raised.
    ''' </summary>
    Public Sub DeleteItem(ByVal _portfolioItem As PortfolioItem)
        Try
            Dim gsm As New GoogleFeedManager()


            Dim feed As SpreadsheetFeed = gsm.GetSpreadsheetFeed()
            Dim worksheetFeed As WorksheetFeed = gsm.GetWorksheetFeed(feed, ConfigurationManager.AppSettings("PortfolioSpreadSheetFile"))
            Dim listFeed As ListFeed = gsm.GetListFeed(worksheetFeed, ConfigurationManager.AppSettings("PortfolioWorksheetList"), _portfolioItem.ProjectID)

            Dim listEntry As ListEntry = Nothing

            For Each row As ListEntry In listFeed.Entries
                If _portfolioItem.ProjectID.ToString = row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("projectid", ""))).Value Then
                    listEntry = row
                    Exit For
                End If
            Next

            If Not listEntry Is Nothing Then
                listEntry.Delete()
            End If

        Catch ex As Exception
            LogManager.LogIt(MethodInfo.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

    End Sub




End Class
