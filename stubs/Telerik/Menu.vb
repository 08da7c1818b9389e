' Stands in for the commercial ASP.NET AJAX menu control (namespace Telerik.Web.UI): a click-to-open list of items in
' plain HTML. A click on an enabled item calls the page's client handler (which may cancel), then posts the page back.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Enum AnimationType
        None
        Linear
        OutQuint
    End Enum

    Public Class AnimationSettings
        Public Property Type As AnimationType
        Public Property Duration As Integer
    End Class

    Public Class RadMenuItemGroupSettings
        Public Property OffsetX As Integer
        Public Property OffsetY As Integer
    End Class

    Public Class RadMenuItem
        Inherits WebControl

        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property ImageUrl As String = ""
        ''' <summary>
        ''' HoveredImageUrl, ExpandedImageUrl and FocusedCssClass are never rendered by this stub,
        ''' unlike the real item, which shows them on hover, expansion and focus.
        ''' </summary>
        Public Property HoveredImageUrl As String = ""
        Public Property ExpandedImageUrl As String = ""
        Public Property FocusedCssClass As String = ""
        Public Property PostBack As Boolean = True
        Public ReadOnly Property GroupSettings As New RadMenuItemGroupSettings
        Public ReadOnly Property Items As New RadMenuItemCollection
    End Class

    Public Class RadMenuItemCollection
        Inherits List(Of RadMenuItem)
    End Class

    Public Class RadMenuEventArgs
        Inherits EventArgs

        Public Sub New(item As RadMenuItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As RadMenuItem
    End Class

    Public Class RadMenu
        Inherits WebControl
        Implements IPostBackEventHandler

        Private Const Script As String =
            "function rmOpen(a){var g=a.parentNode.getElementsByTagName('ul')[0];g.style.display=g.style.display=='none'?'block':'none';return false}" & vbLf &
            "function rmClick(a,id,path,fn){var li=a.parentNode,m=a.closest('.RadMenu'),c=false," &
            "it={get_text:function(){return li.getAttribute('data-text')},get_value:function(){return li.getAttribute('data-value')}}," &
            "s={findItemByValue:function(v){var l=m.getElementsByTagName('li');for(var i=0;i<l.length;i++)if(l[i].getAttribute('data-value')==v){var g=l[i].getElementsByTagName('ul')[0];" &
            "return{close:function(){if(g)g.style.display='none'}}}return null}};" &
            "if(window[fn])window[fn](s,{get_item:function(){return it},set_cancel:function(b){c=b}});if(!c&&path)__doPostBack(id,path);return false}"

        Public Event ItemClick(sender As Object, e As RadMenuEventArgs)

        Public ReadOnly Property Items As New RadMenuItemCollection
        ''' <summary>
        ''' Skin is ignored here, whereas the real control styles the menu with the named skin.
        ''' </summary>
        Public Property Skin As String
        Public Property OnClientItemClicking As String = ""
        ''' <summary>
        ''' ClickToOpen is never read. Groups here always open on click, whereas the real control
        ''' opens them on hover when ClickToOpen is false.
        ''' </summary>
        Public Property ClickToOpen As Boolean
        ''' <summary>
        ''' Both animation settings are stored but never read in this stub, so groups open and close
        ''' at once, unlike the real Telerik RadMenu, which animates them.
        ''' </summary>
        Public ReadOnly Property ExpandAnimation As New AnimationSettings
        Public ReadOnly Property CollapseAnimation As New AnimationSettings

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            CssClass = "RadMenu"
        End Sub

        Public Function FindItemByText(text As String) As RadMenuItem
            Return AllItems(Items).Find(Function(i) i.Text = text)
        End Function

        Private Shared Function AllItems(items As RadMenuItemCollection) As List(Of RadMenuItem)
            Dim all As New List(Of RadMenuItem)
            For Each i In items
                all.Add(i)
                all.AddRange(AllItems(i.Items))
            Next
            Return all
        End Function

        ' The page builds the items again on every request; what it changed on them travels in this view state.
        Protected Overrides Function SaveViewState() As Object
            Dim state As New ArrayList
            For Each i In AllItems(Items)
                state.AddRange(New Object() {i.Text, i.Value, i.Visible, i.Enabled})
            Next
            Return New Pair(MyBase.SaveViewState(), state)
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim p = CType(savedState, Pair), state = CType(p.Second, ArrayList), n = 0
            MyBase.LoadViewState(p.First)
            For Each i In AllItems(Items)
                i.Text = state(n) : i.Value = state(n + 1) : i.Visible = state(n + 2) : i.Enabled = state(n + 3)
                n += 4
            Next
        End Sub

        ' The argument is the clicked item's index path, e.g. "0:2".
        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim item As RadMenuItem = Nothing, list = Items
            For Each index In eventArgument.Split(":"c)
                item = list(CInt(index))
                list = item.Items
            Next
            If item.Visible AndAlso item.Enabled Then RaiseEvent ItemClick(Me, New RadMenuEventArgs(item))
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.RegisterClientScriptBlock(GetType(RadMenu), "RadMenu", Script, True)
            Page.ClientScript.GetPostBackEventReference(Me, "")
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            RenderGroup(writer, Items, "", "")
        End Sub

        Private Sub RenderGroup(writer As HtmlTextWriter, items As RadMenuItemCollection, path As String, style As String)
            writer.Write("<ul style=""list-style:none;margin:0;padding:0;" & style & """>")
            For n = 0 To items.Count - 1
                Dim i = items(n), itemPath = path & If(path = "", "", ":") & n
                If Not i.Visible Then Continue For
                Dim click = If(i.Items.Count > 0, "rmOpen(this)", If(i.Enabled, String.Format("rmClick(this,'{0}','{1}','{2}')", UniqueID, If(i.PostBack, itemPath, ""), OnClientItemClicking), "false"))
                writer.Write(String.Format("<li style=""{0}"" data-text=""{1}"" data-value=""{2}""><a href=""#"" onclick=""return {3}""{4}>",
                    Attr(i.Attributes("style")), Attr(i.Text), Attr(i.Value), Attr(click), If(i.Enabled, "", " style=""opacity:.5""")))
                If i.ImageUrl <> "" Then writer.Write("<img src=""" & Attr(ResolveUrl(i.ImageUrl)) & """ alt="""" style=""border:0;vertical-align:middle"" /> ")
                writer.Write(HttpUtility.HtmlEncode(i.Text) & "</a>")
                If i.Items.Count > 0 Then RenderGroup(writer, i.Items, itemPath, String.Format("display:none;position:absolute;margin:{0}px 0 0 {1}px;padding:2px;background:#fff;color:#000;border:1px solid #999;white-space:nowrap", i.GroupSettings.OffsetY, i.GroupSettings.OffsetX))
                writer.Write("</li>")
            Next
            writer.Write("</ul>")
        End Sub

        Friend Shared Function Attr(value As String) As String
            Return HttpUtility.HtmlAttributeEncode(value)
        End Function
    End Class

End Namespace
