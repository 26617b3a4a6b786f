Imports System.Collections.Generic
Imports System.Linq
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports System.Globalization
Imports Telerik.Web.UI
Imports System.Data
Imports Passwordstate

Partial Class passwords_Shared_viewpasswordpermissions
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, but all setup happens only on the first load; later postback handlers
    ''' rely on the session values stored here (PasswordList, Title), which they pass on to the
    ''' Password and PasswordList calls.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()
            GridSetting.LoadGridSettings("PasswordPermissions", Session("ScreenResolution"), RadGrid1)

            ' The flag is compared as the string "True". When the page was reached from
            ' administration, the list name is fetched without the permission check, and the
            ' permission gates below are bypassed too.
            If Session("NavigatedFromAdministration") = "True" Then
                Session("PasswordList") = PasswordList.ReturnPasswordListNameWithoutPermissionCheck(Session("PasswordListID"))
            Else
                Session("PasswordList") = PasswordList.ReturnPasswordListName(Session("PasswordListID"))
            End If

            ' The title is cached in session because RemovePasswordAccess, ModifyPasswordAccess
            ' and the delta report all take it on later postbacks.
            Session("Title") = Password.ReturnPasswordTitle(Session("PasswordID"))

            ' Under forms-based authentication the AD_UI1 control is hidden.
            If HttpContext.Current.Session("FormsBasedAuthentication") = True Then
                AD_UI1.Visible = False
            End If

            ' Granting is allowed only with list permission "A" or when navigated from
            ' administration. Clearing OnClientClick stops the client-side script from firing on
            ' the disabled link. ItemDataBound applies the same rule to each row's menu.
            If Session("PasswordListPermissions") <> "A" And Session("NavigatedFromAdministration") <> "True" Then
                GrantPermissionsButton.Enabled = False
                GrantPermissionsButton.OnClientClick = Nothing
                GrantPermissionsButton.CssClass = "stLink_Disabled"
                GrantPermissionsButton.ToolTip = "You do not have the required permissions to access this feature"
            End If

            ' A passive node disables granting and the grid layout combo whatever the user's
            ' permissions are, so these checks run after the permission check and can only disable
            ' more.
            If Session("PassiveNode") = True Then
                GrantPermissionsButton.Enabled = False
                GrantPermissionsButton.OnClientClick = Nothing
                GrantPermissionsButton.CssClass = "stLink_Disabled"
                GridActionsComboBox.Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles each row's context menu. The item value is the separator-joined string built in
    ''' ItemDataBound, so index 0 is PasswordACLID, 1 SecurityGroupID, 2 UserID, 3 account type, 4
    ''' group name, 5 AccessExpiresAt, 6 AccessExpiresOnPasswordChange, 7
    ''' ResetPasswordAccessExpires.
    ''' </summary>
    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)
        Dim commandArgs() As String = e.Item.Value.Split("¿"c)
        Dim strCustomScript As String
        Dim strPermissions As String = ""
        Dim dt As New DataTable

        ' Dispatch is on the displayed text, so these strings must match the texts that
        ' ItemDataBound looks up exactly.
        Select Case e.Item.Text

            ' The two "Change Access" cases only pick the new permission letter; the change itself
            ' happens in the If block after this Select.
            Case "Change Access to 'View'"
                strPermissions = "V"

            Case "Change Access to 'Modify'"
                strPermissions = "M"

            ' The group ID goes to the popup through session, while the group name (URL-encoded)
            ' and account type go on the query string.
            Case "View Local Security Group Membership"

                Session("SecurityGroupID") = commandArgs(1)

                Dim strUrl = "/passwords/shared/viewsecuritygroupmembership.aspx?SecurityGroupName=" & Server.UrlEncode(commandArgs(4)) & "&MemberType=" & commandArgs(3)
                Dim windowProperties = "top.openMyRadWindow('" & strUrl & "', 450, 550);"

                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "OpenWindow", windowProperties, True)

                RadGrid1.Rebind()

            ' The edit window opens with no query string, so every row field it needs is handed
            ' over through these session keys before the script is registered.
            Case "Modify Expiry Time"
                Session("PasswordACLID") = commandArgs(0)
                Session("SecurityGroupID") = commandArgs(1)
                Session("ForUserID") = commandArgs(2)
                Session("MemberType") = commandArgs(3)
                Session("SecurityGroupName") = commandArgs(4)
                Session("AccessExpiresAt") = commandArgs(5)
                Session("AccessExpiresOnPasswordChange") = commandArgs(6)
                Session("ResetPasswordAccessExpires") = commandArgs(7)

                strCustomScript = "top.openMyRadWindow('/passwords/shared/edittbapassword.aspx', 520, 590);"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "OpenWindow", strCustomScript, True)

            ' Same flow as the local group case; only the menu text differs.
            Case "View Active Directory Security Group Membership"
                Session("SecurityGroupID") = commandArgs(1)

                Dim strUrl = "/passwords/shared/viewsecuritygroupmembership.aspx?SecurityGroupName=" & Server.UrlEncode(commandArgs(4)) & "&MemberType=" & commandArgs(3)
                Dim windowProperties = "top.openMyRadWindow('" & strUrl & "', 450, 550);"

                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "OpenWindow", windowProperties, True)

                RadGrid1.Rebind()

            ' The notes window needs only the ACL row ID; UpdateFor=Password tells it which kind
            ' of ACL that ID belongs to.
            Case "Update Access Notes"
                Session("PasswordACLID") = commandArgs(0)

                strCustomScript = "top.openMyRadWindow('/passwords/shared/updateaccessnotes.aspx?UpdateFor=Password', 620, 540);"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "OpenWindow", strCustomScript, True)

            Case "Remove Access"

                ' if required, store old Permissions in datatable, used further down in this method later on
                If Session("Delta Permissions Report") = True Then
                    ' Takes a snapshot of the ACL before the removal so the report can compare it
                    ' with the state afterwards. When the flag is off, dt stays the empty table
                    ' created above.
                    dt = Password.QueryPasswordsACL(Session("PasswordID"), Session("PasswordListID"))
                End If

                ' Both the user ID (index 2) and the group ID (index 1) are passed; for any row,
                ' one of them is the empty string.
                Password.RemovePasswordAccess(commandArgs(0), Session("PasswordID"), Session("Title"), Session("PasswordListID"), Session("PasswordList"), commandArgs(2), commandArgs(1))
                ' A password reset recommendation is sent after every removal, with no condition.
                Email.RecommendPasswordReset(Session("PasswordListID"), Session("PasswordID"), Session("PasswordList"), Session("Title"), "")

                ' The rebind happens before the report so the grid already shows the state after
                ' removal.
                RadGrid1.Rebind()

                ' if required, generate the Delta Permissions report
                If Session("Delta Permissions Report") = True Then
                    PasswordList.GenerateDeltaPermissionsReport(Session("PasswordListID"), Session("PasswordID"), Session("PasswordList"), Session("Title"), dt, False)
                End If

        End Select

        ' Runs after the Select; strPermissions is "V" or "M" only for these two texts.
        If e.Item.Text = "Change Access to 'View'" Or e.Item.Text = "Change Access to 'Modify'" Then

            ' if required, store old Permissions in datatable, used further down in this method later on
            If Session("Delta Permissions Report") = True Then
                ' Snapshot of the ACL before the change, used by the delta report below.
                dt = Password.QueryPasswordsACL(Session("PasswordID"), Session("PasswordListID"))
            End If

            ' The account type picks which ID identifies the grantee: UserID for user accounts,
            ' SecurityGroupID plus the group name for both group kinds. Any other type makes no
            ' change, but the grid still rebinds and the report can still run.
            Select Case commandArgs(3)

                Case "User Account"
                    Password.ModifyPasswordAccess(commandArgs(0), "User Account", commandArgs(2), Session("PasswordListID"), Session("PasswordList"), Session("PasswordID"), Session("Title"), "", strPermissions)

                Case "Active Directory Security Group"
                    Password.ModifyPasswordAccess(commandArgs(0), "Active Directory Security Group", commandArgs(1), Session("PasswordListID"), Session("PasswordList"), Session("PasswordID"), Session("Title"), commandArgs(4), strPermissions)

                Case "Local Security Group"
                    Password.ModifyPasswordAccess(commandArgs(0), "Local Security Group", commandArgs(1), Session("PasswordListID"), Session("PasswordList"), Session("PasswordID"), Session("Title"), commandArgs(4), strPermissions)

            End Select

            RadGrid1.Rebind()

            ' if required, generate the Delta Permissions report
            If Session("Delta Permissions Report") = True Then
                PasswordList.GenerateDeltaPermissionsReport(Session("PasswordListID"), Session("PasswordID"), Session("PasswordList"), Session("Title"), dt, False)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds each data row's menu. It packs the row's keys into every item's value, enables or
    ''' disables items, and sets the expiry tooltip.
    ''' </summary>
    Protected Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound

        If TypeOf (e.Item) Is Telerik.Web.UI.GridDataItem Then
            Dim RadMenu1 As RadMenu = CType(e.Item.FindControl("RadMenu1"), RadMenu)
            Dim ADSecurityGroup As String
            Dim PasswordACLID As String
            Dim Permissions As String
            Dim SecurityGroupID As String
            Dim UserID As String
            Dim PasswordListID As Integer
            Dim UserSecurityGroup As String
            Dim AccessExpiresAt As String
            Dim AccessExpiresOnPasswordChange As String
            Dim ResetPasswordAccessExpires As String
            Dim TypeOfAccount As String
            Dim SiteID As String

            ' Every name read here must be declared in the grid's DataKeyNames. DBNull.ToString
            ' gives "", so a missing user or group shows up as the empty string.
            PasswordACLID = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("PasswordACLID").ToString()
            Permissions = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("Permissions").ToString()
            SecurityGroupID = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("SecurityGroupID").ToString()
            ADSecurityGroup = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ADSecurityGroup").ToString()
            UserID = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("UserID").ToString()
            PasswordListID = Session("PasswordListID")
            UserSecurityGroup = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("UserSecurityGroup").ToString()
            AccessExpiresAt = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("AccessExpiresAt").ToString()
            AccessExpiresOnPasswordChange = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("AccessExpiresOnPasswordChange").ToString()
            ResetPasswordAccessExpires = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ResetPasswordAccessExpires").ToString()
            TypeOfAccount = ""
            SiteID = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("SiteID").ToString()

            ' The account type is chosen as follows: a non-empty UserID means a user account;
            ' otherwise ADSecurityGroup "True" means an AD group; anything else is a local group.
            ' For example, UserID "" with ADSecurityGroup "False" gives "Local Security Group".
            If UserID <> "" Then

                TypeOfAccount = "User Account"

            Else

                If ADSecurityGroup = "True" Then

                    TypeOfAccount = "Active Directory Security Group"

                Else

                    TypeOfAccount = "Local Security Group"

                End If

            End If

            ' Disables the menu option that matches the row's current permission, so choosing it
            ' would never be a no-op.
            Select Case Permissions
                Case "V"
                    RadMenu1.FindItemByText("Change Access to 'View'").Enabled = False
                Case "M"
                    RadMenu1.FindItemByText("Change Access to 'Modify'").Enabled = False
            End Select

            ' The membership items are made visible only for rows that have a security group, and
            ' ADSecurityGroup decides which of the two appears.
            If SecurityGroupID <> "" Then

                If (ADSecurityGroup = "True") Then
                    RadMenu1.FindItemByText("View Active Directory Security Group Membership").Visible = True
                Else
                    RadMenu1.FindItemByText("View Local Security Group Membership").Visible = True
                End If

            End If

            ' Field order must match the indexes used in RadMenu1_ItemClick. For example, ACL 12
            ' for user 7 with no group and no expiry gives "12¿¿7¿User Account¿" followed by the
            ' remaining fields. A value containing "¿" would shift every later index.
            Dim args As String = PasswordACLID & "¿" & SecurityGroupID & "¿" & UserID & "¿" & TypeOfAccount & "¿" & UserSecurityGroup & "¿" & AccessExpiresAt & "¿" & AccessExpiresOnPasswordChange & "¿" & ResetPasswordAccessExpires

            ' All menu items carry the same packed value, so ItemClick can read any field
            ' whichever item was clicked.
            RadMenu1.FindItemByText("Change Access to 'View'").Value = args
            RadMenu1.FindItemByText("Change Access to 'Modify'").Value = args
            RadMenu1.FindItemByText("Modify Expiry Time").Value = args
            RadMenu1.FindItemByText("View Local Security Group Membership").Value = args
            RadMenu1.FindItemByText("View Active Directory Security Group Membership").Value = args
            RadMenu1.FindItemByText("Update Access Notes").Value = args
            RadMenu1.FindItemByText("Remove Access").Value = args

            ' Resolve the UI for the "Expires At" column
            If TypeOf e.Item Is GridDataItem Then
                Dim dataBoundItem As GridDataItem = DirectCast(e.Item, GridDataItem)

                Dim expiresAtImage As System.Web.UI.WebControls.Image = DirectCast(dataBoundItem("AccessExpiresAt").FindControl("ExpiresAtImage"), System.Web.UI.WebControls.Image)

                ' A tooltip is set only when an expiry exists. The user's own culture is used when
                ' it is set, otherwise the session's CultureInfo. The format is built from that
                ' culture's short date and time patterns, e.g. "{0:M/d/yyyy h:mm tt}" for en-US.
                If dataBoundItem.GetDataKeyValue("AccessExpiresAt").ToString() <> "" Then
                    If Session("UserCultureInfo").ToString() <> "" Then
                        Dim dateFormat As DateTimeFormatInfo = New CultureInfo(Session("UserCultureInfo").ToString(), False).DateTimeFormat
                        expiresAtImage.ToolTip = "Access will expire at " & (String.Format("{0:" & dateFormat.ShortDatePattern & " " & dateFormat.ShortTimePattern & "}", CType(dataBoundItem.GetDataKeyValue("AccessExpiresAt"), DateTime)))
                    Else
                        Dim dateFormat As DateTimeFormatInfo = New CultureInfo(Session("CultureInfo").ToString(), False).DateTimeFormat
                        expiresAtImage.ToolTip = "Access will expire at " & (String.Format("{0:" & dateFormat.ShortDatePattern & " " & dateFormat.ShortTimePattern & "}", CType(dataBoundItem.GetDataKeyValue("AccessExpiresAt"), DateTime)))
                    End If
                End If

            End If

            ' Same rule as in Page_Load: without "A" permission, and not coming from
            ' administration, every changing item is disabled. The membership views stay
            ' available.
            If Session("PasswordListPermissions") <> "A" And Session("NavigatedFromAdministration") <> "True" Then

                RadMenu1.FindItemByText("Change Access to 'View'").Enabled = False
                RadMenu1.FindItemByText("Change Access to 'View'").ToolTip = "You do not have the required permissions to access this feature"

                RadMenu1.FindItemByText("Change Access to 'Modify'").Enabled = False
                RadMenu1.FindItemByText("Change Access to 'Modify'").ToolTip = "You do not have the required permissions to access this feature"

                RadMenu1.FindItemByText("Modify Expiry Time").Enabled = False
                RadMenu1.FindItemByText("Modify Expiry Time").ToolTip = "You do not have the required permissions to access this feature"

                RadMenu1.FindItemByText("Update Access Notes").Enabled = False
                RadMenu1.FindItemByText("Update Access Notes").ToolTip = "You do not have the required permissions to access this feature"

                RadMenu1.FindItemByText("Remove Access").Enabled = False
                RadMenu1.FindItemByText("Remove Access").ToolTip = "You do not have the required permissions to access this feature"

            End If

            ' Rows whose SiteID is not "0" can never be raised to Modify. This runs after the
            ' permission check, so the tooltip here replaces any set above.
            If SiteID <> "0" Then

                RadMenu1.FindItemByText("Change Access to 'Modify'").Enabled = False
                RadMenu1.FindItemByText("Change Access to 'Modify'").ToolTip = "Users And Security Groups for non 'Internal' Site Locations can only have View access."

            End If

            ' A passive node disables every changing item, regardless of the checks above, but
            ' leaves the membership views enabled.
            If Session("PassiveNode") = True Then

                RadMenu1.FindItemByText("Change Access to 'View'").Enabled = False
                RadMenu1.FindItemByText("Change Access to 'Modify'").Enabled = False
                RadMenu1.FindItemByText("Modify Expiry Time").Enabled = False
                RadMenu1.FindItemByText("Update Access Notes").Enabled = False
                RadMenu1.FindItemByText("Remove Access").Enabled = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' The combo value is "0" (show all rows), a page size number, or "Save" (keep the current
    ''' layout). Each choice persists the settings and rebinds.
    ''' </summary>
    Protected Sub GridActionsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged

        Dim arg As String = GridActionsComboBox.SelectedValue
        Dim strCustomScript As String

        ' "0" turns paging off; the "0" is still saved as the setting value.
        If arg = "0" Then

            RadGrid1.AllowPaging = False

        Else

            If arg <> "Save" Then ' Not saving the Grid Layout
                RadGrid1.AllowPaging = True
                ' For example, "50" turns paging on with 50 rows per page and saves "50".
                RadGrid1.PageSize = CInt(arg)
            Else
                ' "Save" stores the grid's current page size instead of the literal word.
                arg = RadGrid1.PageSize
            End If

        End If

        GridSetting.SaveGridSettings("PasswordPermissions", Session("ScreenResolution"), RadGrid1, arg)
        ' The page index is reset after saving so a smaller page count cannot leave the grid on a
        ' page that no longer exists.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()

        ' reset controls
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."
        ' The success message is shown for every selection, including the paging changes.
        strCustomScript = "displayPopupMessage('Grid Settings Successfully Saved.');"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", strCustomScript, True)

    End Sub

    ''' <summary>
    ''' This is the same query used for the delta report snapshots, so the grid and the report read
    ''' one ACL source.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource

        RadGrid1.DataSource = Password.QueryPasswordsACL(Session("PasswordID"), Session("PasswordListID"))

    End Sub

    Private Sub RadGrid1_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadGrid1.Init

        ' Customizing the menu for StringFilter datatype
        Dim filterMenu As GridFilterMenu = RadGrid1.FilterMenu
        ' The index advances only when an item is kept, because RemoveAt shifts the later items
        ' down. For example, with items [NoFilter, Between, Contains], "Between" is removed at i=1
        ' and "Contains" is then checked at i=1.
        Dim i As Integer = 0

        While i < filterMenu.Items.Count
            If filterMenu.Items(i).Text = "NoFilter" Or filterMenu.Items(i).Text = "Contains" Or filterMenu.Items(i).Text = "DoesNotContain" Or filterMenu.Items(i).Text = "StartsWith" Or filterMenu.Items(i).Text = "EndsWith" Or filterMenu.Items(i).Text = "EqualTo" Or filterMenu.Items(i).Text = "NotEqualTo" Or filterMenu.Items(i).Text = "GreaterThan" Or filterMenu.Items(i).Text = "LessThan" Or filterMenu.Items(i).Text = "GreaterThanOrEqualTo" Or filterMenu.Items(i).Text = "LessThanOrEqualTo" Then
                i += 1
            Else
                filterMenu.Items.RemoveAt(i)
            End If
        End While

    End Sub

    Protected Sub GrantPermissionsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GrantPermissionsButton.Click

        ' The add-permissions page receives NavFrom=Passwords, and the current password and list
        ' IDs stay in session.
        Response.Redirect("addpermissions.aspx?NavFrom=Passwords")

    End Sub

    Protected Sub BackButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BackButton.Click

        ' Coming from the passwords home, the list ID is reset to the folder it came from and
        ' PasswordID is dropped before redirecting. Otherwise it returns to the list view.
        If Request.QueryString("NavFrom") = "PasswordsHome" Then
            Session("PasswordListID") = Session("PasswordFolderID") ' reset to the Password Folder we came from
            Session.Remove("PasswordID")
            Response.Redirect("/passwords/shared/default_getscreenwidth.aspx")
        Else
            ' The list ID passes through Crypto.XOREncryption and is sent as SortSeed on the list
            ' view's query string.
            Dim SortSeed As String = Crypto.XOREncryption("9119", Session("PasswordListID"))
            Response.Redirect("/passwords/shared/viewpasswords.aspx?SortSeed=" & SortSeed)
        End If

    End Sub

    ''' <summary>
    ''' Any AJAX request from the client clears sorting and grouping, then rebinds the grid to its
    ''' default order.
    ''' </summary>
    Protected Sub RadAjaxManager1_AjaxRequest(ByVal sender As Object, ByVal e As Telerik.Web.UI.AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest

        RadGrid1.MasterTableView.SortExpressions.Clear()
        RadGrid1.MasterTableView.GroupByExpressions.Clear()
        RadGrid1.Rebind()

    End Sub

    Protected Sub RadGrid1_PreRender(sender As Object, e As EventArgs) Handles RadGrid1.PreRender

        ' When a row's nested view Label1 is empty, the expand control is removed from the parent
        ' row, so only rows with detail text can be expanded.
        For Each item As Telerik.Web.UI.GridNestedViewItem In RadGrid1.MasterTableView.GetItems(Telerik.Web.UI.GridItemType.NestedView)
            Dim lbl As Label = CType(item.FindControl("Label1"), Label)
            If lbl.Text = "" Then
                Dim pitem As Telerik.Web.UI.GridDataItem = item.ParentItem
                Dim pCell As TableCell = pitem("ExpandColumn")
                pCell.Controls.Clear()
            End If
        Next

    End Sub

End Class
