' Stands in for the commercial ASP.NET AJAX controls' script manager, ajax manager, ajax panel, code block and skin
' registrar (namespaces Telerik.Web.UI and Telerik.Web). Full postbacks only: nothing here updates part of a page.
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web

    Public Class SkinRegistrar
        Public Shared Function GetWebResourceUrl(page As Page, type As Type, name As String) As String
            Return page.ClientScript.GetWebResourceUrl(type, name)
        End Function
    End Class

End Namespace

Namespace Telerik.Web.UI

    Public Class RadScriptManager
        Inherits ScriptManager

        Public Sub New()
            EnablePartialRendering = False
        End Sub
    End Class

    ' Renders its children, or its render delegate when the page set one.
    Public Class RadCodeBlock
        Inherits Control
    End Class

    ' A div with the panel's Width, Height and CssClass.
    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
    End Class

    Public Class AjaxUpdatedControlsCollection
        Inherits List(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New AjaxUpdatedControlsCollection
    End Class

    Public Class AjaxSettingsCollection
        Inherits List(Of AjaxSetting)
    End Class

    Public Class RadAjaxManager
        Inherits WebControl

        Public ReadOnly Property AjaxSettings As New AjaxSettingsCollection

        ' Shows the message in the browser once the page has loaded.
        Public Sub Alert(message As String)
            Page.ClientScript.RegisterStartupScript(GetType(RadAjaxManager), "alert" & message.GetHashCode(), "alert(" & HttpUtility.JavaScriptStringEncode(message, True) & ");", True)
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub
    End Class

End Namespace
