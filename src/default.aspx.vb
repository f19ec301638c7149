' Lists discovery jobs in a Telerik RadGrid and sends the user to add, edit, history and
' permission pages. The grid takes its rows from DiscoveryJob.QueryDiscoveryJobs on NeedDataSource
' and on each timer tick. ItemDataBound packs each row's values into "¿"-joined strings, which
' RadGrid1_ItemCommand and RadMenu1_ItemClick later split and read by position. When the
' PassiveNode session flag is set, the add and layout combo boxes and each row's edit link are
' disabled. Paging choices are stored per screen resolution through GridSetting.
Imports Passwordstate
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Web

Partial Class passwords_discovery_default
    Inherits System.Web.UI.Page

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' The ItemDataBound handler has no Handles clause, so it is attached here during Init,
        ' before any binding can happen.
        AddHandler RadGrid1.ItemDataBound, AddressOf RadGrid1_ItemDataBound
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Runs only on the first request, so later postbacks do not reload the saved grid settings
        ' over the current grid state.
        If Not Page.IsPostBack Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
            litHead.Text = System.Environment.NewLine & Common.ReturnCSSStyling()

            GridSetting.LoadGridSettings("DiscoveryJobs", Session("ScreenResolution"), RadGrid1)

            If Session("PassiveNode") = True Then

                DiscoveryJobsComboBox.Enabled = False
                GridActionsComboBox.Enabled = False

            End If

        End If

    End Sub

    Private Sub DiscoveryJobsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles DiscoveryJobsComboBox.SelectedIndexChanged

        If DiscoveryJobsComboBox.SelectedValue = "Hosts" Then
            Response.Redirect("addhostsjob.aspx")
        ElseIf DiscoveryJobsComboBox.SelectedValue = "WindowsDependency" Then
            Response.Redirect("addresourcejob.aspx")
        ElseIf DiscoveryJobsComboBox.SelectedValue = "AD" Then
            Response.Redirect("addaddiscoveryjob.aspx")
        Else
            ' Any other value is passed on as the JobType query string. For example, a selected
            ' value "X" redirects to addaccountjob.aspx?JobType=X.
            Response.Redirect("addaccountjob.aspx?JobType=" & DiscoveryJobsComboBox.SelectedValue)
        End If

    End Sub

    Protected Sub RadGrid1_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand

        If e.CommandName = "EditDiscoveryJob" Then

            ' The argument is built in ItemDataBound as "DiscoveryJobID¿JobType", so index 0 is
            ' the ID and index 1 is the type. The type names compared here differ from the combo
            ' box values used when adding a job.
            Dim arrCommand() As String = e.CommandArgument.ToString.Split("¿"c)
            Session("JobType") = arrCommand(1)

            If arrCommand(1) = "Hosts" Then
                Response.Redirect("edithostsjob.aspx?DiscoveryJobID=" & arrCommand(0))
            ElseIf arrCommand(1) = "Dependencies" Then
                Response.Redirect("editresourcesjob.aspx?DiscoveryJobID=" & arrCommand(0))
            ElseIf arrCommand(1) = "Active Directory Accounts" Then
                Response.Redirect("editaddiscoveryjob.aspx?DiscoveryJobID=" & arrCommand(0))
            Else
                Response.Redirect("editaccountjob.aspx?DiscoveryJobID=" & arrCommand(0))
            End If

        End If

    End Sub

    Protected Sub GridActionsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged

        Dim selectedAction As String = GridActionsComboBox.SelectedValue

        ' "0" turns paging off. "Save" keeps the current page size and stores it as the value to
        ' save. Any other value must be numeric: "50" turns paging on with PageSize 50 and saves
        ' 50.
        If selectedAction = "0" Then
            RadGrid1.AllowPaging = False
        ElseIf selectedAction = "Save" Then
            selectedAction = RadGrid1.PageSize
        Else
            RadGrid1.AllowPaging = True
            RadGrid1.PageSize = CInt(selectedAction)
        End If


        GridSetting.SaveGridSettings("DiscoveryJobs", Session("ScreenResolution"), RadGrid1, CInt(selectedAction))
        ' Resets to the first page so that a larger page size cannot leave the index past the last
        ' page.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()

        ' Puts the prompt back as the selection, so choosing the same action again still raises
        ' SelectedIndexChanged.
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        Dim javaScript As String = "displayPopupMessage('Grid Settings Successfully Saved.');"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", javaScript, True)

    End Sub

    Protected Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs)

        ' Only data rows carry a data item; the header and pager rows are skipped.
        If e.Item.DataItem IsNot Nothing Then

            Dim job As DataRowView = e.Item.DataItem
            Dim editLink As LinkButton = e.Item.FindControl("EditLink")

            For Each item As MenuItem In CType(e.Item.FindControl("RadMenu1"), RadMenu).Items
                ' Every menu item holds the whole row joined in column order. RadMenu1_ItemClick
                ' reads indices 0, 1, 2, 4 and 5, so changing the query's column order shifts
                ' those meanings.
                item.Value = String.Join("¿", job.Row.ItemArray)
            Next

            editLink.CommandArgument = job("DiscoveryJobID") & "¿" & job("JobType")

            If Session("PassiveNode") = True Then
                DisableLinkButton(editLink)
            End If

        End If

    End Sub

    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)

        ' Index 5 decides the history job type. Any value containing "account", in any case, maps
        ' to "Accounts", and everything else maps to "Dependencies".
        Dim value() As String = e.Item.Value.Split("¿"c)
        Dim jobType As String = "", viewDiscoveryJobHistoryURL As String, adminPermissionsURL As String

        If value(5).ToLower.Contains("account") Then
            jobType = "Accounts"
        Else
            jobType = "Dependencies"
        End If

        Select Case e.Item.Text

            Case "Run Discovery Job Now"
                ' The actions that change data rebind the grid afterwards so the list shows the
                ' new state; the view actions redirect instead.
                DiscoveryJob.RunDiscoveryJobNow(value(0), value(4))
                RadGrid1.Rebind()

            Case "Toggle Status - Enabled or Disabled"
                DiscoveryJob.ToggleDiscoveryJob(value(0), value(1), value(2))
                RadGrid1.Rebind()

            Case "View Permissions"
                adminPermissionsURL = "permissions.aspx?DiscoveryJobID=" & value(0) & "&JobName=" & HttpContext.Current.Server.UrlEncode(value(1))
                Response.Redirect(adminPermissionsURL)

            Case "View Discovery Job History"
                viewDiscoveryJobHistoryURL = "viewhistory.aspx?DiscoveryJobID=" & value(0) & "&JobName=" & HttpContext.Current.Server.UrlEncode(value(1)) & "&JobType=" & HttpContext.Current.Server.UrlEncode(jobType)
                Response.Redirect(viewDiscoveryJobHistoryURL)

            Case "Delete"
                DiscoveryJob.DeleteDiscoveryJob(value(0), value(1))
                RadGrid1.Rebind()

        End Select

    End Sub

    Public Shared Sub DisableLinkButton(ByVal linkButton As LinkButton)

        ' Removing the href and the client click means the link neither navigates nor posts back.
        ' The gray style and CSS class only change its look.
        linkButton.Attributes.Remove("href")
        linkButton.Attributes.CssStyle(HtmlTextWriterStyle.Cursor) = "default"
        linkButton.Attributes.CssStyle(HtmlTextWriterStyle.Color) = "gray"
        linkButton.CssClass = "stLink_Disabled"

        If linkButton.Enabled = True Then
            linkButton.Enabled = False
        End If

        If linkButton.OnClientClick IsNot Nothing Then
            linkButton.OnClientClick = Nothing
        End If

    End Sub

    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        ' Raised whenever the grid needs rows, including after each Rebind call on this page.
        RadGrid1.DataSource = DiscoveryJob.QueryDiscoveryJobs("")
    End Sub

    Protected Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Each timer tick reloads the job list, so status changes appear without a full page
        ' refresh.
        RadGrid1.DataSource = DiscoveryJob.QueryDiscoveryJobs("")
        RadGrid1.Rebind()
    End Sub

End Class
