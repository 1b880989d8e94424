' Builds the report-search page's whole control tree in code. The tree holds a head with a title
' and stylesheets, and a form with a module dropdown. A sub-menu dropdown sits in UpdatePanel1,
' and there is a search box with buttons and a hidden field. A hidden div holds UpdatePanel2,
' which wraps the report grid. FrameworkInitialize drives construction: it points the page at the
' shared string resource before BuildControlTree runs, because the resource-based literals slice
' their HTML from it. Selecting a module refreshes both panels asynchronously, and clicking search
' refreshes the grid. Each grid row binds RPT_CODE through FillUrl into an edit link and RPT_NAME
' into a label.
Imports System
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    Public Class dynreport_dynquerysearch_aspx
        Inherits Global.DynQuerySearch
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Shared across all instances of this page type, so the resource and dependency lookups in
        ''' the constructor run once and are reused by later requests.
        ''' </summary>
        Private Shared typeInitialized As Boolean
        ''' <summary>
        ''' Holds the page's static HTML chunks, which each CreateResourceBasedLiteralControl call
        ''' reads by offset and length after FrameworkInitialize installs the pointer.
        ''' </summary>
        Private Shared stringResource As Object
        ''' <summary>
        ''' Wrapped list of the markup and code-behind paths, attached to every instance in
        ''' FrameworkInitialize.
        ''' </summary>
        Private Shared fileDependencies As Object

        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/DynReport/DynQuerySearch.aspx"
            ' Only the first construction of the type fills the shared fields; later instances
            ' skip straight to the timeout setting.
            If Not typeInitialized Then
                stringResource = Me.ReadStringResource()
                Dim dependencies(1) As String
                dependencies(0) = "~/DynReport/DynQuerySearch.aspx"
                dependencies(1) = "~/DynReport/DynQuerySearch.aspx.vb"
                fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                typeInitialized = True
            End If
            ' Set on every instance, in seconds, so each request on this page gets the long limit.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means page events are not bound to handlers by method name; any
        ''' Page_Load-style handler must be hooked up explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        Private Function BuildTitle() As HtmlTitle
            Dim title As New HtmlTitle()
            Dim parser As IParserAccessor = title
            ' The literal becomes the title element's text content.
            parser.AddParsedSubObject(New LiteralControl("Dalsadex"))
            Return title
        End Function

        Private Function BuildStyleSheetLink() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../stylesheet/StyleForms.css"
            ' IAttributeAccessor writes raw attributes that HtmlLink does not expose as typed
            ' properties.
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            Return link
        End Function

        Private Function BuildJQueryUiLink() As HtmlLink
            Dim link As New HtmlLink()
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            link.Href = "../jquery-ui/css/redmond/jquery-ui-1.8.8.custom.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            Return link
        End Function

        Private Function BuildHead() As HtmlHead
            Dim head As New HtmlHead("head")
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(BuildTitle())
            parser.AddParsedSubObject(BuildStyleSheetLink())
            parser.AddParsedSubObject(BuildJQueryUiLink())
            ' Reads bytes 0 to 727 of the string resource; the later resource literals continue
            ' where each one ends (727, 1245, 1535, 2106), so these ranges must stay contiguous
            ' and in order.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 727, True))
            Return head
        End Function

        Private Function BuildScriptManager1() As ScriptManager
            Dim manager As New ScriptManager()
            ' Stored in the field before the ID is set, so code that uses the field sees the same
            ' instance that goes into the tree.
            ScriptManager1 = manager
            manager.ID = "ScriptManager1"
            Return manager
        End Function

        Private Function BuildLblReportTitle() As HtmlGenericControl
            Dim titleLabel As New HtmlGenericControl("label")
            lblReportTitle = titleLabel
            titleLabel.ID = "lblReportTitle"
            Dim parser As IParserAccessor = titleLabel
            parser.AddParsedSubObject(New LiteralControl("Search Dynamic Query "))
            Return titleLabel
        End Function

        Private Function BuildDrpmodule() As DropDownList
            Dim list As New DropDownList()
            drpmodule = list
            ' The skin is applied before the explicit properties below, so those settings take
            ' precedence over the skin's values.
            list.ApplyStyleSheetSkin(Me)
            list.ID = "drpmodule"
            ' Each selection change posts back; both update panels register it as an async
            ' trigger, so the post is partial rather than a full page reload.
            list.AutoPostBack = True
            list.TabIndex = 1S
            list.Width = New Unit(80.0, UnitType.Percentage)
            Return list
        End Function

        Private Function BuildDdlsub() As DropDownList
            Dim list As New DropDownList()
            ddlsub = list
            list.TemplateControl = Me
            list.ApplyStyleSheetSkin(Me)
            list.ID = "ddlsub"
            list.AutoPostBack = True
            list.TabIndex = 2S
            list.Width = New Unit(100.0, UnitType.Percentage)
            Return list
        End Function

        ''' <summary>
        ''' Runs when UpdatePanel1 instantiates its template, not when the page tree is first built,
        ''' so ddlsub exists only after the panel creates its content.
        ''' </summary>
        Private Sub BuildUpdatePanel1Content(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            parser.AddParsedSubObject(BuildDdlsub())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                       "))
        End Sub

        Private Function BuildModuleTrigger() As AsyncPostBackTrigger
            Dim trigger As New AsyncPostBackTrigger()
            ' Must match the ID set in BuildDrpmodule; if either string changes alone, the panel
            ' no longer refreshes on module change.
            trigger.ControlID = "drpmodule"
            trigger.EventName = "SelectedIndexChanged"
            Return trigger
        End Function

        Private Sub BuildUpdatePanel1Triggers(ByVal triggers As UpdatePanelTriggerCollection)
            triggers.Add(BuildModuleTrigger())
        End Sub

        Private Function BuildUpdatePanel1() As UpdatePanel
            Dim panel As New UpdatePanel()
            UpdatePanel1 = panel
            ' Wraps the builder method in a template so the panel controls when the content is
            ' instantiated.
            panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildUpdatePanel1Content))
            panel.ID = "UpdatePanel1"
            BuildUpdatePanel1Triggers(panel.Triggers)
            Return panel
        End Function

        Private Function BuildTxtSearch() As HtmlInputText
            Dim input As New HtmlInputText()
            TxtSearch = input
            input.ID = "TxtSearch"
            DirectCast(input, IAttributeAccessor).SetAttribute("type", "text")
            ' Limits typed search text to 30 characters on the client only.
            input.MaxLength = 30
            input.Size = 15
            input.Name = "TxtSearch"
            Return input
        End Function

        Private Function BuildBtnSearch() As HtmlInputButton
            Dim button As New HtmlInputButton()
            btnSearch = button
            ' A plain button type does not submit the form by itself; the server side reacts
            ' through the ServerClick trigger registered on UpdatePanel2.
            DirectCast(button, IAttributeAccessor).SetAttribute("type", "button")
            button.ID = "btnSearch"
            DirectCast(button, IAttributeAccessor).SetAttribute("class", "btnNormal")
            button.Value = "Search"
            Return button
        End Function

        Private Function BuildClose() As HtmlInputButton
            Dim button As New HtmlInputButton()
            Close = button
            DirectCast(button, IAttributeAccessor).SetAttribute("type", "button")
            button.ID = "Close"
            DirectCast(button, IAttributeAccessor).SetAttribute("class", "btnNormal")
            button.Value = "Close"
            Return button
        End Function

        Private Function BuildTxtInit() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            ' Hidden input with no visible content; its value round-trips with each post, whatever
            ' it is set to.
            TxtInit = hidden
            hidden.ID = "TxtInit"
            DirectCast(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            DirectCast(hidden, IAttributeAccessor).SetAttribute("style", "width :15px;")
            hidden.Name = "TxtInit"
            Return hidden
        End Function

        Private Function BuildCodeColumn() As BoundColumn
            Dim column As New BoundColumn()
            ' Carries RPT_CODE in the row structure without rendering it as a visible cell.
            column.Visible = False
            column.DataField = "RPT_CODE"
            Return column
        End Function

        Private Function BuildEditLinkLiteral() As DataBoundLiteralControl
            ' Two static strings and one data-bound slot render in the order static 0, bound 0,
            ' static 1, so the bound URL lands between href=' and '>.
            Dim literal As New DataBoundLiteralControl(2, 1)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                                                        <a href='")
            ' Closes the href and wraps the edit icon as the clickable content of the anchor.
            literal.SetStaticString(1, "'>" & vbCrLf & "                                                            <img alt=""Edit"" src=""../img/Edit.png"" width=""12px"" height=""12px"" />" & vbCrLf & "                                                        </a>" & vbCrLf & "                                                    ")
            AddHandler literal.DataBinding, AddressOf DataBindEditLink
            Return literal
        End Function

        Public Sub DataBindEditLink(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = DirectCast(sender, DataBoundLiteralControl)
            ' BindingContainer is the grid row being bound, which is where DataItem comes from.
            Dim container As DataGridItem = DirectCast(literal.BindingContainer, DataGridItem)
            ' The code is converted to Long before FillUrl runs; for example, RPT_CODE 42 produces
            ' the link FillUrl(42). A null or non-numeric value makes CLng throw during binding.
            literal.SetDataBoundString(0, FillUrl(CLng(DataBinder.Eval(container, "DataItem.RPT_CODE"))))
        End Sub

        Private Sub BuildEditColumnContent(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildEditLinkLiteral())
        End Sub

        Private Function BuildEditColumn() As TemplateColumn
            Dim column As New TemplateColumn()
            column.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildEditColumnContent))
            ' Fixes the header width at 12 pixels so the narrow icon column does not widen.
            column.HeaderStyle.Width = New Unit(12.0, UnitType.Pixel)
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
            Return column
        End Function

        Private Function BuildSerialColumn() As BoundColumn
            Dim column As New BoundColumn()
            column.HeaderText = "Sl."
            column.HeaderStyle.Width = New Unit(6.0, UnitType.Pixel)
            ' The bound data source must supply a column named lblslno; otherwise binding fails
            ' for every row.
            column.DataField = "lblslno"
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Right
            Return column
        End Function

        Private Function BuildQueryLabel() As Label
            Dim queryLabel As New Label()
            queryLabel.TemplateControl = Me
            queryLabel.ApplyStyleSheetSkin(Me)
            queryLabel.ID = "lblQry"
            AddHandler queryLabel.DataBinding, AddressOf DataBindQueryLabel
            Return queryLabel
        End Function

        Public Sub DataBindQueryLabel(ByVal sender As Object, ByVal e As EventArgs)
            Dim queryLabel As Label = DirectCast(sender, Label)
            Dim container As DataGridItem = DirectCast(queryLabel.BindingContainer, DataGridItem)
            ' Convert.ToString turns a DBNull report name into an empty string, so the label
            ' renders blank instead of throwing.
            queryLabel.Text = Convert.ToString(DataBinder.Eval(container, "DataItem.RPT_NAME"), CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildNameColumnContent(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbTab & vbCrLf & "                                                            "))
            parser.AddParsedSubObject(BuildQueryLabel())
            parser.AddParsedSubObject(New LiteralControl(StrDup(8, vbTab) & "                                                              " & vbCrLf & "                                                            " & vbCrLf & StrDup(13, vbTab) & "    "))
        End Sub

        Private Function BuildNameColumn() As TemplateColumn
            Dim column As New TemplateColumn()
            column.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildNameColumnContent))
            column.HeaderText = "Report Name"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' Column order fixes the cell indexes: 0 is code, 1 is the edit link, 2 is the serial
        ''' number and 3 is the name. Code that reads cells by position depends on this order.
        ''' </summary>
        Private Sub BuildGridColumns(ByVal columns As DataGridColumnCollection)
            columns.Add(BuildCodeColumn())
            columns.Add(BuildEditColumn())
            columns.Add(BuildSerialColumn())
            columns.Add(BuildNameColumn())
        End Sub

        Private Function BuildGrdList() As DataGrid
            Dim grid As New DataGrid()
            grdList = grid
            grid.TemplateControl = Me
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "grdList"
            grid.TabIndex = 1S
            grid.Width = New Unit(98.5, UnitType.Percentage)
            grid.CssClass = "grdDetails"
            ' With auto-generation off, only the four columns added below appear, whatever other
            ' fields the data source has.
            grid.AutoGenerateColumns = False
            grid.BorderStyle = BorderStyle.None
            grid.AlternatingItemStyle.CssClass = "grdAltItemStyle"
            grid.ItemStyle.CssClass = "grdItemStyle"
            grid.HeaderStyle.CssClass = "grdHeader"
            BuildGridColumns(grid.Columns)
            Return grid
        End Function

        Private Sub BuildUpdatePanel2Content(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & StrDup(10, vbTab) & "         "))
            parser.AddParsedSubObject(BuildGrdList())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        End Sub

        Private Sub BuildUpdatePanel2Triggers(ByVal triggers As UpdatePanelTriggerCollection)
            ' UpdatePanel2 refreshes on two events: a module change and a search click. The module
            ' trigger is the same one UpdatePanel1 uses, so one selection updates both panels.
            Dim moduleTrigger As New AsyncPostBackTrigger()
            moduleTrigger.ControlID = "drpmodule"
            moduleTrigger.EventName = "SelectedIndexChanged"
            triggers.Add(moduleTrigger)
            Dim searchTrigger As New AsyncPostBackTrigger()
            searchTrigger.ControlID = "btnSearch"
            ' ServerClick is the HtmlInputButton server event; the trigger's event name must match
            ' it exactly.
            searchTrigger.EventName = "ServerClick"
            triggers.Add(searchTrigger)
        End Sub

        Private Function BuildUpdatePanel2() As UpdatePanel
            Dim panel As New UpdatePanel()
            UpdatePanel2 = panel
            panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildUpdatePanel2Content))
            panel.ID = "UpdatePanel2"
            BuildUpdatePanel2Triggers(panel.Triggers)
            Return panel
        End Function

        Private Function BuildDivQueryList() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            divQueryList = div
            div.ID = "divQueryList"
            ' The div renders hidden through inline style, but its controls, including the grid,
            ' still exist and bind on the server.
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "DISPLAY: none; VISIBILITY: hidden;position:relative;WIDTH: 100%;")
            Dim parser As IParserAccessor = div
            ' Resource range from offset 727, 518 bytes long, directly after the head's chunk.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(727, 518, True))
            parser.AddParsedSubObject(BuildUpdatePanel2())
            ' Closes the div, cell, row and table elements that the surrounding literal markup
            ' left open; the tags must stay balanced with that earlier text.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        " & vbCrLf & StrDup(9, vbTab) & "    </div>" & vbCrLf & StrDup(9, vbTab) & "</td>" & vbCrLf & StrDup(8, vbTab) & "</tr>" & StrDup(6, vbTab) & vbCrLf & StrDup(7, vbTab) & "</table>" & StrDup(7, vbTab) & vbCrLf & "                           "))
            Return div
        End Function

        ''' <summary>
        ''' Children are added in render order, so the interleaved literals supply the table layout
        ''' around each server control; reordering the calls reorders the page.
        ''' </summary>
        Private Function BuildForm1() As HtmlForm
            Dim pageForm As New HtmlForm()
            form1 = pageForm
            pageForm.ID = "form1"
            Dim parser As IParserAccessor = pageForm
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    " & vbCrLf & "    <div>" & vbCrLf & "    <center>" & vbCrLf & "        "))
            ' The script manager is added before both update panels, ahead of any control that
            ' needs it in the tree.
            parser.AddParsedSubObject(BuildScriptManager1())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1245, 290, True))
            parser.AddParsedSubObject(BuildLblReportTitle())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1535, 571, True))
            parser.AddParsedSubObject(BuildDrpmodule())
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                 <td>Menu:&nbsp;</td>" & vbCrLf & "                                <td  align=""left"" style=""width:32%; height: 25px;"" nowrap=""nowrap"" >" & vbCrLf & "                                    "))
            parser.AddParsedSubObject(BuildUpdatePanel1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                </td>" & vbCrLf & StrDup(8, vbTab) & "<td  valign=""middle"" align=""center"" style=""width:15%; height: 25px;"" nowrap=""nowrap"">&nbsp;"))
            parser.AddParsedSubObject(BuildTxtSearch())
            parser.AddParsedSubObject(New LiteralControl("</td>" & StrDup(8, vbTab) & vbCrLf & StrDup(8, vbTab) & "<td  valign=""middle"" style=""width:30%; height: 25px;"" align=""left"" nowrap=""nowrap"">&nbsp;                                " & vbCrLf & "                                "))
            parser.AddParsedSubObject(BuildBtnSearch())
            parser.AddParsedSubObject(New LiteralControl("                              " & vbCrLf & "                                    "))
            parser.AddParsedSubObject(BuildClose())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & StrDup(9, vbTab) & "</td>" & vbCrLf & StrDup(8, vbTab) & "<td  valign=""middle"" align=""right"" style=""width:3%; height: 25px;"" nowrap=""nowrap"">"))
            parser.AddParsedSubObject(BuildTxtInit())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & StrDup(8, vbTab) & "</td>" & vbCrLf & StrDup(7, vbTab) & "</tr>" & vbTab & vbCrLf & StrDup(5, vbTab) & "     </table>" & vbCrLf & "                         "))
            parser.AddParsedSubObject(BuildDivQueryList())
            ' Final resource chunk, from offset 2106 and 725 bytes long; it ends at 2831, the last
            ' byte this page reads.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2106, 725, True))
            Return pageForm
        End Function

        Private Sub BuildControlTree(ByVal page As dynreport_dynquerysearch_aspx)
            ' Culture is set before any control is built, so culture-sensitive formatting during
            ' construction and binding uses it.
            InitializeCulture()
            Dim parser As IParserAccessor = page
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            parser.AddParsedSubObject(BuildHead())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            parser.AddParsedSubObject(BuildForm1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        ''' <summary>
        ''' Order matters here: the string resource pointer must be set before BuildControlTree,
        ''' because the resource-based literals read from it while they are created.
        ''' </summary>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(stringResource, 0)
            BuildControlTree(Me)
            Me.AddWrappedFileDependencies(fileDependencies)
            ' Turns on request validation, so form, query string and cookie values are checked
            ' when they are first read.
            Me.Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' Returns a fixed value that identifies this page type to the framework's view state
        ''' handling; changing it can invalidate posted-back state.
        ''' </summary>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -409080507
        End Function

        ''' <summary>
        ''' Adds nothing of its own; the whole page lifecycle runs in the base implementation.
        ''' </summary>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
