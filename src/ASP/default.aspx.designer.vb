Option Explicit On

Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Reflection
Imports System.Web
Imports System.Web.Compilation
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope>
    Public Class admin_securitygroups_default_aspx
        Inherits Global.admin_securitygroups_default

        Private Shared isInitialized As Boolean
        Private Shared stringResource As Object
        Private Shared fileDependencies As Object
        Private Shared setTraceDataMethod As MethodInfo = LoadTraceHelper("SetTraceData")
        Private Shared beginRenderTracingMethod As MethodInfo = LoadTraceHelper("BeginRenderTracing")
        Private Shared endRenderTracingMethod As MethodInfo = LoadTraceHelper("EndRenderTracing")

        Private Const PagePath As String = "/Passwordstate8/admin/securitygroups/default.aspx"

        <DebuggerNonUserCode>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/admin/securitygroups/default.aspx"
            If Not isInitialized Then
                stringResource = Me.ReadStringResource()
                Dim dependencies(1) As String
                dependencies(0) = "~/admin/securitygroups/default.aspx"
                dependencies(1) = "~/admin/securitygroups/default.aspx.vb"
                fileDependencies = GetWrappedFileDependencies(dependencies)
                isInitialized = True
            End If
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode>
        Private Function BuildControl2() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            SetTraceData(New Object() {literal, Nothing, 208, 68, True})
            Return literal
        End Function

        Private Shared Function LoadTraceHelper(helperName As String) As MethodInfo
            Dim helperType As Type = Type.GetType("Microsoft.WebTools.BrowserLink.Runtime.WebForms.TraceHelpers, Microsoft.WebTools.BrowserLink.Tracing, Version=16.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
            If helperType IsNot Nothing Then
                Return helperType.GetMethod(helperName)
            Else
                Return Nothing
            End If
        End Function

        Private Sub SetTraceData(parameters As Object())
            If setTraceDataMethod IsNot Nothing Then
                setTraceDataMethod.Invoke(Nothing, parameters)
            End If
        End Sub

        Private Sub BeginRenderTracing(parameters As Object())
            If beginRenderTracingMethod IsNot Nothing Then
                beginRenderTracingMethod.Invoke(Nothing, parameters)
            End If
        End Sub

        Private Sub EndRenderTracing(parameters As Object())
            If endRenderTracingMethod IsNot Nothing Then
                endRenderTracingMethod.Invoke(Nothing, parameters)
            End If
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl3() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            SetTraceData(New Object() {link, Nothing, 312, 81, False})
            Return link
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl4() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/Menu.Metro.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            SetTraceData(New Object() {link, Nothing, 395, 76, False})
            Return link
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl5() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-3.4.1.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8806.min.js""></script>" & vbCrLf)
            SetTraceData(New Object() {literal, Nothing, 471, 167, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl6() As HtmlTitle
            Dim title As New HtmlTitle()
            SetTraceData(New Object() {title, Nothing, 638, 15, False})
            Return title
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControllitHead() As Literal
            Dim literal As New Literal()
            litHead = literal
            literal.ID = "litHead"
            SetTraceData(New Object() {literal, Nothing, 655, 43, False})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl7() As Telerik.Web.UI.RadCodeBlock
            Dim codeBlock As New Telerik.Web.UI.RadCodeBlock()
            codeBlock.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderHeadCodeBlock))
            SetTraceData(New Object() {codeBlock, Nothing, 700, 980, False})
            Return codeBlock
        End Function

        Private Sub RenderHeadCodeBlock(writer As HtmlTextWriter, parameterContainer As Control)
            BeginRenderTracing(New Object() {writer, PagePath, 737, 349, True})
            Me.WriteUTF8ResourceString(writer, 0, 349, True)
            EndRenderTracing(New Object() {writer})
            BeginRenderTracing(New Object() {writer, PagePath, 1086, 131, False})
            writer.Write(Telerik.Web.SkinRegistrar.GetWebResourceUrl(Me.Page, GetType(Telerik.Web.UI.RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png"))
            EndRenderTracing(New Object() {writer})
            BeginRenderTracing(New Object() {writer, PagePath, 1217, 440, True})
            Me.WriteUTF8ResourceString(writer, 349, 440, True)
            EndRenderTracing(New Object() {writer})
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl8() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf &
                "<script type=""text/javascript"">" & vbCrLf &
                vbCrLf &
                "    function onGridMenuClicked(sender, eventArgs) {" & vbCrLf &
                "        var item = eventArgs.get_item();" & vbCrLf &
                vbCrLf &
                "        if (item.get_text() == 'Delete') {" & vbCrLf &
                "            var proceed = confirm(""Are you sure you want to delete the Security Group, and remove all access for its members which have been assigned to any Password Lists?"");" & vbCrLf &
                "            if (!proceed)" & vbCrLf &
                "                eventArgs.set_cancel(true);" & vbCrLf &
                "            else" & vbCrLf &
                "                displayPopupMessage(""Security Group Successfully Deleted"");" & vbCrLf &
                "        }" & vbCrLf &
                vbCrLf &
                "        if (item.get_text() == 'Reset Any Accepted UAPs For Members') {" & vbCrLf &
                "           displayPopupMessage(""UAP Acceptance Fields Successfully Reset"");" & vbCrLf &
                "        }" & vbCrLf &
                vbCrLf &
                "        if (item.get_text() == 'Manual Synchronization') {" & vbCrLf &
                "            sender.findItemByValue(""RootMenu"").close();" & vbCrLf &
                "            $("".popupmessage"", top.document).html('Synchronizing... Please wait...').fadeIn('slow');" & vbCrLf &
                "        }" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    function syncProcessComplete() {" & vbCrLf &
                "            $("".popupmessage"", top.document).html('Manual Synchronization Complete.');" & vbCrLf &
                "            top.showPopupMessage();  //Now display the message" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    function GridActionsIndexChanging(sender, eventArgs) {" & vbCrLf &
                "        var numberRecords = eventArgs.get_item().get_value()" & vbCrLf &
                vbCrLf &
                "        if (numberRecords == '0') {" & vbCrLf &
                "            var alertMessage = ""Are you sure you want to display All Records - this could cause slow page loading times depending on how many records there are to display?"";" & vbCrLf &
                "            var proceed = confirm(alertMessage);" & vbCrLf &
                "            if (!proceed)" & vbCrLf &
                "                eventArgs.set_cancel(true);" & vbCrLf &
                "        }" & vbCrLf &
                "    }" & vbCrLf &
                "</script>" & vbCrLf)
            SetTraceData(New Object() {literal, Nothing, 1738, 1623, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlRadCodeBlock1() As Telerik.Web.UI.RadCodeBlock
            Dim codeBlock As New Telerik.Web.UI.RadCodeBlock()
            RadCodeBlock1 = codeBlock
            codeBlock.ID = "RadCodeBlock1"
            Dim script As LiteralControl = BuildControl8()
            Dim parser As IParserAccessor = codeBlock
            parser.AddParsedSubObject(script)
            SetTraceData(New Object() {codeBlock, Nothing, 1682, 1702, False})
            Return codeBlock
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlHead1() As HtmlHead
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(BuildControl3())
            parser.AddParsedSubObject(BuildControl4())
            parser.AddParsedSubObject(BuildControl5())
            parser.AddParsedSubObject(BuildControl6())
            parser.AddParsedSubObject(BuildControllitHead())
            parser.AddParsedSubObject(BuildControl7())
            parser.AddParsedSubObject(BuildControlRadCodeBlock1())
            SetTraceData(New Object() {head, Nothing, 276, 3117, False})
            Return head
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl9() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    ")
            SetTraceData(New Object() {literal, Nothing, 3393, 14, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl10() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    ")
            SetTraceData(New Object() {literal, Nothing, 3439, 6, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlRadScriptManager1() As Telerik.Web.UI.RadScriptManager
            Dim scriptManager As New Telerik.Web.UI.RadScriptManager()
            RadScriptManager1 = scriptManager
            scriptManager.ID = "RadScriptManager1"
            scriptManager.AsyncPostBackTimeout = 3600
            SetTraceData(New Object() {scriptManager, Nothing, 3445, 119, False})
            Return scriptManager
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl11() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "     ")
            SetTraceData(New Object() {literal, Nothing, 3564, 7, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl15() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "RadGrid1"
            Return updated
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControl14(collection As Telerik.Web.UI.AjaxUpdatedControlsCollection)
            Dim updated As Telerik.Web.UI.AjaxUpdatedControl = BuildControl15()
            collection.Add(updated)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl13() As Telerik.Web.UI.AjaxSetting
            Dim setting As New Telerik.Web.UI.AjaxSetting()
            setting.AjaxControlID = "RadGrid1"
            BuildControl14(setting.UpdatedControls)
            Return setting
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControl12(collection As Telerik.Web.UI.AjaxSettingsCollection)
            Dim setting As Telerik.Web.UI.AjaxSetting = BuildControl13()
            collection.Add(setting)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControlRadAjaxManager1() As Telerik.Web.UI.RadAjaxManager
            Dim ajaxManager As New Telerik.Web.UI.RadAjaxManager()
            RadAjaxManager1 = ajaxManager
            ajaxManager.ApplyStyleSheetSkin(Me)
            ajaxManager.ID = "RadAjaxManager1"
            CType(ajaxManager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            BuildControl12(ajaxManager.AjaxSettings)
            SetTraceData(New Object() {ajaxManager, Nothing, 3571, 408, False})
            Return ajaxManager
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl16() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & vbCrLf & "    <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf & "        ")
            SetTraceData(New Object() {literal, Nothing, 3979, 74, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl17() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf & "            <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf & "         <div class=""title"">")
            SetTraceData(New Object() {literal, Nothing, 4153, 189, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlImage2() As Image
            Dim img As New Image()
            Image2 = img
            img.ApplyStyleSheetSkin(Me)
            img.ID = "Image2"
            img.ImageUrl = "~/images/black-security-groups-16.png"
            img.ImageAlign = ImageAlign.Baseline
            SetTraceData(New Object() {img, Nothing, 4342, 111, False})
            Return img
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl18() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;Security Groups</div> " & vbCrLf & "    <div class=""line"" style=""width: 180px;""></div> " & vbCrLf & "    ")
            SetTraceData(New Object() {literal, Nothing, 4453, 87, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlRadCodeBlock2() As Telerik.Web.UI.RadCodeBlock
            Dim codeBlock As New Telerik.Web.UI.RadCodeBlock()
            RadCodeBlock2 = codeBlock
            codeBlock.ID = "RadCodeBlock2"
            codeBlock.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderRadCodeBlock2))
            SetTraceData(New Object() {codeBlock, Nothing, 4540, 382, False})
            Return codeBlock
        End Function

        Private Sub RenderRadCodeBlock2(writer As HtmlTextWriter, parameterContainer As Control)
            BeginRenderTracing(New Object() {writer, PagePath, 4596, 6, True})
            writer.Write(vbCrLf & "    ")
            EndRenderTracing(New Object() {writer})
            BeginRenderTracing(New Object() {writer, PagePath, 4602, 76, False})
            If HttpContext.Current.Session("FormsBasedAuthentication") = True Then
                EndRenderTracing(New Object() {writer})
                BeginRenderTracing(New Object() {writer, PagePath, 4678, 86, True})
                writer.Write(vbCrLf & "        Listed below are all the Local Security Groups added to Passwordstate." & vbCrLf & "    ")
                EndRenderTracing(New Object() {writer})
                BeginRenderTracing(New Object() {writer, PagePath, 4764, 10, False})
            Else
                EndRenderTracing(New Object() {writer})
                BeginRenderTracing(New Object() {writer, PagePath, 4774, 107, True})
                writer.Write(vbCrLf & "        Listed below are all the Local and Active Directory Security Groups added to Passwordstate." & vbCrLf & "    ")
                EndRenderTracing(New Object() {writer})
                BeginRenderTracing(New Object() {writer, PagePath, 4881, 12, False})
            End If
            EndRenderTracing(New Object() {writer})
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl19() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    <br /><br />" & vbCrLf & "    " & vbCrLf & "    <table cellpadding=""0"" cellspacing=""0"" width=""100%"">" & vbCrLf & "    <tr>" & vbCrLf & "    <td style=""padding-bottom: 3px; float: right;"">" & vbCrLf & "        ")
            SetTraceData(New Object() {literal, Nothing, 4922, 155, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlImage3() As Image
            Dim img As New Image()
            Image3 = img
            img.ApplyStyleSheetSkin(Me)
            img.ID = "Image3"
            img.ImageUrl = "~/images/securitygroupslocal.png"
            img.ImageAlign = ImageAlign.NotSet
            img.Height = New Unit(12.0, UnitType.Pixel)
            img.Width = New Unit(12.0, UnitType.Pixel)
            SetTraceData(New Object() {img, Nothing, 5077, 131, False})
            Return img
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl20() As LiteralControl
            Dim literal As New LiteralControl(" Local Security Group" & vbCrLf & "        ")
            SetTraceData(New Object() {literal, Nothing, 5208, 31, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl21() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;&nbsp;")
            SetTraceData(New Object() {literal, Nothing, 5272, 12, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlImage4() As Image
            Dim img As New Image()
            Image4 = img
            img.ApplyStyleSheetSkin(Me)
            img.ID = "Image4"
            img.ImageUrl = "~/images/securitygroups.png"
            img.ImageAlign = ImageAlign.NotSet
            img.Height = New Unit(12.0, UnitType.Pixel)
            img.Width = New Unit(12.0, UnitType.Pixel)
            SetTraceData(New Object() {img, Nothing, 5284, 126, False})
            Return img
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl22() As LiteralControl
            Dim literal As New LiteralControl(" Active Directory Security Group")
            SetTraceData(New Object() {literal, Nothing, 5410, 32, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlAD_UI1() As HtmlGenericControl
            Dim span As New HtmlGenericControl("span")
            AD_UI1 = span
            span.ID = "AD_UI1"
            Dim parser As IParserAccessor = span
            parser.AddParsedSubObject(BuildControl21())
            parser.AddParsedSubObject(BuildControlImage4())
            parser.AddParsedSubObject(BuildControl22())
            SetTraceData(New Object() {span, Nothing, 5239, 210, False})
            Return span
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl23() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "      </td>" & vbCrLf & "    </tr>" & vbCrLf & "    </table>" & vbCrLf & "    " & vbCrLf & "     <!-- HierarchyLoadMode is required as part of MasterTableView so the expand/collapse images show for the Security Groups rows -->" & vbCrLf & "     ")
            SetTraceData(New Object() {literal, Nothing, 5449, 187, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl26() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        <!-- Don't need to see the following label - it's just there so we can test in the RadGrid1_PreRender method if we need to hide the expansion arrow image if there are no records -->" & vbCrLf & "        ")
            literal.TemplateControl = Me
            SetTraceData(New Object() {literal, Nothing, 11318, 201, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl27() As Label
            Dim idLabel As New Label()
            idLabel.TemplateControl = Me
            idLabel.ApplyStyleSheetSkin(Me)
            idLabel.ID = "Label1"
            idLabel.Visible = False
            AddHandler idLabel.DataBinding, AddressOf __DataBinding__control27
            SetTraceData(New Object() {idLabel, Nothing, 11519, 103, False})
            Return idLabel
        End Function

        Public Sub __DataBinding__control27(sender As Object, e As EventArgs)
            Dim target As Label = CType(sender, Label)
            Dim container As Telerik.Web.UI.GridItem = CType(target.BindingContainer, Telerik.Web.UI.GridItem)
            If Me.Page.GetDataItem() IsNot Nothing Then
                target.Text = Convert.ToString(Me.Eval("SecurityGroupID"), CultureInfo.CurrentCulture)
            End If
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl28() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        " & vbCrLf & "        ")
            literal.TemplateControl = Me
            SetTraceData(New Object() {literal, Nothing, 11622, 20, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl31() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "             " & vbCrLf & "                 <div style=""padding-left: 83px; padding-bottom: 5px;"">" & vbCrLf & "                     ")
            literal.TemplateControl = Me
            SetTraceData(New Object() {literal, Nothing, 11747, 111, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl32() As Image
            Dim img As New Image()
            img.TemplateControl = Me
            img.ApplyStyleSheetSkin(Me)
            img.ID = "SecurityGroupImage2"
            img.BorderWidth = New Unit(0.0, UnitType.Pixel)
            img.ImageUrl = "~/images/useraccount.png"
            CType(img, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle; width: 12px; height: 12px;")
            SetTraceData(New Object() {img, Nothing, 11858, 176, False})
            Return img
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl33() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(4, 3)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                     ")
            literal.SetStaticString(1, " " & vbCrLf & "                     ")
            literal.SetStaticString(2, " " & vbCrLf & "                     (")
            literal.SetStaticString(3, ") " & vbCrLf & "                     <br />" & vbCrLf & "                </div>" & vbCrLf & vbCrLf & "          ")
            AddHandler literal.DataBinding, AddressOf __DataBind__control33
            SetTraceData(New Object() {literal, Nothing, 12034, 304, False})
            Return literal
        End Function

        Public Sub __DataBind__control33(sender As Object, e As EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            target.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "FirstName")), CultureInfo.CurrentCulture))
            target.SetDataBoundString(1, Convert.ToString(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Surname")), CultureInfo.CurrentCulture))
            target.SetDataBoundString(2, Convert.ToString(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "UserID")), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl30(container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildControl31())
            parser.AddParsedSubObject(BuildControl32())
            parser.AddParsedSubObject(BuildControl33())
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl29() As Repeater
            Dim membersRepeater As New Repeater()
            membersRepeater.TemplateControl = Me
            membersRepeater.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildControl30))
            membersRepeater.ID = "Repeater1"
            membersRepeater.DataSourceID = "SqlDataSource2"
            SetTraceData(New Object() {membersRepeater, Nothing, 11642, 805, False})
            Return membersRepeater
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl34() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    ")
            literal.TemplateControl = Me
            SetTraceData(New Object() {literal, Nothing, 12447, 6, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControl25(container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildControl26())
            parser.AddParsedSubObject(BuildControl27())
            parser.AddParsedSubObject(BuildControl28())
            parser.AddParsedSubObject(BuildControl29())
            parser.AddParsedSubObject(BuildControl34())
        End Sub

        <DebuggerNonUserCode>
        Public Function __ExtractValues__control25(container As Control) As IOrderedDictionary
            Dim idLabel As Label = CType(container.FindControl("Label1"), Label)
            Dim values As New OrderedDictionary()
            If idLabel IsNot Nothing Then
                values("SecurityGroupID") = idLabel.Text
            End If
            Return values
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl38() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        ")
            literal.TemplateControl = Me
            SetTraceData(New Object() {literal, Nothing, 6553, 10, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl43() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Manage Members"
            item.ImageUrl = "~/images/black-user-accounts-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            SetTraceData(New Object() {item, Nothing, 7289, 145, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl44() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Manual Synchronization"
            item.ImageUrl = "~/images/black-sync-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            SetTraceData(New Object() {item, Nothing, 7464, 144, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl45() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Delete"
            item.ImageUrl = "~/images/black-delete-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            SetTraceData(New Object() {item, Nothing, 7638, 130, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControl42(collection As Telerik.Web.UI.RadMenuItemCollection)
            Dim manageItem As Telerik.Web.UI.RadMenuItem = BuildControl43()
            collection.Add(manageItem)
            Dim syncItem As Telerik.Web.UI.RadMenuItem = BuildControl44()
            collection.Add(syncItem)
            Dim deleteItem As Telerik.Web.UI.RadMenuItem = BuildControl45()
            collection.Add(deleteItem)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl41() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.GroupSettings.OffsetY = 2
            item.GroupSettings.OffsetX = 1
            item.PostBack = False
            CType(item, IAttributeAccessor).SetAttribute("style", "height:18px; margin-top: -2px; cursor: pointer;")
            item.ImageUrl = "~/images/action3.png"
            item.HoveredImageUrl = "~/images/action3_hover.png"
            item.ExpandedImageUrl = "~/images/action3_expanded.png"
            item.Value = "RootMenu"
            BuildControl42(item.Items)
            SetTraceData(New Object() {item, Nothing, 6937, 909, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControl40(collection As Telerik.Web.UI.RadMenuItemCollection)
            Dim rootItem As Telerik.Web.UI.RadMenuItem = BuildControl41()
            collection.Add(rootItem)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl39() As Telerik.Web.UI.RadMenu
            Dim menu As New Telerik.Web.UI.RadMenu()
            menu.TemplateControl = Me
            menu.ApplyStyleSheetSkin(Me)
            menu.ID = "RadMenu1"
            menu.Skin = "Metro"
            CType(menu, IAttributeAccessor).SetAttribute("style", "padding-left: 15px; z-index: 10;")
            menu.OnClientItemClicking = "onGridMenuClicked"
            menu.BorderColor = System.Drawing.Color.Transparent
            menu.BackColor = System.Drawing.Color.Transparent
            menu.ForeColor = System.Drawing.Color.Transparent
            menu.ClickToOpen = True
            menu.ExpandAnimation.Duration = 1
            menu.CollapseAnimation.Duration = 1
            BuildControl40(menu.Items)
            AddHandler menu.ItemClick, AddressOf RadMenu1_ItemClick
            SetTraceData(New Object() {menu, Nothing, 6563, 1341, False})
            Return menu
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl46() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "                    ")
            literal.TemplateControl = Me
            SetTraceData(New Object() {literal, Nothing, 7904, 22, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControl37(container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildControl38())
            parser.AddParsedSubObject(BuildControl39())
            parser.AddParsedSubObject(BuildControl46())
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl36() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildControl37), Nothing)
            column.UniqueName = "ActionsColumn"
            column.HeaderText = "Actions"
            column.AllowFiltering = False
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.Width = New Unit(60.0, UnitType.Pixel)
            Return column
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl49() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf __DataBind__control49
            SetTraceData(New Object() {literal, Nothing, 8384, 28, False})
            Return literal
        End Function

        Public Sub __DataBind__control49(sender As Object, e As EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim container As Telerik.Web.UI.GridItem = CType(target.BindingContainer, Telerik.Web.UI.GridItem)
            target.SetDataBoundString(0, Convert.ToString(Me.Eval("SecurityGroupID"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl48(container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildControl49())
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl50(style As TableItemStyle)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl47() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildControl48), Nothing)
            column.DataField = "SecurityGroupID"
            column.UniqueName = "SecurityGroupID"
            column.SortExpression = "SecurityGroupID"
            column.HeaderText = "SecurityGroupID"
            column.DataType = GetType(Integer)
            column.HeaderStyle.Width = New Unit(50.0, UnitType.Pixel)
            column.ItemStyle.Width = New Unit(50.0, UnitType.Pixel)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
            column.HeaderStyle.ForeColor = System.Drawing.Color.FromArgb(255, 51, 51)
            column.ItemStyle.ForeColor = System.Drawing.Color.FromArgb(255, 51, 51)
            column.Visible = False
            BuildControl50(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl53() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "            ")
            literal.TemplateControl = Me
            SetTraceData(New Object() {literal, Nothing, 8840, 14, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl54() As Image
            Dim img As New Image()
            img.TemplateControl = Me
            img.ApplyStyleSheetSkin(Me)
            img.ID = "SecurityGroupImage"
            img.BorderWidth = New Unit(0.0, UnitType.Pixel)
            CType(img, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle; width: 12px; height: 12px;")
            AddHandler img.DataBinding, AddressOf __DataBinding__control54
            SetTraceData(New Object() {img, Nothing, 8854, 290, False})
            Return img
        End Function

        Public Sub __DataBinding__control54(sender As Object, e As EventArgs)
            Dim target As Image = CType(sender, Image)
            Dim container As Telerik.Web.UI.GridItem = CType(target.BindingContainer, Telerik.Web.UI.GridItem)
            target.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "ADSecurityGroup") = "1", "~/images/securitygroups.png", "~/images/securitygroupslocal.png"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl55() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "             ")
            literal.TemplateControl = Me
            SetTraceData(New Object() {literal, Nothing, 9144, 15, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl57() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(1, 1)
            AddHandler literal.DataBinding, AddressOf __DataBind__control57
            SetTraceData(New Object() {literal, Nothing, 9364, 54, False})
            Return literal
        End Function

        Public Sub __DataBind__control57(sender As Object, e As EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim container As Telerik.Web.UI.GridItem = CType(target.BindingContainer, Telerik.Web.UI.GridItem)
            target.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("SecurityGroupName")), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl56() As LinkButton
            Dim button As New LinkButton()
            button.TemplateControl = Me
            button.ApplyStyleSheetSkin(Me)
            button.ID = "LinkButton1"
            button.CssClass = "GridHyperlink"
            button.CommandName = "EditSecurityGroup"
            Dim caption As DataBoundLiteralControl = BuildControl57()
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(caption)
            AddHandler button.DataBinding, AddressOf __DataBinding__control56
            SetTraceData(New Object() {button, Nothing, 9159, 276, False})
            Return button
        End Function

        Public Sub __DataBinding__control56(sender As Object, e As EventArgs)
            Dim target As LinkButton = CType(sender, LinkButton)
            Dim container As Telerik.Web.UI.GridItem = CType(target.BindingContainer, Telerik.Web.UI.GridItem)
            target.CommandArgument = Convert.ToString(String.Format("{0}¿{1}", Me.Eval("ADSecurityGroup"), Me.Eval("SecurityGroupID")), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl58() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(3, 2)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                ")
            literal.SetStaticString(1, vbCrLf & "                (")
            literal.SetStaticString(2, ")" & vbCrLf & "            ")
            AddHandler literal.DataBinding, AddressOf __DataBind__control58
            SetTraceData(New Object() {literal, Nothing, 9435, 277, False})
            Return literal
        End Function

        Public Sub __DataBind__control58(sender As Object, e As EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim container As Telerik.Web.UI.GridItem = CType(target.BindingContainer, Telerik.Web.UI.GridItem)
            target.SetDataBoundString(0, Convert.ToString(IIf(CBool(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "ADDomainNetBIOS").ToString() = "")), "", "(" & HttpUtility.HtmlEncode(Me.Eval("ADDomainNetBIOS").ToString()) & ")"), CultureInfo.CurrentCulture))
            target.SetDataBoundString(1, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("Members").ToString()), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl52(container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildControl53())
            parser.AddParsedSubObject(BuildControl54())
            parser.AddParsedSubObject(BuildControl55())
            parser.AddParsedSubObject(BuildControl56())
            parser.AddParsedSubObject(BuildControl58())
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl51() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildControl52), Nothing)
            column.UniqueName = "SecurityGroupName"
            column.DataField = "SecurityGroupName"
            column.SortExpression = "SecurityGroupName"
            column.FilterControlWidth = New Unit(200.0, UnitType.Pixel)
            column.HeaderText = "Security Group"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            Return column
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl61() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(2, 1)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "             ")
            literal.SetStaticString(1, vbCrLf & "             ")
            AddHandler literal.DataBinding, AddressOf __DataBind__control61
            SetTraceData(New Object() {literal, Nothing, 10067, 184, False})
            Return literal
        End Function

        Public Sub __DataBind__control61(sender As Object, e As EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim container As Telerik.Web.UI.GridItem = CType(target.BindingContainer, Telerik.Web.UI.GridItem)
            target.SetDataBoundString(0, Convert.ToString(IIf(CBool(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Description").ToString() = "")), "&nbsp;", HttpUtility.HtmlEncode(Me.Eval("Description").ToString())), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl60(container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildControl61())
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl62(style As TableItemStyle)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl59() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildControl60), Nothing)
            column.DataField = "Description"
            column.UniqueName = "Description"
            column.SortExpression = "Description"
            column.HeaderText = "Description"
            column.DataType = GetType(String)
            column.FilterControlWidth = New Unit(200.0, UnitType.Pixel)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            BuildControl62(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl65() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf __DataBind__control65
            SetTraceData(New Object() {literal, Nothing, 10560, 49, False})
            Return literal
        End Function

        Public Sub __DataBind__control65(sender As Object, e As EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim container As Telerik.Web.UI.GridItem = CType(target.BindingContainer, Telerik.Web.UI.GridItem)
            target.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("SiteLocation")), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl64(container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildControl65())
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl66(style As TableItemStyle)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl63() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildControl64), Nothing)
            column.DataField = "SiteLocation"
            column.UniqueName = "SiteLocation"
            column.SortExpression = "SiteLocation"
            column.HeaderText = "Site Location"
            column.DataType = GetType(String)
            BuildControl66(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl67() As Telerik.Web.UI.GridDateTimeColumn
            Dim column As New Telerik.Web.UI.GridDateTimeColumn()
            column.DataField = "ADSyncTime"
            column.HeaderText = "Last AD Sync"
            column.SortExpression = "ADSyncTime"
            column.UniqueName = "ADSyncTime"
            column.DataType = GetType(DateTime)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
            column.HeaderStyle.Width = New Unit(140.0, UnitType.Pixel)
            column.AllowFiltering = True
            Return column
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControl35(columns As Telerik.Web.UI.GridColumnCollection)
            columns.Add(BuildControl36())
            columns.Add(BuildControl47())
            columns.Add(BuildControl51())
            columns.Add(BuildControl59())
            columns.Add(BuildControl63())
            columns.Add(BuildControl67())
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControl70() As Telerik.Web.UI.GridRelationFields
            Dim fields As New Telerik.Web.UI.GridRelationFields()
            fields.DetailKeyField = "SecurityGroupID"
            fields.MasterKeyField = "SecurityGroupID"
            Return fields
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControl69(relation As Telerik.Web.UI.GridTableViewRelation)
            Dim fields As Telerik.Web.UI.GridRelationFields = BuildControl70()
            relation.Add(fields)
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl68(settings As Telerik.Web.UI.GridNestedViewSettings)
            settings.DataSourceID = "SqlDataSource2"
            BuildControl69(settings.ParentTableRelation)
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl24(tableView As Telerik.Web.UI.GridTableView)
            tableView.NestedViewTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildControl25), New ExtractTemplateValuesMethod(AddressOf __ExtractValues__control25))
            Dim keyNames(11) As String
            keyNames(0) = "SecurityGroupID"
            keyNames(1) = "SecurityGroupName"
            keyNames(2) = "ADSecurityGroup"
            keyNames(3) = "ADDomainNetBIOS"
            keyNames(4) = "ADSyncTime"
            keyNames(5) = "ObjectSID"
            keyNames(6) = "FQDN"
            keyNames(7) = "PAReadID"
            keyNames(8) = "ADDomainLDAP"
            keyNames(9) = "SiteID"
            keyNames(10) = "LDAP"
            keyNames(11) = "DomainControllerFQDN"
            tableView.DataKeyNames = keyNames
            Dim clientKeyNames(11) As String
            clientKeyNames(0) = "SecurityGroupID"
            clientKeyNames(1) = "SecurityGroupName"
            clientKeyNames(2) = "ADSecurityGroup"
            clientKeyNames(3) = "ADDomainNetBIOS"
            clientKeyNames(4) = "ADSyncTime"
            clientKeyNames(5) = "ObjectSID"
            clientKeyNames(6) = "FQDN"
            clientKeyNames(7) = "PAReadID"
            clientKeyNames(8) = "ADDomainLDAP"
            clientKeyNames(9) = "SiteID"
            clientKeyNames(10) = "LDAP"
            clientKeyNames(11) = "DomainControllerFQDN"
            tableView.ClientDataKeyNames = clientKeyNames
            tableView.HierarchyLoadMode = Telerik.Web.UI.GridChildLoadMode.ServerBind
            BuildControl35(tableView.Columns)
            BuildControl68(tableView.NestedViewSettings)
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl71(settings As Telerik.Web.UI.GridGroupingSettings)
            settings.CaseSensitive = False
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl73(selecting As Telerik.Web.UI.GridSelecting)
            selecting.AllowRowSelect = False
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl74(resizing As Telerik.Web.UI.GridResizing)
            resizing.AllowResizeToFit = True
            resizing.AllowColumnResize = True
            resizing.AllowRowResize = False
            resizing.ResizeGridOnColumnResize = False
            resizing.ClipCellContentOnResize = False
            resizing.EnableRealTimeResize = False
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl72(settings As Telerik.Web.UI.GridClientSettings)
            settings.AllowColumnsReorder = True
            settings.ReorderColumnsOnClient = False
            settings.ColumnsReorderMethod = Telerik.Web.UI.GridClientSettings.GridColumnsReorderMethod.Reorder
            settings.EnableRowHoverStyle = True
            BuildControl73(settings.Selecting)
            BuildControl74(settings.Resizing)
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl76(animation As Telerik.Web.UI.AnimationSettings)
            animation.Type = Telerik.Web.UI.AnimationType.OutQuint
            animation.Duration = 200
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildControl75(filterMenu As Telerik.Web.UI.GridFilterMenu)
            filterMenu.Skin = "Metro"
            filterMenu.EnableTheming = True
            BuildControl76(filterMenu.CollapseAnimation)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControlRadGrid1() As Telerik.Web.UI.RadGrid
            Dim grid As New Telerik.Web.UI.RadGrid()
            RadGrid1 = grid
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "RadGrid1"
            grid.AllowPaging = True
            grid.AllowSorting = True
            grid.Skin = "Metro"
            grid.AutoGenerateColumns = False
            CType(grid, IAttributeAccessor).SetAttribute("AllowColumnResize", "True")
            grid.ShowStatusBar = True
            grid.EnableLinqExpressions = False
            grid.PageSize = 10
            grid.PagerStyle.Mode = Telerik.Web.UI.GridPagerMode.NextPrevAndNumeric
            grid.AllowFilteringByColumn = True
            BuildControl24(grid.MasterTableView)
            BuildControl71(grid.GroupingSettings)
            BuildControl72(grid.ClientSettings)
            BuildControl75(grid.FilterMenu)
            SetTraceData(New Object() {grid, Nothing, 5636, 7499, False})
            Return grid
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl77() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & " ")
            SetTraceData(New Object() {literal, Nothing, 13135, 3, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl79() As Parameter
            Dim groupParameter As New Parameter()
            groupParameter.Name = "SecurityGroupID"
            Return groupParameter
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControl78(parameters As ParameterCollection)
            Dim groupParameter As Parameter = BuildControl79()
            parameters.Add(groupParameter)
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControlSqlDataSource2() As SqlDataSource
            Dim dataSource As New SqlDataSource()
            SqlDataSource2 = dataSource
            dataSource.ID = "SqlDataSource2"
            dataSource.ProviderName = "System.Data.SqlClient"
            dataSource.SelectCommand = "SELECT SecurityGroupsMembership.SecurityGroupID, UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.Surname FROM [UserAccounts] INNER JOIN [SecurityGroupsMembership] on SecurityGroupsMembership.UserID = UserAccounts.UserID WHERE SecurityGroupID=@SecurityGroupID ORDER BY FirstName, Surname"
            BuildControl78(dataSource.SelectParameters)
            dataSource.ConnectionString = Convert.ToString(ConnectionStringsExpressionBuilder.GetConnectionString("PasswordstateConnectionString"), CultureInfo.CurrentCulture)
            SetTraceData(New Object() {dataSource, Nothing, 13138, 633, False})
            Return dataSource
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl80() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    <div style=""margin-top: 8px;"">" & vbCrLf & "    ")
            SetTraceData(New Object() {literal, Nothing, 13771, 42, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl81() As LiteralControl
            Dim literal As New LiteralControl("Add Local Security Group")
            SetTraceData(New Object() {literal, Nothing, 13963, 24, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlAddLocalSGButton() As LinkButton
            Dim button As New LinkButton()
            AddLocalSGButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "AddLocalSGButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Add a Local Security Group to Passwordstate"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildControl81())
            SetTraceData(New Object() {button, Nothing, 13813, 191, False})
            Return button
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl82() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    ")
            SetTraceData(New Object() {literal, Nothing, 14004, 19, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl83() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        ")
            SetTraceData(New Object() {literal, Nothing, 14056, 10, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl84() As LiteralControl
            Dim literal As New LiteralControl("Add AD Security Group")
            SetTraceData(New Object() {literal, Nothing, 14211, 21, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlAddADSGButton() As LinkButton
            Dim button As New LinkButton()
            AddADSGButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "AddADSGButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Add an AD Security Group to Passwordstate"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildControl84())
            SetTraceData(New Object() {button, Nothing, 14066, 183, False})
            Return button
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl85() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "        ")
            SetTraceData(New Object() {literal, Nothing, 14249, 23, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl86() As LiteralControl
            Dim literal As New LiteralControl("Toggle ID Column Visibility")
            SetTraceData(New Object() {literal, Nothing, 14446, 27, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlToggleIDsButton() As LinkButton
            Dim button As New LinkButton()
            ToggleIDsButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ToggleIDsButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Show/Hide the SecurityGroupID values for each of the Security Groups"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildControl86())
            SetTraceData(New Object() {button, Nothing, 14272, 218, False})
            Return button
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl87() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "        ")
            SetTraceData(New Object() {literal, Nothing, 14490, 23, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl88() As LiteralControl
            Dim literal As New LiteralControl("Debug AD Security Groups")
            SetTraceData(New Object() {literal, Nothing, 14694, 24, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlDebugGroupMembershipButton() As LinkButton
            Dim button As New LinkButton()
            DebugGroupMembershipButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "DebugGroupMembershipButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Enumerate Members of a Security Group with additional debug info"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildControl88())
            SetTraceData(New Object() {button, Nothing, 14513, 222, False})
            Return button
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl89() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "        ")
            SetTraceData(New Object() {literal, Nothing, 14735, 23, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl90() As LiteralControl
            Dim literal As New LiteralControl("Debug AD Sync Data")
            SetTraceData(New Object() {literal, Nothing, 14913, 18, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlDebugSyncDataButton() As LinkButton
            Dim button As New LinkButton()
            DebugSyncDataButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "DebugSyncDataButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Show debug data for scheduled AD sync process"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildControl90())
            SetTraceData(New Object() {button, Nothing, 14758, 190, False})
            Return button
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl91() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    ")
            SetTraceData(New Object() {literal, Nothing, 14948, 19, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlAD_UI2() As HtmlGenericControl
            Dim span As New HtmlGenericControl("span")
            AD_UI2 = span
            span.ID = "AD_UI2"
            Dim parser As IParserAccessor = span
            parser.AddParsedSubObject(BuildControl83())
            parser.AddParsedSubObject(BuildControlAddADSGButton())
            parser.AddParsedSubObject(BuildControl85())
            parser.AddParsedSubObject(BuildControlToggleIDsButton())
            parser.AddParsedSubObject(BuildControl87())
            parser.AddParsedSubObject(BuildControlDebugGroupMembershipButton())
            parser.AddParsedSubObject(BuildControl89())
            parser.AddParsedSubObject(BuildControlDebugSyncDataButton())
            parser.AddParsedSubObject(BuildControl91())
            SetTraceData(New Object() {span, Nothing, 14023, 951, False})
            Return span
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl92() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    ")
            SetTraceData(New Object() {literal, Nothing, 14974, 6, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl93() As LiteralControl
            Dim literal As New LiteralControl("Clone Permissions")
            SetTraceData(New Object() {literal, Nothing, 15131, 17, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlClonePermissionsButton() As LinkButton
            Dim button As New LinkButton()
            ClonePermissionsButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ClonePermissionsButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Clone Permissions for a Security Group"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildControl93())
            SetTraceData(New Object() {button, Nothing, 14980, 185, False})
            Return button
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl94() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    ")
            SetTraceData(New Object() {literal, Nothing, 15165, 19, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl95() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        ")
            SetTraceData(New Object() {literal, Nothing, 15245, 10, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl97() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Grid Layout Actions..."
            item.Font.Italic = True
            SetTraceData(New Object() {item, Nothing, 15451, 76, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl98() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Save Grid Layout"
            item.Value = "Save"
            item.ImageUrl = "/images/black-save-16.png"
            SetTraceData(New Object() {item, Nothing, 15541, 101, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl99() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 10 Records"
            item.Value = "10"
            item.ImageUrl = "/images/black-bars-10-16.png"
            SetTraceData(New Object() {item, Nothing, 15656, 105, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl100() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 20 Records"
            item.Value = "20"
            item.ImageUrl = "/images/black-bars-20-16.png"
            SetTraceData(New Object() {item, Nothing, 15775, 105, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl101() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 30 Records"
            item.Value = "30"
            item.ImageUrl = "/images/black-bars-30-16.png"
            SetTraceData(New Object() {item, Nothing, 15894, 105, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl102() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 40 Records"
            item.Value = "40"
            item.ImageUrl = "/images/black-bars-40-16.png"
            SetTraceData(New Object() {item, Nothing, 16013, 105, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl103() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 50 Records"
            item.Value = "50"
            item.ImageUrl = "/images/black-bars-50-16.png"
            SetTraceData(New Object() {item, Nothing, 16132, 105, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl104() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to All Records"
            item.Value = "0"
            item.ImageUrl = "/images/black-bars-all-16.png"
            SetTraceData(New Object() {item, Nothing, 16251, 106, False})
            Return item
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControl96(items As Telerik.Web.UI.RadComboBoxItemCollection)
            items.Add(BuildControl97())
            items.Add(BuildControl98())
            items.Add(BuildControl99())
            items.Add(BuildControl100())
            items.Add(BuildControl101())
            items.Add(BuildControl102())
            items.Add(BuildControl103())
            items.Add(BuildControl104())
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildControlGridActionsComboBox() As Telerik.Web.UI.RadComboBox
            Dim comboBox As New Telerik.Web.UI.RadComboBox()
            GridActionsComboBox = comboBox
            comboBox.ApplyStyleSheetSkin(Me)
            comboBox.ID = "GridActionsComboBox"
            comboBox.Skin = "Metro"
            comboBox.Width = New Unit(160.0, UnitType.Pixel)
            comboBox.AutoPostBack = True
            comboBox.OnClientSelectedIndexChanging = "GridActionsIndexChanging"
            BuildControl96(comboBox.Items)
            SetTraceData(New Object() {comboBox, Nothing, 15255, 1152, False})
            Return comboBox
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl105() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    ")
            SetTraceData(New Object() {literal, Nothing, 16407, 6, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlGridActions() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            GridActions = div
            div.ID = "GridActions"
            CType(div, IAttributeAccessor).SetAttribute("style", "display:inline;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(BuildControl95())
            parser.AddParsedSubObject(BuildControlGridActionsComboBox())
            parser.AddParsedSubObject(BuildControl105())
            SetTraceData(New Object() {div, Nothing, 15184, 1235, False})
            Return div
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl106() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "</div>" & vbCrLf & "            </div>" & vbCrLf & "        ")
            SetTraceData(New Object() {literal, Nothing, 16419, 50, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlMainPanel() As Telerik.Web.UI.RadAjaxPanel
            Dim panel As New Telerik.Web.UI.RadAjaxPanel()
            MainPanel = panel
            panel.ApplyStyleSheetSkin(Me)
            panel.ID = "MainPanel"
            panel.Width = New Unit(100.0, UnitType.Percentage)
            panel.Height = New Unit(100.0, UnitType.Percentage)
            panel.CssClass = "mainPanel"
            Dim parser As IParserAccessor = panel
            parser.AddParsedSubObject(BuildControl17())
            parser.AddParsedSubObject(BuildControlImage2())
            parser.AddParsedSubObject(BuildControl18())
            parser.AddParsedSubObject(BuildControlRadCodeBlock2())
            parser.AddParsedSubObject(BuildControl19())
            parser.AddParsedSubObject(BuildControlImage3())
            parser.AddParsedSubObject(BuildControl20())
            parser.AddParsedSubObject(BuildControlAD_UI1())
            parser.AddParsedSubObject(BuildControl23())
            parser.AddParsedSubObject(BuildControlRadGrid1())
            parser.AddParsedSubObject(BuildControl77())
            parser.AddParsedSubObject(BuildControlSqlDataSource2())
            parser.AddParsedSubObject(BuildControl80())
            parser.AddParsedSubObject(BuildControlAddLocalSGButton())
            parser.AddParsedSubObject(BuildControl82())
            parser.AddParsedSubObject(BuildControlAD_UI2())
            parser.AddParsedSubObject(BuildControl92())
            parser.AddParsedSubObject(BuildControlClonePermissionsButton())
            parser.AddParsedSubObject(BuildControl94())
            parser.AddParsedSubObject(BuildControlGridActions())
            parser.AddParsedSubObject(BuildControl106())
            SetTraceData(New Object() {panel, Nothing, 4053, 12439, False})
            Return panel
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl107() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        <!-- popupmessage is used to display a message from the bottom of the screen informing the user of certain progress to their actions -->" & vbCrLf & "        " & vbCrLf & "    </div>" & vbCrLf & "    ")
            SetTraceData(New Object() {literal, Nothing, 16492, 174, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControlform1() As HtmlForm
            Dim form As New HtmlForm()
            form1 = form
            form.ID = "form1"
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(BuildControl10())
            parser.AddParsedSubObject(BuildControlRadScriptManager1())
            parser.AddParsedSubObject(BuildControl11())
            parser.AddParsedSubObject(BuildControlRadAjaxManager1())
            parser.AddParsedSubObject(BuildControl16())
            parser.AddParsedSubObject(BuildControlMainPanel())
            parser.AddParsedSubObject(BuildControl107())
            SetTraceData(New Object() {form, Nothing, 3407, 13266, False})
            Return form
        End Function

        <DebuggerNonUserCode>
        Private Function BuildControl108() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>")
            SetTraceData(New Object() {literal, Nothing, 16673, 18, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControlTree(pageControl As admin_securitygroups_default_aspx)
            pageControl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            InitializeCulture()
            Dim parser As IParserAccessor = pageControl
            parser.AddParsedSubObject(BuildControl2())
            parser.AddParsedSubObject(BuildControlHead1())
            parser.AddParsedSubObject(BuildControl9())
            parser.AddParsedSubObject(BuildControlform1())
            parser.AddParsedSubObject(BuildControl108())
        End Sub

        <DebuggerNonUserCode>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(stringResource, 0)
            BuildControlTree(Me)
            AddWrappedFileDependencies(fileDependencies)
            Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 293439673
        End Function

        <DebuggerNonUserCode>
        Public Overrides Sub ProcessRequest(context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
