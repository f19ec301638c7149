Namespace Passwordstate

    ''' <summary>
    ''' QuerySessionStatus uses HttpContext.Current, so it only works while a request is being
    ''' served. A missing session value counts as empty here: a visitor with no UserID in the
    ''' session is redirected. Response.Redirect ends the response, so the caller's remaining page
    ''' code never runs. For example, pagePath "/default.aspx" is encoded to "%2fdefault.aspx",
    ''' giving "logon.aspx?ReturnUrl=%2fdefault.aspx".
    ''' </summary>
    Public Class Common

        ' Sends a visitor who has not signed in to the sign-in page, which returns to pagePath.
        Public Shared Sub QuerySessionStatus(ByVal pagePath As String)
            Dim context As HttpContext = HttpContext.Current
            If String.IsNullOrEmpty(context.Session("UserID")) Then
                context.Response.Redirect("logon.aspx?ReturnUrl=" & context.Server.UrlEncode(pagePath))
            End If
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            ' The stLink_Disabled class shows a link as gray, undecorated text, the look used for
            ' links that cannot be used.
            Return "<style type=""text/css"">.stLink_Disabled { color: gray; text-decoration: none; }</style>"
        End Function

        ' The store is one XML file, App_Data/Discovery.xml, read and written whole.
        Friend Shared Function OpenStore() As DataSet

            ' All four tables and their columns are declared before the file is read. A missing
            ' file still yields the empty tables, and every column is a String column.
            Dim store As New DataSet("Discovery")

            ' Each string is a table name followed by its column names, split on single spaces, so
            ' no name may contain a space. The column order set here is the order that every
            ' Rows.Add call in this file fills.
            For Each table As String In {"DiscoveryJobs DiscoveryJobID JobName Status Schedule SiteID JobType", "DiscoveryJobQueue DiscoveryJobID SiteID Queued", "Auditing AuditDate Description", "GridSettings GridName ScreenResolution PageSize"}
                Dim names() As String = table.Split(" "c)
                store.Tables.Add(names(0)).Columns.AddRange(names.Skip(1).Select(Function(name) New DataColumn(name)).ToArray())
            Next

            ' With no file yet, the store starts empty; the first SaveStore creates the file.
            If File.Exists(StorePath) Then store.ReadXml(StorePath)
            Return store

        End Function

        Friend Shared Sub SaveStore(ByVal store As DataSet)
            ' CreateDirectory does nothing if App_Data already exists and creates it otherwise.
            Directory.CreateDirectory(Path.GetDirectoryName(StorePath))
            ' WriteXml rewrites the whole file with only current rows, so rows marked Deleted
            ' before the save disappear from it.
            store.WriteXml(StorePath)
        End Sub

        Private Shared Function StorePath() As String
            Return HttpContext.Current.Server.MapPath("~/App_Data/Discovery.xml")
        End Function

    End Class

    Public Class GridSetting

        ' A stored page size of 0 turns paging off.
        Public Shared Sub LoadGridSettings(ByVal gridName As String, ByVal screenResolution As String, ByVal grid As RadGrid)

            For Each row As DataRow In Common.OpenStore().Tables("GridSettings").Rows
                ' Appending "" turns a Nothing resolution into an empty string, the same value
                ' SaveGridSettings stores. If several rows match, the last one wins.
                If row("GridName") = gridName AndAlso row("ScreenResolution") = screenResolution & "" Then
                    ' PageSize is held as a string and compared numerically. A stored "25" turns
                    ' paging on with 25 rows per page. A stored "0" turns paging off and leaves
                    ' the grid's PageSize unchanged.
                    grid.AllowPaging = row("PageSize") <> 0
                    If grid.AllowPaging Then grid.PageSize = row("PageSize")
                End If
            Next

        End Sub

        Public Shared Sub SaveGridSettings(ByVal gridName As String, ByVal screenResolution As String, ByVal grid As RadGrid, ByVal pageSize As Integer)

            Dim store As DataSet = Common.OpenStore()

            ' Select() gives a separate array, so deleting rows during the loop does not disturb
            ' the iteration. Deleting the old match before adding keeps at most one row per grid
            ' name and resolution.
            For Each row As DataRow In store.Tables("GridSettings").Select()
                If row("GridName") = gridName AndAlso row("ScreenResolution") = screenResolution & "" Then row.Delete()
            Next

            store.Tables("GridSettings").Rows.Add(gridName, screenResolution & "", pageSize)
            Common.SaveStore(store)

        End Sub

    End Class

    Public Class DiscoveryJob

        Public Shared Function QueryDiscoveryJobs(ByVal searchText As String) As DataTable

            Dim jobs As DataTable = Common.OpenStore().Tables("DiscoveryJobs")

            For Each row As DataRow In jobs.Select()
                ' Contains is case-sensitive, so "job" matches no row. An empty searchText keeps
                ' every job. "Job 1" keeps both "Job 1" and "Job 12".
                If Not row("JobName").ToString.Contains(searchText) Then row.Delete()
            Next

            ' AcceptChanges drops the rows marked Deleted, so the returned table holds only the
            ' matches.
            jobs.AcceptChanges()
            Return jobs

        End Function

        ' Queues the job to run now at its site; the discovery engine takes it from the queue.
        Public Shared Sub RunDiscoveryJobNow(ByVal discoveryJobID As String, ByVal siteID As String)
            Dim store As DataSet = Common.OpenStore()
            ' Values follow the column order DiscoveryJobID, SiteID, Queued. Queued uses the
            ' sortable "s" format of local time.
            store.Tables("DiscoveryJobQueue").Rows.Add(discoveryJobID, siteID, Now.ToString("s"))
            Common.SaveStore(store)
        End Sub

        Public Shared Sub ToggleDiscoveryJob(ByVal discoveryJobID As String, ByVal jobName As String, ByVal status As String)

            Dim store As DataSet = Common.OpenStore()
            ' The new status is the opposite of the status the caller passes in, not of the stored
            ' one. "Enabled" gives "Disabled", and any other value, including empty, gives
            ' "Enabled".
            Dim newStatus As String = If(status = "Enabled", "Disabled", "Enabled")

            For Each row As DataRow In store.Tables("DiscoveryJobs").Rows
                If row("DiscoveryJobID") = discoveryJobID Then row("Status") = newStatus
            Next

            ' The audit row is added even when no job has that ID.
            store.Tables("Auditing").Rows.Add(Now.ToString("s"), "Discovery Job '" & jobName & "' was " & newStatus & ".")
            Common.SaveStore(store)

        End Sub

        Public Shared Sub DeleteDiscoveryJob(ByVal discoveryJobID As String, ByVal jobName As String)

            Dim store As DataSet = Common.OpenStore()

            For Each row As DataRow In store.Tables("DiscoveryJobs").Select()
                If row("DiscoveryJobID") = discoveryJobID Then row.Delete()
            Next

            ' As with toggling, the audit entry is written whether or not a row was deleted.
            store.Tables("Auditing").Rows.Add(Now.ToString("s"), "Discovery Job '" & jobName & "' was deleted.")
            Common.SaveStore(store)

        End Sub

    End Class

End Namespace
