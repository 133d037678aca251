' Builds the complete control tree of an administration page that lists password-reset users in a
' paged, sortable, filterable grid, with a search box and enrollment filter, two license-count
' labels, per-row action menus, and action links and combo boxes beneath the grid.
' FrameworkInitialize drives everything: it points the page at the shared string resource and then
' calls BuildControlTree, which calls the Build functions in markup order. Each Build function
' returns one configured control, and its parent adds it with AddParsedSubObject, so the order of
' those calls is the render order. The shared fields are filled by the first instance that finds
' initialized False and are reused by later instances. The grid's row templates fill themselves
' through DataBinding handlers that read UserID, FirstName, Surname, EmailAddress and Enrolled
' from the row being bound.
Imports System.Web
Imports System.Web.UI
Imports Telerik.Web.UI

Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Partial Public Class admin_passwordresetportal_users_default_aspx
        Inherits Global.admin_passwordresetportal_users_default
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Guards the one-time setup in the constructor. Because it is Shared, it is set once per
        ''' application domain, not once per request.
        ''' </summary>
        Private Shared initialized As Boolean
        ''' <summary>
        ''' Holds what ReadStringResource returns. FrameworkInitialize hands it to
        ''' SetStringResourcePointer, and the head render delegates later copy byte ranges out of it
        ''' with WriteUTF8ResourceString.
        ''' </summary>
        Private Shared stringResource As Object
        ''' <summary>
        ''' Holds the .aspx and code-behind paths in the wrapped form that
        ''' AddWrappedFileDependencies expects. It is filled once and added to the dependencies of
        ''' every instance in FrameworkInitialize.
        ''' </summary>
        Private Shared wrappedFileDependencies As Object

        ''' <summary>
        ''' Runs for every request. Only the work inside the initialized check is shared; the
        ''' virtual path and the script timeout are set on each instance.
        ''' </summary>
        Public Sub New()
            ' Set on every instance, outside the guarded block, because this is per-instance
            ' state; the shared fields below are not.
            Me.AppRelativeVirtualPath = "~/admin/passwordresetportal/users/default.aspx"
            If Not initialized Then
                stringResource = Me.ReadStringResource()
                ' In Visual Basic the bound is the upper index, so this array has two slots, 0 and
                ' 1, one for each path below.
                Dim dependencies(1) As String
                dependencies(0) = "~/admin/passwordresetportal/users/default.aspx"
                dependencies(1) = "~/admin/passwordresetportal/users/default.aspx.vb"
                wrappedFileDependencies = GetWrappedFileDependencies(dependencies)
                ' The flag is set only after both shared fields are assigned. If
                ' ReadStringResource or GetWrappedFileDependencies throws, the flag stays False
                ' and the next instance tries the setup again.
                initialized = True
            End If
            ' This sits outside the one-time block because the timeout belongs to the current
            ' request's server object; the value is in seconds.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' With automatic event wiring off, methods are not hooked to page events by their names.
        ''' Handlers have to be attached explicitly, as AddHandler does for the row menus below.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        Private Function BuildDocTypeLiteral() As LiteralControl
            ' Opens the html element. Only BuildClosingLiteral closes it, so the two literals must
            ' stay paired.
            Dim literal As New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            Return literal
        End Function

        Private Function BuildStylesheetLink() As HtmlControls.HtmlLink
            Dim link As New HtmlControls.HtmlLink()
            ' The "~" prefix is resolved against the application root when the link renders, so
            ' the path holds even if the application sits in a virtual directory.
            link.Href = "~/App_Themes/stylesheet-8000.css"
            ' These two attributes have no typed property here, so they go through
            ' IAttributeAccessor and are rendered as written.
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        Private Function BuildMenuStylesheetLink() As HtmlControls.HtmlLink
            Dim link As New HtmlControls.HtmlLink()
            link.Href = "~/App_Themes/Menu.Metro.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        Private Function BuildScriptIncludesLiteral() As LiteralControl
            ' These paths start at the site root, not at "~". A LiteralControl renders its text
            ' unchanged, so they are not adjusted for a virtual directory.
            Dim literal As New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.9.1.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8000.min.js""></script>" & vbCrLf)
            Return literal
        End Function

        Private Function BuildPageTitle() As HtmlControls.HtmlTitle
            ' The title is created with no text, so it renders empty unless something sets its
            ' Text before rendering.
            Dim title As New HtmlControls.HtmlTitle()
            Return title
        End Function

        Private Function BuildLitHead() As WebControls.Literal
            Dim literal As New WebControls.Literal()
            ' Assigning the inherited field is what lets the code-behind reach this control; the
            ' field stays Nothing until this function runs. Every Build function that stores its
            ' control in a field follows the same pattern.
            litHead = literal
            literal.ID = "litHead"
            Return literal
        End Function

        ''' <summary>
        ''' This block gets no ID and no field, so nothing reaches it by name. Its output comes
        ''' entirely from the render delegate set below.
        ''' </summary>
        Private Function BuildHeadCodeBlock() As RadCodeBlock
            Dim codeBlock As New RadCodeBlock()
            codeBlock.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderHeadCodeBlock))
            Return codeBlock
        End Function

        Private Sub RenderHeadCodeBlock(ByVal writer As HtmlTextWriter, ByVal parameterContainer As Control)
            ' The slices are given as offset and byte count. The first covers bytes 0 to 347 and
            ' the second starts at 348 and covers 440 bytes, ending at 787. Between them goes an
            ' image URL that is computed at render time.
            Me.WriteUTF8ResourceString(writer, 0, 348, True)
            ' The URL is resolved from the assembly that holds RadGrid at render time, so it
            ' follows whatever assembly is actually deployed instead of being a fixed path.
            writer.Write(Telerik.Web.SkinRegistrar.GetWebResourceUrl(Me.Page, GetType(RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png"))
            Me.WriteUTF8ResourceString(writer, 348, 440, True)
        End Sub

        ''' <summary>
        ''' Rendering through a delegate writes RadAjaxManager1's real ClientID into the script each
        ''' time the page renders. The head is built before the form, so RadAjaxManager1 is still
        ''' Nothing when this function runs. It is set by the time rendering starts.
        ''' </summary>
        Private Function BuildRadCodeBlock1() As RadCodeBlock
            Dim codeBlock As New RadCodeBlock()
            RadCodeBlock1 = codeBlock
            codeBlock.ID = "RadCodeBlock1"
            codeBlock.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderRadCodeBlock1))
            Return codeBlock
        End Function

        Private Sub RenderRadCodeBlock1(ByVal writer As HtmlTextWriter, ByVal parameterContainer As Control)
            ' Continues the resource where the head block stopped: 788 plus 1312 ends at byte
            ' 2099, and the next slice starts at 2100 and covers 1754 bytes. The same ClientID is
            ' written after each slice, so changing either offset means shifting the ranges that
            ' follow.
            Me.WriteUTF8ResourceString(writer, 788, 1312, True)
            writer.Write(RadAjaxManager1.ClientID)
            Me.WriteUTF8ResourceString(writer, 2100, 1754, True)
            writer.Write(RadAjaxManager1.ClientID)
            ' The leading quote and parenthesis close what the preceding text opened around the
            ' ClientID, so this string must stay matched with the resource slice written before
            ' it.
            writer.Write(""").ajaxRequest();" & vbCrLf & "    }" & vbCrLf & "</script>" & vbCrLf)
        End Sub

        ''' <summary>
        ''' The children added below render in the order they are added: stylesheets, script
        ''' includes, title, the litHead literal, then the two script blocks.
        ''' </summary>
        Private Function BuildHead1() As HtmlControls.HtmlHead
            Dim head As New HtmlControls.HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            ' AddParsedSubObject appends to the control's Controls collection in call order. This
            ' is the same mechanism the markup parser uses, which is why every container in this
            ' class is filled through it.
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(BuildStylesheetLink())
            parser.AddParsedSubObject(BuildMenuStylesheetLink())
            parser.AddParsedSubObject(BuildScriptIncludesLiteral())
            parser.AddParsedSubObject(BuildPageTitle())
            parser.AddParsedSubObject(BuildLitHead())
            parser.AddParsedSubObject(BuildHeadCodeBlock())
            parser.AddParsedSubObject(BuildRadCodeBlock1())
            Return head
        End Function

        Private Function BuildBodyOpenLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    ")
            Return literal
        End Function

        Private Function BuildFormLeadLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    ")
            Return literal
        End Function

        ''' <summary>
        ''' The script manager has to come before any AJAX control in the form. BuildForm1 therefore
        ''' adds it ahead of RadAjaxManager1 and MainPanel.
        ''' </summary>
        Private Function BuildRadScriptManager1() As RadScriptManager
            Dim manager As New RadScriptManager()
            RadScriptManager1 = manager
            manager.ID = "RadScriptManager1"
            ' The value is in seconds, so a partial postback may run for up to one hour before the
            ' client gives up.
            manager.AsyncPostBackTimeout = 3600
            Return manager
        End Function

        Private Function BuildScriptManagerTrailLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    ")
            Return literal
        End Function

        Private Sub BuildAjaxClientEvents(ByVal clientEvents As AjaxClientEvents)
            ' Only the function name is set here. A client function called onRequestStart must
            ' exist in the page's script, or AJAX requests fail on the client.
            clientEvents.OnRequestStart = "onRequestStart"
        End Sub

        Private Function BuildManagerUpdatedGrid() As AjaxUpdatedControl
            Dim updated As New AjaxUpdatedControl()
            updated.ControlID = "RadGrid1"
            ' Inline mode wraps the updated control in a span instead of a div. This keeps the
            ' refreshed grid and labels in the flow of the text around them.
            updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
            Return updated
        End Function

        Private Function BuildManagerUpdatedTotalCount() As AjaxUpdatedControl
            Dim updated As New AjaxUpdatedControl()
            updated.ControlID = "TotalLicenseCount"
            updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
            Return updated
        End Function

        Private Function BuildManagerUpdatedAvailableCount() As AjaxUpdatedControl
            Dim updated As New AjaxUpdatedControl()
            updated.ControlID = "AvailableLicenseCount"
            updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
            Return updated
        End Function

        ''' <summary>
        ''' When RadAjaxManager1 starts a request, which happens when the script block above calls
        ''' ajaxRequest, the grid and both license counts are all re-rendered.
        ''' </summary>
        Private Sub BuildManagerUpdatedControls(ByVal updatedControls As AjaxUpdatedControlsCollection)
            updatedControls.Add(BuildManagerUpdatedGrid())
            updatedControls.Add(BuildManagerUpdatedTotalCount())
            updatedControls.Add(BuildManagerUpdatedAvailableCount())
        End Sub

        Private Function BuildManagerAjaxSetting() As AjaxSetting
            Dim setting As New AjaxSetting()
            ' A setting is keyed by the control that starts the request. Its UpdatedControls list
            ' names what is re-rendered when that control posts back.
            setting.AjaxControlID = "RadAjaxManager1"
            BuildManagerUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        Private Function BuildGridUpdatedGrid() As AjaxUpdatedControl
            Dim updated As New AjaxUpdatedControl()
            ' Unlike the manager's entry for the same grid, this one keeps the default render
            ' mode, so a grid-started update wraps the grid in a block element.
            updated.ControlID = "RadGrid1"
            Return updated
        End Function

        Private Function BuildGridUpdatedTotalCount() As AjaxUpdatedControl
            Dim updated As New AjaxUpdatedControl()
            updated.ControlID = "TotalLicenseCount"
            updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
            Return updated
        End Function

        Private Function BuildGridUpdatedAvailableCount() As AjaxUpdatedControl
            Dim updated As New AjaxUpdatedControl()
            updated.ControlID = "AvailableLicenseCount"
            updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
            Return updated
        End Function

        Private Sub BuildGridUpdatedControls(ByVal updatedControls As AjaxUpdatedControlsCollection)
            updatedControls.Add(BuildGridUpdatedGrid())
            updatedControls.Add(BuildGridUpdatedTotalCount())
            updatedControls.Add(BuildGridUpdatedAvailableCount())
        End Sub

        ''' <summary>
        ''' Paging, sorting, filtering and the row menus all post back through the grid. Each of
        ''' those refreshes the grid and both license counts together, so the counts never lag
        ''' behind a deletion made from a row.
        ''' </summary>
        Private Function BuildGridAjaxSetting() As AjaxSetting
            Dim setting As New AjaxSetting()
            setting.AjaxControlID = "RadGrid1"
            BuildGridUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        Private Function BuildSearchUpdatedMainPanel() As AjaxUpdatedControl
            Dim updated As New AjaxUpdatedControl()
            ' MainPanel contains the search area, the counts, the grid and the buttons, so a
            ' search re-renders all of them at once.
            updated.ControlID = "MainPanel"
            updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
            Return updated
        End Function

        Private Sub BuildSearchUpdatedControls(ByVal updatedControls As AjaxUpdatedControlsCollection)
            updatedControls.Add(BuildSearchUpdatedMainPanel())
        End Sub

        Private Function BuildSearchAjaxSetting() As AjaxSetting
            Dim setting As New AjaxSetting()
            setting.AjaxControlID = "SearchButton"
            BuildSearchUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        Private Function BuildExportUpdatedGrid() As AjaxUpdatedControl
            Dim updated As New AjaxUpdatedControl()
            updated.ControlID = "RadGrid1"
            Return updated
        End Function

        Private Sub BuildExportUpdatedControls(ByVal updatedControls As AjaxUpdatedControlsCollection)
            updatedControls.Add(BuildExportUpdatedGrid())
        End Sub

        ''' <summary>
        ''' An export refreshes only the grid, and the license counts keep their current text.
        ''' </summary>
        Private Function BuildExportAjaxSetting() As AjaxSetting
            Dim setting As New AjaxSetting()
            setting.AjaxControlID = "ExportButton"
            BuildExportUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        ''' <summary>
        ''' Each setting is independent and is looked up by AjaxControlID. Reordering the four calls
        ''' changes nothing, but a duplicate AjaxControlID would give one initiator two entries.
        ''' </summary>
        Private Sub BuildAjaxSettings(ByVal settings As AjaxSettingsCollection)
            settings.Add(BuildManagerAjaxSetting())
            settings.Add(BuildGridAjaxSetting())
            settings.Add(BuildSearchAjaxSetting())
            settings.Add(BuildExportAjaxSetting())
        End Sub

        Private Function BuildRadAjaxManager1() As RadAjaxManager
            Dim ajaxManager As New RadAjaxManager()
            RadAjaxManager1 = ajaxManager
            ' Theme skin properties are applied first, so the explicit values set after this line
            ' override the skin. Each control in this class calls ApplyStyleSheetSkin before its
            ' own settings for the same reason.
            ajaxManager.ApplyStyleSheetSkin(Me)
            ajaxManager.ID = "RadAjaxManager1"
            ' This is written as a plain attribute through IAttributeAccessor, not as a typed
            ' property. It is separate from the typed timeout set on RadScriptManager1.
            DirectCast(ajaxManager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            BuildAjaxClientEvents(ajaxManager.ClientEvents)
            BuildAjaxSettings(ajaxManager.AjaxSettings)
            Return ajaxManager
        End Function

        Private Function BuildOuterContainerLiteral() As LiteralControl
            ' Opens the outer page div outside MainPanel. BuildFormTrailLiteral closes it, so the
            ' HTML inside the panel stays balanced by itself even when AJAX replaces only the
            ' panel.
            Dim literal As New LiteralControl(vbCrLf & vbCrLf & " <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf & "        ")
            Return literal
        End Function

        Private Function BuildInnerContainerLiteral() As LiteralControl
            ' Opens three divs inside the panel. The title div is closed by
            ' BuildSearchIntroLiteral, and the other two are closed by BuildMainPanelTrailLiteral
            ' together with the margin div that BuildGridActionsLeadLiteral opens.
            Dim literal As New LiteralControl(vbCrLf & "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf & "            <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf & "         <div class=""title"">")
            Return literal
        End Function

        Private Function BuildImage2() As WebControls.Image
            Dim img As New WebControls.Image()
            Image2 = img
            img.ApplyStyleSheetSkin(Me)
            img.ID = "Image2"
            img.ImageUrl = "~/images/black-user-accounts-16.png"
            img.ImageAlign = WebControls.ImageAlign.Baseline
            Return img
        End Function

        Private Function BuildSearchIntroLiteral() As LiteralControl
            ' Begins by closing the title div opened in BuildInnerContainerLiteral, then opens the
            ' fieldset and table that hold the search controls.
            Dim literal As New LiteralControl("&nbsp;User Account Management</div> " & vbCrLf &
                "    <div class=""line"" style=""width: 260px;""></div> " & vbCrLf &
                "    Listed below are all users who can use the Password Reset module in Passwordstate." & vbCrLf &
                "    <br /><br />" & vbCrLf &
                "    <fieldset style=""width: 640px;"">" & vbCrLf &
                "        <legend>User Search and Filtering</legend>" & vbCrLf &
                "        <div style=""padding-top: 15px; padding-left: 5px;"">" & vbCrLf &
                vbCrLf &
                "        <table style=""border: 0px;"">" & vbCrLf &
                "            <tr>" & vbCrLf &
                "                <td style=""vertical-align: top;"">" & vbCrLf &
                "                    User Search:&nbsp;")
            Return literal
        End Function

        Private Function BuildUserSearch() As WebControls.TextBox
            Dim textBox As New WebControls.TextBox()
            UserSearch = textBox
            textBox.ApplyStyleSheetSkin(Me)
            textBox.ID = "UserSearch"
            textBox.Width = New WebControls.Unit(180.0, WebControls.UnitType.Pixel)
            ' MaxLength only renders a maxlength attribute for the browser; the TextBox does not
            ' shorten or reject longer posted values.
            textBox.MaxLength = 100
            ' On Enter (key code 13) it calls the client function performSearch and returns false.
            ' Returning false stops the browser's default submit, so Enter runs the search instead
            ' of submitting the whole form.
            DirectCast(textBox, IAttributeAccessor).SetAttribute("onkeydown", "if (event.keyCode == 13) { performSearch(); return false; }")
            Return textBox
        End Function

        Private Function BuildAfterUserSearchLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf &
                "                </td>" & vbCrLf &
                "                <td style=""vertical-align: top; width: 10px;"">&nbsp;</td>" & vbCrLf &
                "                <td style=""vertical-align: top;"">" & vbCrLf &
                "                    ")
            Return literal
        End Function

        Private Function BuildAllUsersItem() As WebControls.ListItem
            Dim item As New WebControls.ListItem()
            ' The code-behind reads the value, not the text: choosing Not Enrolled posts "2", and
            ' the default, All Users, posts "0".
            item.Value = "0"
            item.Selected = True
            item.Text = "All Users"
            Return item
        End Function

        Private Function BuildEnrolledItem() As WebControls.ListItem
            Dim item As New WebControls.ListItem()
            item.Value = "1"
            item.Text = "Enrolled"
            Return item
        End Function

        Private Function BuildNotEnrolledItem() As WebControls.ListItem
            Dim item As New WebControls.ListItem()
            item.Value = "2"
            item.Text = "Not Enrolled"
            Return item
        End Function

        ''' <summary>
        ''' The items are added in the same order their values run, so index and value match: 0, 1,
        ''' 2.
        ''' </summary>
        Private Sub BuildAccountStatusItems(ByVal items As WebControls.ListItemCollection)
            items.Add(BuildAllUsersItem())
            items.Add(BuildEnrolledItem())
            items.Add(BuildNotEnrolledItem())
        End Sub

        Private Function BuildAccountStatusFilter() As WebControls.RadioButtonList
            Dim list As New WebControls.RadioButtonList()
            AccountStatusFilter = list
            list.ApplyStyleSheetSkin(Me)
            list.ID = "AccountStatusFilter"
            list.RepeatDirection = WebControls.RepeatDirection.Horizontal
            list.Width = New WebControls.Unit(270.0, WebControls.UnitType.Pixel)
            BuildAccountStatusItems(list.Items)
            Return list
        End Function

        Private Function BuildAfterStatusFilterLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf &
                "                </td>" & vbCrLf &
                "                <td style=""vertical-align: top; width: 10px;"">&nbsp;</td>" & vbCrLf &
                "                <td style=""vertical-align: middle;"">" & vbCrLf &
                "                    ")
            Return literal
        End Function

        Private Function BuildSearchButton() As WebControls.LinkButton
            Dim button As New WebControls.LinkButton()
            SearchButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "SearchButton"
            button.CssClass = "stLink2"
            button.Text = "Search"
            ' Without validation the search postback goes through even if validators elsewhere on
            ' the page would fail.
            button.CausesValidation = False
            Return button
        End Function

        Private Function BuildAfterSearchLiteral() As LiteralControl
            ' Closes the table cell, the table, the padding div and the fieldset, then opens the
            ' div that holds the two license counts. BuildAfterLicenseCountsLiteral closes that
            ' div.
            Dim literal As New LiteralControl(vbCrLf &
                "                </td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "        </table>" & vbCrLf &
                "        </div>" & vbCrLf &
                "    </fieldset>" & vbCrLf &
                "                <br /><br />" & vbCrLf &
                "    <div style=""padding-bottom: 5px;"">" & vbCrLf &
                "        ")
            Return literal
        End Function

        Private Function BuildImage1() As WebControls.Image
            Dim img As New WebControls.Image()
            Image1 = img
            img.ApplyStyleSheetSkin(Me)
            img.ID = "Image1"
            img.ImageUrl = "~/images/red-info-16.png"
            img.ImageAlign = WebControls.ImageAlign.AbsMiddle
            Return img
        End Function

        Private Function BuildTotalLicenseLabelLiteral() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;Total License Count: ")
            Return literal
        End Function

        Private Function BuildTotalLicenseCount() As WebControls.Label
            Dim label As New WebControls.Label()
            TotalLicenseCount = label
            label.ApplyStyleSheetSkin(Me)
            ' The AJAX settings name this ID, so changing it would stop the label from being
            ' refreshed after manager and grid requests.
            label.ID = "TotalLicenseCount"
            ' It starts empty, and its text comes only from code that sets it after construction.
            ' The same holds for AvailableLicenseCount.
            label.Text = ""
            label.Font.Bold = True
            Return label
        End Function

        Private Function BuildLicenseSeparatorLiteral() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;&nbsp;&nbsp;&nbsp;" & vbCrLf & "        ")
            Return literal
        End Function

        Private Function BuildImage3() As WebControls.Image
            Dim img As New WebControls.Image()
            Image3 = img
            img.ApplyStyleSheetSkin(Me)
            img.ID = "Image3"
            img.ImageUrl = "~/images/red-info-16.png"
            img.ImageAlign = WebControls.ImageAlign.AbsMiddle
            Return img
        End Function

        Private Function BuildAvailableLicenseLabelLiteral() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;Available License Count: ")
            Return literal
        End Function

        Private Function BuildAvailableLicenseCount() As WebControls.Label
            Dim label As New WebControls.Label()
            AvailableLicenseCount = label
            label.ApplyStyleSheetSkin(Me)
            ' This ID is also listed in the manager and grid AJAX settings and must stay in step
            ' with them.
            label.ID = "AvailableLicenseCount"
            label.Text = ""
            label.Font.Bold = True
            Return label
        End Function

        Private Function BuildAfterLicenseCountsLiteral() As LiteralControl
            Dim literal As New LiteralControl("            " & vbCrLf & "    </div>" & vbCrLf & "     ")
            Return literal
        End Function

        Private Function BuildActionsTemplateLeadLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        ")
            ' Template children are built once per row. Pointing TemplateControl at the page makes
            ' relative paths and data binding inside the row resolve against this page.
            literal.TemplateControl = Me
            Return literal
        End Function

        Private Function BuildDeleteMenuItem() As RadMenuItem
            ' No Value is set on any of the four sub-items, so the client and server click
            ' handlers can tell them apart only by Text or by position.
            Dim menuItem As New RadMenuItem()
            menuItem.ApplyStyleSheetSkin(Me)
            menuItem.FocusedCssClass = "BaseColor"
            ' The server click handler and onGridMenuClicked probably compare against this text,
            ' so renaming it can break both.
            menuItem.Text = "Delete"
            menuItem.ImageUrl = "~/images/black-delete-16.png"
            DirectCast(menuItem, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return menuItem
        End Function

        Private Function BuildEnrollmentEmail1MenuItem() As RadMenuItem
            Dim menuItem As New RadMenuItem()
            menuItem.ApplyStyleSheetSkin(Me)
            menuItem.FocusedCssClass = "BaseColor"
            menuItem.Text = "Send Enrollment Email 1"
            menuItem.ImageUrl = "~/images/black-email-templates-16.png"
            DirectCast(menuItem, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return menuItem
        End Function

        Private Function BuildEnrollmentEmail2MenuItem() As RadMenuItem
            Dim menuItem As New RadMenuItem()
            menuItem.ApplyStyleSheetSkin(Me)
            menuItem.FocusedCssClass = "BaseColor"
            menuItem.Text = "Send Enrollment Email 2"
            menuItem.ImageUrl = "~/images/black-email-templates-16.png"
            DirectCast(menuItem, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return menuItem
        End Function

        Private Function BuildEnrollmentEmail3MenuItem() As RadMenuItem
            Dim menuItem As New RadMenuItem()
            menuItem.ApplyStyleSheetSkin(Me)
            menuItem.FocusedCssClass = "BaseColor"
            menuItem.Text = "Send Enrollment Email 3"
            menuItem.ImageUrl = "~/images/black-email-templates-16.png"
            DirectCast(menuItem, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return menuItem
        End Function

        Private Sub BuildActionsSubItems(ByVal items As RadMenuItemCollection)
            items.Add(BuildDeleteMenuItem())
            items.Add(BuildEnrollmentEmail1MenuItem())
            items.Add(BuildEnrollmentEmail2MenuItem())
            items.Add(BuildEnrollmentEmail3MenuItem())
        End Sub

        Private Function BuildActionsRootMenuItem() As RadMenuItem
            Dim menuItem As New RadMenuItem()
            menuItem.ApplyStyleSheetSkin(Me)
            ' Shifts the drop-down group 1 pixel right and 2 pixels down from the action icon.
            menuItem.GroupSettings.OffsetY = 2
            menuItem.GroupSettings.OffsetX = 1
            ' Only the root is set not to post back, so opening the group stays on the client
            ' while each sub-item keeps its own postback setting.
            menuItem.PostBack = False
            DirectCast(menuItem, IAttributeAccessor).SetAttribute("style", "height:18px; margin-top: -2px; cursor: pointer;")
            menuItem.ImageUrl = "~/images/action3.png"
            menuItem.HoveredImageUrl = "~/images/action3_hover.png"
            menuItem.ExpandedImageUrl = "~/images/action3_expanded.png"
            ' The sub-items sit under this single root item, so the row shows just one icon, and
            ' clicking it opens the four actions.
            BuildActionsSubItems(menuItem.Items)
            Return menuItem
        End Function

        Private Sub BuildActionsMenuItems(ByVal items As RadMenuItemCollection)
            items.Add(BuildActionsRootMenuItem())
        End Sub

        Private Function BuildActionsMenu() As RadMenu
            Dim menu As New RadMenu()
            ' This menu lives inside a row template. GridItem is a naming container, so the ID
            ' RadMenu1 repeats in every row while each copy gets a distinct client ID.
            menu.TemplateControl = Me
            menu.ApplyStyleSheetSkin(Me)
            menu.ID = "RadMenu1"
            menu.Skin = "Metro"
            DirectCast(menu, IAttributeAccessor).SetAttribute("style", "padding-left: 15px; z-index: 10;")
            ' The client function runs before an item's click is processed, giving the page's
            ' script a chance to act on or stop the click before any postback.
            menu.OnClientItemClicking = "onGridMenuClicked"
            menu.BorderColor = System.Drawing.Color.Transparent
            menu.BackColor = System.Drawing.Color.Transparent
            menu.ForeColor = System.Drawing.Color.Transparent
            menu.ClickToOpen = True
            ' A duration of 1 millisecond makes opening and closing look instant while still going
            ' through the animation settings.
            menu.ExpandAnimation.Duration = 1
            menu.CollapseAnimation.Duration = 1
            BuildActionsMenuItems(menu.Items)
            ' Automatic wiring is off, so each row's menu has to be subscribed to the inherited
            ' handler here. Without this line, clicks on the sub-items would post back but reach
            ' no handler.
            AddHandler menu.ItemClick, AddressOf RadMenu1_ItemClick
            Return menu
        End Function

        Private Function BuildActionsTemplateTrailLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "                    ")
            literal.TemplateControl = Me
            Return literal
        End Function

        ''' <summary>
        ''' The template builder calls this once for every row it instantiates, passing the cell
        ''' container that receives the three controls.
        ''' </summary>
        Private Sub BuildActionsTemplate(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildActionsTemplateLeadLiteral())
            parser.AddParsedSubObject(BuildActionsMenu())
            parser.AddParsedSubObject(BuildActionsTemplateTrailLiteral())
        End Sub

        Private Function BuildActionsColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            ' Passing Nothing as the extract method means the template offers no two-way binding
            ' values back to the grid.
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildActionsTemplate), Nothing)
            column.UniqueName = "ActionsColumn"
            column.HeaderText = "Actions"
            column.AllowFiltering = False
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
            column.ItemStyle.Width = New WebControls.Unit(60.0, WebControls.UnitType.Pixel)
            Return column
        End Function

        ''' <summary>
        ''' Renders a checkbox in every row and in the header. BuildSelecting restricts row
        ''' selection to these checkboxes.
        ''' </summary>
        Private Function BuildClientSelectColumn() As GridClientSelectColumn
            Dim column As New GridClientSelectColumn()
            column.UniqueName = "ClientSelectColumn"
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.HeaderStyle.Width = New WebControls.Unit(30.0, WebControls.UnitType.Pixel)
            column.ItemStyle.Width = New WebControls.Unit(30.0, WebControls.UnitType.Pixel)
            Return column
        End Function

        Private Function BuildUserIDTemplateLeadLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "            ")
            literal.TemplateControl = Me
            Return literal
        End Function

        Private Function BuildUserIDText() As DataBoundLiteralControl
            ' The arguments are (static, bound) slot counts. No static string is set, so the
            ' control renders just the bound slot 0, the encoded UserID.
            Dim literal As New DataBoundLiteralControl(1, 1)
            AddHandler literal.DataBinding, AddressOf BindUserIDText
            Return literal
        End Function

        Public Sub BindUserIDText(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            ' The page's Eval reads from the data item of the row currently being bound, so this
            ' only works while the grid is data-binding its rows.
            literal.SetDataBoundString(0, HttpUtility.HtmlEncode(Eval("UserID")))
        End Sub

        Private Function BuildUserIDLinkButton() As WebControls.LinkButton
            Dim button As New WebControls.LinkButton()
            button.TemplateControl = Me
            button.ApplyStyleSheetSkin(Me)
            button.ID = "LinkButton1"
            button.CssClass = "GridHyperlink"
            ' A LinkButton's Command event bubbles up to the grid. The grid's item command
            ' handling receives "EditUser" with the UserID that BindUserIDLinkButton stored.
            button.CommandName = "EditUser"
            Dim parser As IParserAccessor = button
            ' The link's visible text is the bound literal, so it shows the same UserID that the
            ' command argument carries.
            parser.AddParsedSubObject(BuildUserIDText())
            ' This fires after the link and its child literal are in the row, so Eval sees the
            ' same data item that the literal does.
            AddHandler button.DataBinding, AddressOf BindUserIDLinkButton
            Return button
        End Function

        Public Sub BindUserIDLinkButton(ByVal sender As Object, ByVal e As EventArgs)
            Dim button As WebControls.LinkButton = CType(sender, WebControls.LinkButton)
            ' The argument is kept in view state, not written into the markup, so the command
            ' handler gets the UserID as it is. ToString throws if the field is Nothing.
            button.CommandArgument = Eval("UserID").ToString()
        End Sub

        Private Function BuildUserIDTemplateTrailLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "            ")
            literal.TemplateControl = Me
            Return literal
        End Function

        Private Sub BuildUserIDTemplate(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildUserIDTemplateLeadLiteral())
            parser.AddParsedSubObject(BuildUserIDLinkButton())
            parser.AddParsedSubObject(BuildUserIDTemplateTrailLiteral())
        End Sub

        Private Function BuildUserIDColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            ' The template decides only how a cell looks. Sorting and filtering use DataField and
            ' SortExpression, which is why both are set even though a template renders the value.
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildUserIDTemplate), Nothing)
            column.UniqueName = "UserID"
            column.DataField = "UserID"
            column.SortExpression = "UserID"
            column.HeaderText = "UserID"
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
            ' The filter posts back as soon as its text is committed. With Contains, typing "mi"
            ' in the UserID filter keeps every row whose UserID has "mi" anywhere in it.
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = GridKnownFunction.Contains
            Return column
        End Function

        Private Function BuildFirstNameText() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf BindFirstNameText
            Return literal
        End Function

        Public Sub BindFirstNameText(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            ' ToString turns a DBNull into an empty string, so a missing first name renders as an
            ' empty cell; a value of Nothing would throw instead.
            literal.SetDataBoundString(0, HttpUtility.HtmlEncode(Eval("FirstName").ToString()))
        End Sub

        Private Sub BuildFirstNameTemplate(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildFirstNameText())
        End Sub

        ''' <summary>
        ''' This is intentionally empty, so the column keeps the default item style.
        ''' BuildSurnameItemStyle works the same way.
        ''' </summary>
        Private Sub BuildFirstNameItemStyle(ByVal style As WebControls.TableItemStyle)
        End Sub

        Private Function BuildFirstNameColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildFirstNameTemplate), Nothing)
            column.DataField = "FirstName"
            column.UniqueName = "FirstName"
            column.SortExpression = "FirstName"
            column.HeaderText = "First Name"
            ' Marks the column's values as strings for the grid's sorting and filtering.
            column.DataType = GetType(String)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = GridKnownFunction.Contains
            BuildFirstNameItemStyle(column.ItemStyle)
            Return column
        End Function

        Private Function BuildSurnameText() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf BindSurnameText
            Return literal
        End Function

        Public Sub BindSurnameText(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            ' Same pattern as FirstName: the value is encoded before being placed in the cell, so
            ' markup in a surname shows as text.
            literal.SetDataBoundString(0, HttpUtility.HtmlEncode(Eval("Surname").ToString()))
        End Sub

        Private Sub BuildSurnameTemplate(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildSurnameText())
        End Sub

        Private Sub BuildSurnameItemStyle(ByVal style As WebControls.TableItemStyle)
        End Sub

        Private Function BuildSurnameColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildSurnameTemplate), Nothing)
            column.DataField = "Surname"
            column.UniqueName = "Surname"
            column.SortExpression = "Surname"
            column.HeaderText = "Surname"
            column.DataType = GetType(String)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = GridKnownFunction.Contains
            BuildSurnameItemStyle(column.ItemStyle)
            Return column
        End Function

        Private Function BuildEmailLink() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(3, 2)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "             <a href=""mailto:")
            ' This static string opens with the semicolon and closing quote that end the href
            ' value. Changing it changes the mailto target in every row.
            literal.SetStaticString(1, ";"" onmouseover=""status=''; return true;"" class=""GridHyperlink"">")
            literal.SetStaticString(2, "</a>" & vbCrLf & "            ")
            AddHandler literal.DataBinding, AddressOf BindEmailLink
            Return literal
        End Function

        Public Sub BindEmailLink(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            ' HtmlEncode turns a double quote into &quot;, so a quote in the address stays inside
            ' the href value.
            literal.SetDataBoundString(0, HttpUtility.HtmlEncode(Eval("EmailAddress").ToString()))
            ' Slot 1 is the link's visible text, so the address appears both in the href and
            ' between the anchor tags.
            literal.SetDataBoundString(1, HttpUtility.HtmlEncode(Eval("EmailAddress").ToString()))
        End Sub

        Private Sub BuildEmailTemplate(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildEmailLink())
        End Sub

        Private Function BuildEmailColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildEmailTemplate), Nothing)
            column.UniqueName = "EmailAddress"
            column.DataField = "EmailAddress"
            column.SortExpression = "EmailAddress"
            column.HeaderText = "Email"
            column.DataType = GetType(String)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = GridKnownFunction.Contains
            Return column
        End Function

        Private Function BuildEnrolledImage() As WebControls.Image
            Dim img As New WebControls.Image()
            img.TemplateControl = Me
            img.ApplyStyleSheetSkin(Me)
            img.ID = "EnrolledImage"
            img.BorderWidth = New WebControls.Unit(0.0, WebControls.UnitType.Pixel)
            DirectCast(img, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle;")
            AddHandler img.DataBinding, AddressOf BindEnrolledImage
            Return img
        End Function

        Public Sub BindEnrolledImage(ByVal sender As Object, ByVal e As EventArgs)
            Dim img As WebControls.Image = CType(sender, WebControls.Image)
            ' BindingContainer is the grid row, so DataItem is the record being bound. This method
            ' reads the row directly instead of going through the page's Eval.
            Dim container As GridItem = CType(img.BindingContainer, GridItem)
            ' Traced by value: a Boolean False gives "False" and shows no.png; True gives "True"
            ' and shows yes.png. A DBNull gives an empty string and also shows yes.png, while a
            ' value of Nothing makes ToString throw.
            img.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "Enrolled").ToString() = "False", "/images/no.png", "/images/yes.png"), System.Globalization.CultureInfo.CurrentCulture)
        End Sub

        Private Function BuildEnrolledTemplateTrailLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "            ")
            literal.TemplateControl = Me
            Return literal
        End Function

        Private Sub BuildEnrolledTemplate(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildEnrolledImage())
            parser.AddParsedSubObject(BuildEnrolledTemplateTrailLiteral())
        End Sub

        Private Function BuildEnrolledColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildEnrolledTemplate), Nothing)
            column.DataField = "Enrolled"
            column.UniqueName = "Enrolled"
            column.SortExpression = "Enrolled"
            column.HeaderText = "Enrolled"
            ' Declared Boolean for sorting. Filtering is switched off below, so this column shows
            ' no filter box.
            column.DataType = GetType(Boolean)
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.HeaderStyle.Width = New WebControls.Unit(100.0, WebControls.UnitType.Pixel)
            column.AllowFiltering = False
            Return column
        End Function

        ''' <summary>
        ''' Columns display in the order they are added, so the action menu comes first and the
        ''' selection checkbox second.
        ''' </summary>
        Private Sub BuildGridColumns(ByVal columns As GridColumnCollection)
            columns.Add(BuildActionsColumn())
            columns.Add(BuildClientSelectColumn())
            columns.Add(BuildUserIDColumn())
            columns.Add(BuildFirstNameColumn())
            columns.Add(BuildSurnameColumn())
            columns.Add(BuildEmailColumn())
            columns.Add(BuildEnrolledColumn())
        End Sub

        Private Sub BuildMasterTableView(ByVal tableView As GridTableView)
            ' The array has five slots, 0 through 4. The grid keeps these values for each row on
            ' the server, so the code-behind can read every key of a selected or clicked row
            ' without re-querying.
            Dim keyNames(4) As String
            keyNames(0) = "UserID"
            keyNames(1) = "FirstName"
            keyNames(2) = "Surname"
            keyNames(3) = "Enrolled"
            keyNames(4) = "EmailAddress"
            tableView.DataKeyNames = keyNames
            ' A new array is created here, not the old one reused, so the writes below do not
            ' change the five names already given to DataKeyNames.
            keyNames = New String(2) {}
            keyNames(0) = "UserID"
            keyNames(1) = "FirstName"
            keyNames(2) = "Surname"
            ' Only these three values are sent to client script. EmailAddress and Enrolled stay
            ' server-side, so a client handler reading them per row gets nothing.
            tableView.ClientDataKeyNames = keyNames
            BuildGridColumns(tableView.Columns)
        End Sub

        Private Sub BuildGroupingSettings(ByVal settings As GridGroupingSettings)
            ' Makes column filtering ignore case, so a Surname filter of "smi" keeps both "Smith"
            ' and "SMITH".
            settings.CaseSensitive = False
        End Sub

        Private Sub BuildSelecting(ByVal selecting As GridSelecting)
            selecting.AllowRowSelect = True
            ' Rows are selected only through the checkbox column. Clicking elsewhere in a row, for
            ' example on the action menu, does not change the selection.
            selecting.UseClientSelectColumnOnly = True
        End Sub

        Private Sub BuildResizing(ByVal resizing As GridResizing)
            ' Columns can be resized by the user and fitted to their content, but rows cannot be
            ' resized. Resizing a column leaves the grid's total width unchanged and never cuts
            ' off cell content.
            resizing.AllowResizeToFit = True
            resizing.AllowColumnResize = True
            resizing.AllowRowResize = False
            resizing.ResizeGridOnColumnResize = False
            resizing.ClipCellContentOnResize = False
            resizing.EnableRealTimeResize = False
        End Sub

        Private Sub BuildClientSettings(ByVal settings As GridClientSettings)
            ' Columns can be dragged to a new position. With client-side reordering off, the new
            ' order is applied on the server, and Reorder shifts the columns in between instead of
            ' swapping the two.
            settings.AllowColumnsReorder = True
            settings.ReorderColumnsOnClient = False
            settings.ColumnsReorderMethod = GridClientSettings.GridColumnsReorderMethod.Reorder
            settings.EnableRowHoverStyle = True
            BuildSelecting(settings.Selecting)
            BuildResizing(settings.Resizing)
        End Sub

        Private Sub BuildFilterMenuCollapseAnimation(ByVal animation As AnimationSettings)
            ' Only the filter menu's closing animation is set here: an OutQuint easing lasting 200
            ' milliseconds.
            animation.Type = AnimationType.OutQuint
            animation.Duration = 200
        End Sub

        Private Sub BuildFilterMenu(ByVal filterMenu As GridFilterMenu)
            filterMenu.Skin = "Metro"
            filterMenu.EnableTheming = True
            BuildFilterMenuCollapseAnimation(filterMenu.CollapseAnimation)
        End Sub

        Private Function BuildRadGrid1() As RadGrid
            Dim grid As New RadGrid()
            RadGrid1 = grid
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "RadGrid1"
            ' Paging, sorting and column filtering all start grid postbacks, and the grid's AJAX
            ' setting turns each of them into a partial update.
            grid.AllowPaging = True
            grid.AllowSorting = True
            grid.Skin = "Metro"
            grid.AllowFilteringByColumn = True
            grid.AutoGenerateColumns = False
            ' Written as a plain attribute; the typed column-resize switch is the one set in
            ' BuildResizing.
            DirectCast(grid, IAttributeAccessor).SetAttribute("AllowColumnResize", "True")
            grid.ShowStatusBar = True
            ' With LINQ expressions off, the grid builds its filter expression in its non-LINQ
            ' string form. Code that reads or composes FilterExpression must use that form.
            grid.EnableLinqExpressions = False
            ' Ten rows per page is the starting size. The GridActionsComboBox items let the user
            ' switch to 10 through 50 rows, or to "0" for all records.
            grid.PageSize = 10
            ' Together with the checkbox column, more than one row can be checked at a time. These
            ' checked rows are what the bulk actions combo acts on.
            grid.AllowMultiRowSelection = True
            grid.PagerStyle.Mode = GridPagerMode.NextPrevAndNumeric
            BuildMasterTableView(grid.MasterTableView)
            BuildGroupingSettings(grid.GroupingSettings)
            BuildClientSettings(grid.ClientSettings)
            BuildFilterMenu(grid.FilterMenu)
            Return grid
        End Function

        Private Function BuildGridActionsLeadLiteral() As LiteralControl
            ' Opens the div that holds the links and combo boxes below the grid;
            ' BuildMainPanelTrailLiteral closes it.
            Dim literal As New LiteralControl(vbCrLf & "    <div style=""margin-top: 8px;"">" & vbCrLf & "    ")
            Return literal
        End Function

        Private Function BuildImportADText() As LiteralControl
            Dim literal As New LiteralControl("Add From AD")
            Return literal
        End Function

        Private Function BuildImportADButton() As WebControls.LinkButton
            Dim button As New WebControls.LinkButton()
            ImportADButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ImportADButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            ' The link text is added as a child literal, not through Text, so the visible label
            ' comes from BuildImportADText.
            button.ToolTip = "Import one or more users via Active Directory lookup"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildImportADText())
            Return button
        End Function

        Private Function BuildImportSeparatorLiteral() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    ")
            Return literal
        End Function

        Private Function BuildExportText() As LiteralControl
            Dim literal As New LiteralControl("Export")
            Return literal
        End Function

        Private Function BuildExportButton() As WebControls.LinkButton
            Dim button As New WebControls.LinkButton()
            ExportButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ExportButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Export displayed User Accounts to a csv file"
            ' The postback goes ahead only if ShowReportLoading returns true. If it returns false,
            ' the click stays on the client.
            button.OnClientClick = "return ShowReportLoading();"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildExportText())
            Return button
        End Function

        Private Function BuildExportSeparatorLiteral() As LiteralControl
            Dim literal As New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    ")
            Return literal
        End Function

        Private Function BuildBuyLicensesText() As LiteralControl
            Dim literal As New LiteralControl("Buy More Licenses")
            Return literal
        End Function

        Private Function BuildBuyLicensesButton() As WebControls.LinkButton
            Dim button As New WebControls.LinkButton()
            BuyLicensesButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "BuyLicensesButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            ' The script always ends with return false, so a normal click runs BuyMoreLicenses in
            ' the browser and never posts back.
            button.OnClientClick = "BuyMoreLicenses(); return false;"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildBuyLicensesText())
            Return button
        End Function

        Private Function BuildBeforeBulkActionsLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    ")
            Return literal
        End Function

        Private Function BuildBulkActionsPromptItem() As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Process Selected Items..."
            ' The prompt's value is empty, so code reading the selection can tell "no action
            ' chosen" apart from "Delete".
            item.Value = ""
            item.Font.Italic = True
            Return item
        End Function

        Private Function BuildBulkDeleteItem() As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Delete"
            item.Value = "Delete"
            ' The image paths in the combo items start at the site root, unlike the "~" paths used
            ' by the image controls.
            item.ImageUrl = "/images/black-Delete-16.png"
            Return item
        End Function

        Private Sub BuildBulkActionsItems(ByVal items As RadComboBoxItemCollection)
            items.Add(BuildBulkActionsPromptItem())
            items.Add(BuildBulkDeleteItem())
        End Sub

        Private Function BuildBulkActionsCombobox() As RadComboBox
            Dim combo As New RadComboBox()
            BulkActionsCombobox = combo
            combo.ApplyStyleSheetSkin(Me)
            combo.ID = "BulkActionsCombobox"
            combo.Skin = "Metro"
            combo.Width = New WebControls.Unit(250.0, WebControls.UnitType.Pixel)
            ' Selecting an item posts back straight away. BulkActionChanging runs first on the
            ' client and can stop the change before that postback.
            combo.AutoPostBack = True
            combo.OnClientSelectedIndexChanging = "BulkActionChanging"
            BuildBulkActionsItems(combo.Items)
            Return combo
        End Function

        Private Function BuildAfterBulkActionsLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "         ")
            Return literal
        End Function

        Private Function BuildGridActionsInnerLeadLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        ")
            Return literal
        End Function

        Private Function BuildGridLayoutPromptItem() As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Grid Layout Actions..."
            ' No value is set on this prompt, so it posts an empty value if selected.
            item.Font.Italic = True
            Return item
        End Function

        Private Function BuildSaveLayoutItem() As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Save Grid Layout"
            ' Code reading the value must check for "Save" before parsing the others as numbers.
            item.Value = "Save"
            item.ImageUrl = "/images/black-save-16.png"
            Return item
        End Function

        Private Function BuildReset10Item() As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 10 Records"
            item.Value = "10"
            item.ImageUrl = "/images/black-bars-10-16.png"
            Return item
        End Function

        Private Function BuildReset20Item() As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 20 Records"
            item.Value = "20"
            item.ImageUrl = "/images/black-bars-20-16.png"
            Return item
        End Function

        Private Function BuildReset30Item() As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 30 Records"
            item.Value = "30"
            item.ImageUrl = "/images/black-bars-30-16.png"
            Return item
        End Function

        Private Function BuildReset40Item() As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 40 Records"
            item.Value = "40"
            item.ImageUrl = "/images/black-bars-40-16.png"
            Return item
        End Function

        Private Function BuildReset50Item() As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 50 Records"
            item.Value = "50"
            item.ImageUrl = "/images/black-bars-50-16.png"
            Return item
        End Function

        Private Function BuildResetAllItem() As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to All Records"
            ' "0" stands for all records, unlike the other reset values, which are row counts:
            ' "30" means 30 rows per page.
            item.Value = "0"
            item.ImageUrl = "/images/black-bars-all-16.png"
            Return item
        End Function

        ''' <summary>
        ''' The prompt goes first so it is what the closed combo shows, and the numeric resets
        ''' follow in ascending order.
        ''' </summary>
        Private Sub BuildGridLayoutItems(ByVal items As RadComboBoxItemCollection)
            items.Add(BuildGridLayoutPromptItem())
            items.Add(BuildSaveLayoutItem())
            items.Add(BuildReset10Item())
            items.Add(BuildReset20Item())
            items.Add(BuildReset30Item())
            items.Add(BuildReset40Item())
            items.Add(BuildReset50Item())
            items.Add(BuildResetAllItem())
        End Sub

        Private Function BuildGridActionsComboBox() As RadComboBox
            Dim combo As New RadComboBox()
            GridActionsComboBox = combo
            combo.ApplyStyleSheetSkin(Me)
            combo.ID = "GridActionsComboBox"
            combo.Skin = "Metro"
            combo.Width = New WebControls.Unit(160.0, WebControls.UnitType.Pixel)
            ' As with the bulk combo, the client handler runs before the automatic postback and
            ' can stop it.
            combo.OnClientSelectedIndexChanging = "GridActionsIndexChanging"
            combo.AutoPostBack = True
            BuildGridLayoutItems(combo.Items)
            Return combo
        End Function

        Private Function BuildGridActionsInnerTrailLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    ")
            Return literal
        End Function

        Private Function BuildGridActions() As HtmlControls.HtmlGenericControl
            Dim div As New HtmlControls.HtmlGenericControl("div")
            GridActions = div
            div.ID = "GridActions"
            ' Displayed inline so this combo sits on the same line as the bulk actions combo. It
            ' has an ID so the code-behind can reach it through the GridActions field.
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "display:inline;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(BuildGridActionsInnerLeadLiteral())
            parser.AddParsedSubObject(BuildGridActionsComboBox())
            parser.AddParsedSubObject(BuildGridActionsInnerTrailLiteral())
            Return div
        End Function

        Private Function BuildMainPanelTrailLiteral() As LiteralControl
            ' Closes, in order, the div opened by BuildGridActionsLeadLiteral, the
            ' paddingContainer div and the innerPageContainer div. That leaves the panel's HTML
            ' balanced.
            Dim literal As New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "</div>" & vbCrLf & "            </div>" & vbCrLf & "        ")
            Return literal
        End Function

        ''' <summary>
        ''' The SearchButton AJAX setting updates this panel, so everything added below is
        ''' re-rendered together after a search.
        ''' </summary>
        Private Function BuildMainPanel() As RadAjaxPanel
            Dim panel As New RadAjaxPanel()
            MainPanel = panel
            panel.ApplyStyleSheetSkin(Me)
            panel.ID = "MainPanel"
            ' Width and height are percentages of the containing element, not fixed pixel sizes.
            panel.Width = New WebControls.Unit(100.0, WebControls.UnitType.Percentage)
            panel.Height = New WebControls.Unit(100.0, WebControls.UnitType.Percentage)
            panel.CssClass = "mainPanel"
            Dim parser As IParserAccessor = panel
            parser.AddParsedSubObject(BuildInnerContainerLiteral())
            parser.AddParsedSubObject(BuildImage2())
            parser.AddParsedSubObject(BuildSearchIntroLiteral())
            parser.AddParsedSubObject(BuildUserSearch())
            parser.AddParsedSubObject(BuildAfterUserSearchLiteral())
            parser.AddParsedSubObject(BuildAccountStatusFilter())
            parser.AddParsedSubObject(BuildAfterStatusFilterLiteral())
            parser.AddParsedSubObject(BuildSearchButton())
            parser.AddParsedSubObject(BuildAfterSearchLiteral())
            parser.AddParsedSubObject(BuildImage1())
            parser.AddParsedSubObject(BuildTotalLicenseLabelLiteral())
            parser.AddParsedSubObject(BuildTotalLicenseCount())
            parser.AddParsedSubObject(BuildLicenseSeparatorLiteral())
            parser.AddParsedSubObject(BuildImage3())
            parser.AddParsedSubObject(BuildAvailableLicenseLabelLiteral())
            parser.AddParsedSubObject(BuildAvailableLicenseCount())
            parser.AddParsedSubObject(BuildAfterLicenseCountsLiteral())
            parser.AddParsedSubObject(BuildRadGrid1())
            parser.AddParsedSubObject(BuildGridActionsLeadLiteral())
            parser.AddParsedSubObject(BuildImportADButton())
            parser.AddParsedSubObject(BuildImportSeparatorLiteral())
            parser.AddParsedSubObject(BuildExportButton())
            parser.AddParsedSubObject(BuildExportSeparatorLiteral())
            parser.AddParsedSubObject(BuildBuyLicensesButton())
            parser.AddParsedSubObject(BuildBeforeBulkActionsLiteral())
            parser.AddParsedSubObject(BuildBulkActionsCombobox())
            parser.AddParsedSubObject(BuildAfterBulkActionsLiteral())
            parser.AddParsedSubObject(BuildGridActions())
            parser.AddParsedSubObject(BuildMainPanelTrailLiteral())
            Return panel
        End Function

        Private Function BuildBeforeCheckBoxLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "     ")
            Return literal
        End Function

        Private Function BuildCheckBox1() As WebControls.CheckBox
            Dim checkBox As New WebControls.CheckBox()
            ' Built outside MainPanel, so no AJAX update listed in the settings re-renders it.
            CheckBox1 = checkBox
            checkBox.ApplyStyleSheetSkin(Me)
            checkBox.ID = "CheckBox1"
            Return checkBox
        End Function

        Private Function BuildBeforeUserIDLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "     ")
            Return literal
        End Function

        Private Function BuildUserID() As HtmlControls.HtmlInputHidden
            Dim hidden As New HtmlControls.HtmlInputHidden()
            ' Like ReturnResetsOnly below, this hidden field sits outside MainPanel and every
            ' control in the AJAX settings. Partial updates therefore leave the value the client
            ' script put in it untouched, and it is posted with every request.
            UserID = hidden
            hidden.ID = "UserID"
            DirectCast(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            Return hidden
        End Function

        Private Function BuildBeforeReturnResetsOnlyLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "     ")
            Return literal
        End Function

        Private Function BuildReturnResetsOnly() As HtmlControls.HtmlInputHidden
            Dim hidden As New HtmlControls.HtmlInputHidden()
            ReturnResetsOnly = hidden
            hidden.ID = "ReturnResetsOnly"
            DirectCast(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            Return hidden
        End Function

        Private Function BuildFormTrailLiteral() As LiteralControl
            ' The final closing div ends the outerPageContainer opened by
            ' BuildOuterContainerLiteral before MainPanel.
            Dim literal As New LiteralControl(vbCrLf & "        <!-- popupmessage is used to display a message from the bottom of the screen informing the user of certain progress to their actions -->" & vbCrLf & "        " & vbCrLf & "    </div>" & vbCrLf & "    ")
            Return literal
        End Function

        Private Function BuildForm1() As HtmlControls.HtmlForm
            Dim form As New HtmlControls.HtmlForm()
            ' The children go in a fixed order: script manager, then AJAX manager, then the panel,
            ' then the hidden fields. The script manager has to precede the controls that depend
            ' on it.
            form1 = form
            form.ID = "form1"
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(BuildFormLeadLiteral())
            parser.AddParsedSubObject(BuildRadScriptManager1())
            parser.AddParsedSubObject(BuildScriptManagerTrailLiteral())
            parser.AddParsedSubObject(BuildRadAjaxManager1())
            parser.AddParsedSubObject(BuildOuterContainerLiteral())
            parser.AddParsedSubObject(BuildMainPanel())
            parser.AddParsedSubObject(BuildBeforeCheckBoxLiteral())
            parser.AddParsedSubObject(BuildCheckBox1())
            parser.AddParsedSubObject(BuildBeforeUserIDLiteral())
            parser.AddParsedSubObject(BuildUserID())
            parser.AddParsedSubObject(BuildBeforeReturnResetsOnlyLiteral())
            parser.AddParsedSubObject(BuildReturnResetsOnly())
            parser.AddParsedSubObject(BuildFormTrailLiteral())
            Return form
        End Function

        Private Function BuildClosingLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
            Return literal
        End Function

        Private Sub BuildControlTree(ByVal ctrl As admin_passwordresetportal_users_default_aspx)
            ' View state is always encrypted, which covers the grid's stored data key values and
            ' each row's command argument.
            ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            ' This runs before any control is created, so the CurrentCulture the bind handlers
            ' format values in is the page's culture.
            InitializeCulture()
            Dim parser As IParserAccessor = ctrl
            ' Only these five children sit directly under the page; everything else hangs under
            ' the head or the form.
            parser.AddParsedSubObject(BuildDocTypeLiteral())
            parser.AddParsedSubObject(BuildHead1())
            parser.AddParsedSubObject(BuildBodyOpenLiteral())
            parser.AddParsedSubObject(BuildForm1())
            parser.AddParsedSubObject(BuildClosingLiteral())
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The pointer must be set before BuildControlTree and before rendering, because the
            ' head render delegates read the resource through it.
            Me.SetStringResourcePointer(stringResource, 0)
            BuildControlTree(Me)
            ' Adds the two file paths collected in the constructor to this page's dependencies.
            AddWrappedFileDependencies(wrappedFileDependencies)
            ' Runs after the tree is built. It marks the request collections for validation, so
            ' posted text that looks like markup raises an error when the collections are first
            ' read.
            Request.ValidateInput()
        End Sub

        Public Overrides Function GetTypeHashCode() As Integer
            ' The page's framework uses this value to check that posted view state comes from the
            ' same page type, so it must stay the same between the rendering request and its
            ' postback.
            Return 279184752
        End Function

        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            ' Request handling is left entirely to the base page; everything specific to this page
            ' happens in FrameworkInitialize and the code-behind.
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
