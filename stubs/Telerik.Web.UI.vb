' Stand-in for Telerik UI for ASP.NET AJAX (Telerik.Web.UI), a commercial library that no registry here serves:
' only the members that the permissions page and its markup use, built on plain ASP.NET controls.
Namespace Telerik.Web.UI

Public Class RadScriptManager
    Inherits ScriptManager
End Class

Public Class RadCodeBlock
    Inherits Control
End Class

''' <summary>
''' This renders a plain panel. Postbacks inside it reload the whole page, unlike Telerik's
''' RadAjaxPanel, which updates its content by AJAX.
''' </summary>
Public Class RadAjaxPanel
    Inherits Panel
End Class

Public Class AjaxRequestEventArgs
    Inherits EventArgs
    Public Property Argument As String
End Class

''' <summary>
''' AjaxRequest arrives here through an ordinary full postback. Telerik's manager sends it as an
''' AJAX request and updates only the controls it is set to update.
''' </summary>
Public Class RadAjaxManager
    Inherits Control
    Implements IPostBackEventHandler

    Public Event AjaxRequest(sender As Object, e As AjaxRequestEventArgs)

    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs With {.Argument = eventArgument})
    End Sub
End Class

Public Class RadMenuItem
    Public Property Text As String
    Public Property Value As String = ""
    Public Property ToolTip As String
    Public Property Enabled As Boolean = True
    Public Property Visible As Boolean = True
End Class

Public Class RadMenuEventArgs
    Inherits EventArgs
    Public Property Item As RadMenuItem
End Class

<ParseChildren(True)>
Public Class RadMenu
    Inherits Control
    Implements IPostBackEventHandler

    Public Event ItemClick(sender As Object, e As RadMenuEventArgs)

    Public ReadOnly Property Items As New List(Of RadMenuItem)

    Public Function FindItemByText(text As String) As RadMenuItem
        Return Items.Find(Function(i) i.Text = text)
    End Function

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<ul id=""{0}"">", ClientID)
        For index = 0 To Items.Count - 1
            Dim item = Items(index)
            If item.Visible Then
                Dim tag = If(item.Enabled, "a href=""" & Page.ClientScript.GetPostBackClientHyperlink(Me, index.ToString()) & """", "span")
                writer.Write("<li><{0} title=""{1}"">{2}</{3}></li>", tag, HttpUtility.HtmlAttributeEncode(item.ToolTip), HttpUtility.HtmlEncode(item.Text), tag.Split(" "c)(0))
            End If
        Next
        writer.Write("</ul>")
    End Sub

    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim item = Items(CInt(eventArgument))
        If item.Enabled And item.Visible Then RaiseEvent ItemClick(Me, New RadMenuEventArgs With {.Item = item})
    End Sub
End Class

Public Class RadComboBoxItem
    Public Property Text As String
    Public Property Value As String
End Class

Public Class RadComboBoxSelectedIndexChangedEventArgs
    Inherits EventArgs
End Class

<ParseChildren(True)>
Public Class RadComboBox
    Inherits WebControl
    Implements IPostBackDataHandler

    Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

    Public Property AutoPostBack As Boolean

    Public ReadOnly Property Items As New List(Of RadComboBoxItem)

    Public Property SelectedValue As String
        Get
            Return If(ViewState("Value"), Items(0).Value)
        End Get
        Set(value As String)
            ViewState("Value") = value
        End Set
    End Property

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<select name=""{0}""{1}{2}>", UniqueID, If(Enabled, "", " disabled"),
                     If(AutoPostBack, " onchange=""" & Page.ClientScript.GetPostBackEventReference(Me, "") & """", ""))
        For Each item In Items
            writer.Write("<option value=""{0}""{1}>{2}</option>", HttpUtility.HtmlAttributeEncode(item.Value),
                         If(item.Value = SelectedValue, " selected", ""), HttpUtility.HtmlEncode(item.Text))
        Next
        writer.Write("</select>")
    End Sub

    Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Dim value = postCollection(postDataKey)
        If value Is Nothing OrElse value = SelectedValue Then Return False
        SelectedValue = value
        Return True
    End Function

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs)
    End Sub
End Class

Public Enum GridItemType
    Item
    NestedView
End Enum

Public Class GridItem
    Inherits TableRow
    Implements INamingContainer, IDataItemContainer

    Public Property ItemType As GridItemType
    Public Property ItemIndex As Integer Implements IDataItemContainer.DataItemIndex, IDataItemContainer.DisplayIndex
    Public Property DataItem As Object Implements IDataItemContainer.DataItem
    Public Property OwnerTableView As GridTableView
End Class

Public Class GridDataItem
    Inherits GridItem

    Default Public ReadOnly Property Item(columnUniqueName As String) As TableCell
        Get
            Return FindControl(columnUniqueName)
        End Get
    End Property

    Public Function GetDataKeyValue(keyName As String) As Object
        Return OwnerTableView.DataKeyValues(ItemIndex)(keyName)
    End Function
End Class

Public Class GridNestedViewItem
    Inherits GridItem
    Public Property ParentItem As GridDataItem
End Class

Public Class GridItemEventArgs
    Inherits EventArgs
    Public Property Item As GridItem
End Class

Public Class GridNeedDataSourceEventArgs
    Inherits EventArgs
End Class

Public Class GridColumn
    Public Property UniqueName As String
    Public Property HeaderText As String
End Class

Public Class GridBoundColumn
    Inherits GridColumn
    Public Property DataField As String
End Class

Public Class GridTemplateColumn
    Inherits GridColumn
    <TemplateContainer(GetType(GridDataItem))>
    Public Property ItemTemplate As ITemplate
End Class

Public Class GridFilterMenu
    Inherits RadMenu

    ''' <summary>
    ''' Real Telerik filters apply each of these functions. This stub applies only NoFilter through
    ''' LessThanOrEqualTo (see Passes).
    ''' </summary>
    Friend Shared ReadOnly FunctionNames As String() = ("NoFilter Contains DoesNotContain StartsWith EndsWith EqualTo NotEqualTo GreaterThan LessThan " &
        "GreaterThanOrEqualTo LessThanOrEqualTo Between NotBetween IsEmpty NotIsEmpty IsNull NotIsNull Custom").Split(" "c)

    Public Sub New()
        For Each name In FunctionNames
            Items.Add(New RadMenuItem With {.Text = name})
        Next
    End Sub
End Class

Public Class GridTableView
    <TypeConverter(GetType(StringArrayConverter))>
    Public Property DataKeyNames As String()

    Public ReadOnly Property Columns As New List(Of GridColumn)

    <TemplateContainer(GetType(GridNestedViewItem))>
    Public Property NestedViewTemplate As ITemplate

    Public ReadOnly Property DataKeyValues As New List(Of Hashtable)
    Public ReadOnly Property SortExpressions As New List(Of String)
    Public ReadOnly Property GroupByExpressions As New List(Of String)
    Friend ReadOnly Items As New List(Of GridItem)

    Public Function GetItems(itemType As GridItemType) As GridItem()
        Return Items.Where(Function(i) i.ItemType = itemType).ToArray()
    End Function
End Class

' Builds its items on every request before postback events are raised, and again on Rebind.
<ParseChildren(True), PersistChildren(False)>
Public Class RadGrid
    Inherits Control
    Implements INamingContainer, IPostBackEventHandler

    Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
    Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)

    Public Property DataSource As Object

    Public ReadOnly Property MasterTableView As New GridTableView

    Public ReadOnly Property FilterMenu As New GridFilterMenu

    Public Property AllowPaging As Boolean
    Public Property PageSize As Integer = 10
    Public Property CurrentPageIndex As Integer
    Private PageCount As Integer

    Protected Overrides Sub LoadViewState(savedState As Object)
        AllowPaging = savedState(0)
        PageSize = savedState(1)
        CurrentPageIndex = savedState(2)
        MasterTableView.SortExpressions.AddRange(savedState(3))
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Return New Object() {AllowPaging, PageSize, CurrentPageIndex, MasterTableView.SortExpressions.ToArray()}
    End Function

    ''' <summary>
    ''' The stub raises NeedDataSource and rebuilds the rows on every load. Telerik's grid restores
    ''' its rows from view state on a postback and asks for data only when it needs to rebind.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Rebind()
    End Sub

    Private Function Filter(column As GridColumn, suffix As String) As String
        Return Page.Request.Form(UniqueID & suffix & column.UniqueName)
    End Function

    ' Keeps the row where each bound column's value passes the filter function chosen for it.
    Private Function Passes(row As DataRowView) As Boolean
        For Each column In MasterTableView.Columns.OfType(Of GridBoundColumn)()
            Dim value = row(column.DataField).ToString().ToLower()
            Dim wanted = If(Filter(column, "$v"), "").ToLower()
            Dim order = String.CompareOrdinal(value, wanted)
            Dim results = {True, value.Contains(wanted), Not value.Contains(wanted), value.StartsWith(wanted), value.EndsWith(wanted),
                           order = 0, order <> 0, order > 0, order < 0, order >= 0, order <= 0}
            Dim index = Array.IndexOf(GridFilterMenu.FunctionNames, Filter(column, "$f"))
            ' Any function from Between onward, and any unknown name, keeps every row here.
            ' Comparisons use lower-case strings whatever the column type, whereas Telerik's
            ' filters do test ranges and emptiness.
            If index > 0 AndAlso index < results.Length AndAlso Not results(index) Then Return False
        Next
        Return True
    End Function

    Public Sub Rebind()
        Controls.Clear()
        MasterTableView.Items.Clear()
        MasterTableView.DataKeyValues.Clear()
        RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs)
        ' DataSource must be a DataTable or something else with a DefaultView, unlike Telerik,
        ' which accepts any enumerable source.
        Dim view As DataView = DataSource.DefaultView
        view.Sort = String.Join(",", MasterTableView.SortExpressions)
        Dim rows = view.Cast(Of DataRowView).Where(AddressOf Passes).ToList()
        If AllowPaging Then
            PageCount = Math.Max(1, Math.Ceiling(rows.Count / PageSize))
            CurrentPageIndex = Math.Min(CurrentPageIndex, PageCount - 1)
            rows = rows.Skip(CurrentPageIndex * PageSize).Take(PageSize).ToList()
        End If
        For index = 0 To rows.Count - 1
            Dim row = rows(index)
            Dim keys As New Hashtable
            For Each name In MasterTableView.DataKeyNames
                keys(name) = row(name)
            Next
            MasterTableView.DataKeyValues.Add(keys)

            Dim item As New GridDataItem With {.ID = "i" & index, .ItemIndex = index, .DataItem = row, .OwnerTableView = MasterTableView}
            Dim nested As New GridNestedViewItem With {.ID = "n" & index, .ItemIndex = index, .DataItem = row, .OwnerTableView = MasterTableView,
                .ParentItem = item, .ItemType = GridItemType.NestedView}
            For Each gridItem As GridItem In {item, nested}
                gridItem.EnableViewState = False
                Controls.Add(gridItem)
                MasterTableView.Items.Add(gridItem)
            Next
            Dim expandCell As New TableCell With {.ID = "ExpandColumn"}
            item.Cells.Add(expandCell)
            For Each column As Object In MasterTableView.Columns
                Dim cell As New TableCell With {.ID = column.UniqueName}
                item.Cells.Add(cell)
                If TypeOf column Is GridBoundColumn Then
                    cell.Text = HttpUtility.HtmlEncode(row(column.DataField))
                Else
                    column.ItemTemplate.InstantiateIn(cell)
                End If
            Next
            Dim nestedCell As New TableCell With {.ColumnSpan = MasterTableView.Columns.Count + 1}
            nested.Cells.Add(nestedCell)
            nested.Style("display") = "none"
            MasterTableView.NestedViewTemplate.InstantiateIn(nestedCell)
            expandCell.Controls.Add(New LiteralControl("<a href=""#"" onclick=""var s=document.getElementById('" & nested.ClientID & "').style;s.display=s.display?'':'none';return false"">+</a>"))

            item.DataBind()
            nested.DataBind()
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs With {.Item = item})
        Next
    End Sub

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<table id=""{0}""><tr><th></th>", ClientID)
        For Each column As Object In MasterTableView.Columns
            If TypeOf column Is GridBoundColumn Then
                writer.Write("<th><a href=""{0}"">{1}</a></th>", Page.ClientScript.GetPostBackClientHyperlink(Me, "Sort$" & column.DataField), column.HeaderText)
            Else
                writer.Write("<th>{0}</th>", column.HeaderText)
            End If
        Next
        writer.Write("</tr><tr><td><input type=""submit"" value=""Filter""></td>")
        For Each column In MasterTableView.Columns
            writer.Write("<td>")
            If TypeOf column Is GridBoundColumn Then
                writer.Write("<select name=""{0}$f{1}"">", UniqueID, column.UniqueName)
                For Each item In FilterMenu.Items
                    writer.Write("<option{0}>{1}</option>", If(item.Text = Filter(column, "$f"), " selected", ""), item.Text)
                Next
                writer.Write("</select><input name=""{0}$v{1}"" value=""{2}"">", UniqueID, column.UniqueName, HttpUtility.HtmlAttributeEncode(Filter(column, "$v")))
            End If
            writer.Write("</td>")
        Next
        writer.Write("</tr>")
        RenderChildren(writer)
        If AllowPaging Then
            writer.Write("<tr><td colspan=""{0}"">Page", MasterTableView.Columns.Count + 1)
            For index = 0 To PageCount - 1
                If index = CurrentPageIndex Then
                    writer.Write(" {0}", index + 1)
                Else
                    writer.Write(" <a href=""{0}"">{1}</a>", Page.ClientScript.GetPostBackClientHyperlink(Me, "Page$" & index), index + 1)
                End If
            Next
            writer.Write("</td></tr>")
        End If
        writer.Write("</table>")
    End Sub

    ' "Page$n" goes to page n; "Sort$field" sorts by the field, and turns the direction on a second click.
    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim parts = eventArgument.Split("$"c)
        If parts(0) = "Page" Then
            CurrentPageIndex = CInt(parts(1))
        Else
            Dim ascending = parts(1) & " ASC"
            Dim sort = If(MasterTableView.SortExpressions.Contains(ascending), parts(1) & " DESC", ascending)
            MasterTableView.SortExpressions.Clear()
            MasterTableView.SortExpressions.Add(sort)
        End If
        Rebind()
    End Sub
End Class
End Namespace
