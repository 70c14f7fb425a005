' Stand-in for the licensed Syncfusion web controls, which cannot be had here. It holds only the
' members that this site calls: a menu rendered as nested lists of links, split panes that render
' their children, and a waiting popup that renders nothing visible.
Namespace Syncfusion.Web.UI.WebControls.Tools.MenuControl

    Public Class PanelItemBase
        Public Property Text As String = ""
        Public Property ToolTip As String = ""
        Public Property NavigateUrl As String = ""

        Public Sub SetNavigateUrl(ByVal url As String)
            NavigateUrl = url
        End Sub
    End Class

    Public Class MenuNodeContainerBase
        Public ReadOnly Items As New List(Of MenuItem)

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Sub AddItem(ByVal item As MenuItem)
            Items.Add(item)
        End Sub
    End Class

    Public Class MenuNode
        Inherits PanelItemBase
        Public ReadOnly Property SubMenu As New MenuNodeContainerBase

        Public ReadOnly Property Items As List(Of MenuItem)
            Get
                Return SubMenu.Items
            End Get
        End Property
    End Class

End Namespace

Namespace Syncfusion.Web.UI.WebControls.Tools

    Public Class MenuItem
        Inherits MenuControl.MenuNode
    End Class

    ''' <summary>
    ''' Top items come from the markup; the items as changed by code are kept in view state, so
    ''' they survive postbacks.
    ''' </summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class Menu
        Inherits System.Web.UI.WebControls.WebControl
        Private ReadOnly _items As New List(Of MenuItem)

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Items As List(Of MenuItem)
            Get
                Return _items
            End Get
        End Property

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), Pack(_items))
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim state As Pair = CType(savedState, Pair)
            MyBase.LoadViewState(state.First)
            _items.Clear()
            _items.AddRange(Unpack(CType(state.Second, Object())))
        End Sub

        Private Shared Function Pack(ByVal items As List(Of MenuItem)) As Object()
            Dim packed As New List(Of Object)
            For Each item As MenuItem In items
                packed.Add(New Object() {item.Text, item.ToolTip, item.NavigateUrl, Pack(item.Items)})
            Next
            Return packed.ToArray()
        End Function

        Private Shared Function Unpack(ByVal packed As Object()) As List(Of MenuItem)
            Dim items As New List(Of MenuItem)
            For Each entry As Object() In packed
                Dim item As New MenuItem With {.Text = CStr(entry(0)), .ToolTip = CStr(entry(1))}
                item.SetNavigateUrl(CStr(entry(2)))
                item.Items.AddRange(Unpack(CType(entry(3), Object())))
                items.Add(item)
            Next
            Return items
        End Function

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            RenderItems(writer, _items, ClientID)
        End Sub

        Private Sub RenderItems(ByVal writer As HtmlTextWriter, ByVal items As List(Of MenuItem), ByVal id As String)
            writer.Write("<ul")
            If id IsNot Nothing Then writer.WriteAttribute("id", id)
            writer.Write(">")
            For Each item As MenuItem In items
                writer.Write("<li><a")
                If item.NavigateUrl <> "" Then writer.WriteAttribute("href", ResolveUrl(item.NavigateUrl))
                If item.ToolTip <> "" Then writer.WriteAttribute("title", item.ToolTip)
                writer.Write(">")
                writer.WriteEncodedText(item.Text)
                writer.Write("</a>")
                If item.Items.Count > 0 Then RenderItems(writer, item.Items, Nothing)
                writer.Write("</li>")
            Next
            writer.Write("</ul>")
        End Sub
    End Class

    Public Class Splitter
        Inherits System.Web.UI.WebControls.Panel
    End Class

    Public Class SplitPane
        Inherits System.Web.UI.WebControls.Panel
    End Class

End Namespace

Namespace Syncfusion.Web.UI.WebControls.Shared

    Public Class WaitingPopup
        Inherits System.Web.UI.WebControls.WebControl

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

End Namespace
