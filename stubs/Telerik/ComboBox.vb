' Stands in for the commercial ASP.NET AJAX combo box control (namespace Telerik.Web.UI): a plain <select>. With
' AutoPostBack a change calls the page's client handler (which may cancel), then posts the page back.
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Class RadComboBoxItem
        Inherits WebControl

        Private _value As String

        Public Property Text As String = ""
        Public Property ImageUrl As String = ""

        ' An item without a value answers its text.
        Public Property Value As String
            Get
                Return If(String.IsNullOrEmpty(_value), Text, _value)
            End Get
            Set(value As String)
                _value = value
            End Set
        End Property
    End Class

    Public Class RadComboBoxItemCollection
        Inherits List(Of RadComboBoxItem)
    End Class

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Private Const Script As String =
            "function rcbChange(s,fn,id){var v=s.value,c=false;if(window[fn])window[fn](s,{get_item:function(){return{get_value:function(){return v}," &
            "get_text:function(){return s.options[s.selectedIndex].text}}},set_cancel:function(b){c=b}});if(c)s.value=s.getAttribute('data-value');else __doPostBack(id,'')}"

        Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

        Public ReadOnly Property Items As New RadComboBoxItemCollection
        ''' <summary>
        ''' Held only: no skin is applied here, unlike the real control, whose Skin sets its look.
        ''' </summary>
        Public Property Skin As String
        Public Property AutoPostBack As Boolean
        Public Property OnClientSelectedIndexChanging As String = ""

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
        End Sub

        Public Property SelectedIndex As Integer
            Get
                Return If(ViewState("SelectedIndex"), 0)
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        Public Property SelectedValue As String
            Get
                Return If(SelectedIndex >= 0 AndAlso SelectedIndex < Items.Count, Items(SelectedIndex).Value, "")
            End Get
            Set(value As String)
                SelectedIndex = Items.FindIndex(Function(i) i.Value = value)
            End Set
        End Property

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim index = Items.FindIndex(Function(i) i.Value = postCollection(postDataKey))
            If index < 0 OrElse index = SelectedIndex Then Return False
            SelectedIndex = index
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.RegisterClientScriptBlock(GetType(RadComboBox), "RadComboBox", Script, True)
            Page.ClientScript.GetPostBackEventReference(Me, "")
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute("data-value", SelectedValue)
            ' The page's client handler gets the select element as sender and an argument with
            ' only get_item (get_value, get_text) and set_cancel, and it runs only when
            ' AutoPostBack is set; the real control passes its client-side object and raises this
            ' event whether or not it posts back.
            If AutoPostBack Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, String.Format("rcbChange(this,'{0}','{1}')", OnClientSelectedIndexChanging, UniqueID))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For n = 0 To Items.Count - 1
                Dim i = Items(n)
                Dim style = If(i.Font.Italic, "font-style:italic;", "") & If(i.ImageUrl = "", "", "padding-left:20px;background:url(" & ResolveUrl(i.ImageUrl) & ") no-repeat left center")
                writer.Write(String.Format("<option value=""{0}"" style=""{1}""{2}>{3}</option>", RadMenu.Attr(i.Value), RadMenu.Attr(style), If(n = SelectedIndex, " selected=""selected""", ""), HttpUtility.HtmlEncode(i.Text)))
            Next
        End Sub
    End Class

End Namespace
