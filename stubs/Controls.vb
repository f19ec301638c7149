' Stand-in for the commercial control library Telerik.Web.UI: thin subclasses of System.Web's own
' controls, with only what the Discovery Jobs page uses.

Public Class RadGrid
    Inherits GridView

    Public Event NeedDataSource As EventHandler(Of GridNeedDataSourceEventArgs)
    Public Event ItemCommand As EventHandler(Of GridCommandEventArgs)
    Public Event ItemDataBound As EventHandler(Of GridItemEventArgs)

    Public Property CurrentPageIndex As Integer
        Get
            Return PageIndex
        End Get
        Set(ByVal value As Integer)
            PageIndex = value
        End Set
    End Property

    Public Sub Rebind()
        RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
        DataBind()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If Not Page.IsPostBack Then Rebind()
    End Sub

    Protected Overrides Sub OnPageIndexChanging(ByVal e As GridViewPageEventArgs)
        PageIndex = e.NewPageIndex
        Rebind()
    End Sub

    Protected Overrides Sub OnRowCommand(ByVal e As GridViewCommandEventArgs)
        RaiseEvent ItemCommand(Me, New GridCommandEventArgs(e))
    End Sub

    Protected Overrides Sub OnRowDataBound(ByVal e As GridViewRowEventArgs)
        RaiseEvent ItemDataBound(Me, New GridItemEventArgs With {.Item = e.Row})
    End Sub

End Class

Public Class GridNeedDataSourceEventArgs
    Inherits EventArgs
End Class

Public Class GridCommandEventArgs
    Inherits CommandEventArgs
    Public Sub New(ByVal e As CommandEventArgs)
        MyBase.New(e)
    End Sub
End Class

Public Class GridItemEventArgs
    Inherits EventArgs
    Public Item As GridViewRow
End Class

Public Class RadComboBox
    Inherits DropDownList

    Public Shadows Event SelectedIndexChanged As EventHandler(Of RadComboBoxSelectedIndexChangedEventArgs)

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
    End Sub

End Class

''' <summary>
''' These arguments carry no Text or Value here, unlike Telerik's event arguments, which hold the
''' old and new selection.
''' </summary>
Public Class RadComboBoxSelectedIndexChangedEventArgs
    Inherits EventArgs
End Class

Public Class RadMenu
    Inherits Menu

    Public Event ItemClick As EventHandler(Of RadMenuEventArgs)

    Protected Overrides Sub OnMenuItemClick(ByVal e As MenuEventArgs)
        RaiseEvent ItemClick(Me, New RadMenuEventArgs With {.Item = e.Item})
    End Sub

End Class

Public Class RadMenuEventArgs
    Inherits EventArgs
    Public Item As MenuItem
End Class

Public Class RadScriptManager
    Inherits ScriptManager
End Class

''' <summary>
''' This is a plain Panel. Unlike Telerik's RadAjaxPanel, it makes no AJAX requests, so its contents
''' post back as a full page.
''' </summary>
Public Class RadAjaxPanel
    Inherits Panel
End Class

Public Class RadAjaxManager
    Inherits Control
End Class

Public Class RadCodeBlock
    Inherits Control
End Class
