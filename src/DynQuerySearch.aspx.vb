' Lets a user choose a module and then one of its submenus, and lists the matching reports in a
' grid that can be narrowed by a name search. On the first request Page_Load fills the module list
' and empties the submenu list. Changing the module loads its submenus and, if any exist, shows
' the reports of the first one; changing the submenu or pressing search reloads the grid. All
' queries share the ssql, erstring and cdataset fields, and any error text sends the browser to
' the error page. The grid area is shown or hidden by injected client script.
Partial Class DynQuerySearch
    Inherits System.Web.UI.Page

    Dim cdataset As New DataSet
    ''' <summary>
    ''' erstring is the error output of each ClassDbFunctions call; a non-empty value after a call
    ''' means the call failed.
    ''' </summary>
    Dim ssql, erstring, Qrystring, modulecde, shname As String
    Dim classobj As New ClassDbFunctions

#Region " PAGE LOAD"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not (IsPostBack) Then
            Qrystring = Request.QueryString("value")
            cdataset.Clear()
            ssql = " select distinct modl_code,Initcap(modl_name) modl_name from mmdynmodule A,submenu B "
            ssql &= " where A.SHT_NAME=B.CMODULE and  active='Y' and B.ENTRY_REPORT='R' order by modl_name "
            cdataset = classobj.DatasetFill("module", ssql, erstring)
            If erstring <> "" Then
                Response.Redirect("../ErrorForm.aspx?&viewstring=" & Server.UrlEncode(erstring))
            End If

            drpmodule.DataTextField = "modl_name"
            drpmodule.DataValueField = "modl_code"
            drpmodule.DataSource = cdataset
            drpmodule.DataBind()
            ' The placeholder sits at index 0, so SelectedIndex > 0 means a real module was
            ' chosen, which the change handler tests.
            drpmodule.Items.Insert(0, "--Select--")
            Dddlfill()
        End If
    End Sub

    Protected Sub drpmodule_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles drpmodule.SelectedIndexChanged
        If drpmodule.SelectedIndex > 0 Then
            ' The module code is converted to Long before it goes into the SQL text, so only a
            ' number reaches the query.
            ssql = "Select Nvl(sht_name,'XX') sht_name From mmdynmodule Where Active = 'Y' And Modl_code = " & CLng(drpmodule.SelectedItem.Value)
            ' Nvl returns 'XX' when sht_name is null, so the submenu query below always gets a
            ' non-null value to compare.
            shname = classobj.SingleValue(ssql, erstring)
            If erstring <> "" Then
                Response.Redirect("../ErrorForm.aspx?ViewString=" & Server.UrlEncode(erstring))
            End If

            ' Single quotes are doubled so the short name stays one string literal.
            ssql = " Select Nmain_menu Id, Initcap(Submenu_name) Mdesc From Submenu Where Cmodule = '" & Replace(shname, "'", "''") & "' and Entry_report ='R' Order by Submenu_name "
            erstring = ""
            cdataset.Clear()
            cdataset = classobj.DatasetFill("Hmmenu", ssql, erstring)
            If erstring <> "" Then
                Response.Redirect("../ErrorForm.aspx?ViewString=" & Server.UrlEncode(erstring))
            End If

            ddlsub.DataTextField = "Mdesc"
            ddlsub.DataValueField = "Id"
            ddlsub.DataSource = cdataset.Tables(0)
            ddlsub.DataBind()

            ' The first submenu is selected and its reports load at once; with no submenus the
            ' grid area is hidden instead.
            If cdataset.Tables(0).Rows.Count > 0 Then
                ddlsub.SelectedIndex = 0
                grdList.Visible = True
                FillData(drpmodule.SelectedValue, ddlsub.SelectedValue)
            Else
                Framevis(divQueryList, "hidden", "none")
            End If
        Else
            ' The placeholder was chosen again, so the submenu list is emptied.
            Dddlfill()
        End If
    End Sub

    Protected Sub ddlsub_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlsub.SelectedIndexChanged
        If ddlsub.SelectedIndex <> -1 Then
            If ddlsub.SelectedValue > 0 And drpmodule.SelectedIndex > 0 Then
                FillData(drpmodule.SelectedValue, ddlsub.SelectedValue)
            End If
        End If
    End Sub

    Protected Sub btnSearch_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.ServerClick
        ' Val returns 0 for empty or non-numeric text, so the search does nothing until both lists
        ' hold a real choice.
        If Val(drpmodule.SelectedValue) > 0 And Val(ddlsub.SelectedValue) > 0 Then
            FillData(drpmodule.SelectedValue, ddlsub.SelectedValue)
        End If
    End Sub

    Protected Sub Close_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Close.ServerClick
        ssql = Request.QueryString("Submenuid")
        ' Submenuid is passed back only when this page was opened with one.
        If ssql <> "" Then
            ssql = "../Details.aspx?value=" & Session("MenuId") & "&Submenuid=" & ssql
        Else
            ssql = "../Details.aspx?value=" & Session("MenuId")
        End If
        Response.Redirect(ssql)
    End Sub

    Private Sub FillData(ByVal code As Integer, ByVal MMenu As Integer)
        ' Joining dual only adds a dummy column named lblSlno, which the loop below overwrites
        ' with serial numbers.
        ssql = "Select d.dummy lblSlno,RPT_CODE,initcap(RPT_NAME) As RPT_NAME,RPT_QRY from dual d,MMREPORTS " _
            & "where MODL_CODE = " & code & " and NMAIN_MENU=" & MMenu

        If Not TxtSearch.Value.Trim = "" Then
            ' Case-insensitive substring match on the trimmed report name, with quotes doubled.
            ssql &= " and upper(trim(RPT_NAME)) like '%" & TxtSearch.Value.Trim.ToUpper.Replace("'", "''") & "%'"
        End If

        ssql &= "  Order By RPT_NAME"
        cdataset = classobj.DatasetFill("report", ssql, erstring)
        If erstring <> "" Then
            Response.Redirect("../ErrorForm.aspx?viewstring=" & Server.UrlEncode(erstring))
        End If

        ' Numbers the rows 1..n in RPT_NAME order, so three rows get 1, 2 and 3; the other three
        ' assignments write back their own values, and AcceptChanges commits each row.
        Dim i As Integer = 1
        Do While i <= cdataset.Tables(0).Rows.Count
            With cdataset.Tables(0).Rows(i - 1)
                .BeginEdit()
                .Item("lblslno") = i
                .Item("RPT_CODE") = cdataset.Tables(0).Rows(i - 1)("RPT_CODE")
                .Item("RPT_NAME") = cdataset.Tables(0).Rows(i - 1)("RPT_NAME")
                .Item("RPT_QRY") = cdataset.Tables(0).Rows(i - 1)("RPT_QRY")
                .EndEdit()
                i = i + 1
                cdataset.AcceptChanges()
            End With
        Loop
        ' The row count is kept in TxtInit; zero hides the grid area, otherwise the grid is bound
        ' and shown.
        TxtInit.Value = cdataset.Tables(0).Rows.Count
        If Val(TxtInit.Value) <> 0 Then
            grdList.DataSource = cdataset.Tables(0)
            grdList.DataBind()
            Framevis(divQueryList, "visible", "block")
        Else
            Framevis(divQueryList, "hidden", "none")
        End If
    End Sub

    ''' <summary>
    ''' Builds the entry-page link for a report code, passing Nsubmenuid and Submenuid through from
    ''' the current query string and overwriting the shared ssql and Qrystring fields. For example,
    ''' key 42 with Submenuid=7 and Nsubmenuid=3 gives
    ''' DynQueryEntry.aspx?code=42&amp;Nsubmenuid=3&amp;Submenuid=7.
    ''' </summary>
    Protected Function FillUrl(ByVal ARkey As Long) As String
        ssql = Request.QueryString("Submenuid")
        Qrystring = Request.QueryString("Nsubmenuid")
        FillUrl = "DynQueryEntry.aspx?code=" & ARkey & "&Nsubmenuid=" & Qrystring & "&Submenuid=" & ssql
    End Function

    ''' <summary>
    ''' Sets both the CSS visibility and the display of the control's client element; callers pass
    ''' the pairs "visible"/"block" and "hidden"/"none".
    ''' </summary>
    Private Function Framevis(ByVal Frname As Control, ByVal Vis As String, ByVal Blk As String)
        Dim sScript As String = ""
        sScript &= "document.getElementById('" & Frname.ClientID & "').style.visibility='" & Vis & "';"
        sScript &= "document.getElementById('" & Frname.ClientID & "').style.display='" & Blk & "';"
        ExecScript(sScript)
        Return True
    End Function

    Function ExecScript(ByVal sScript As String) As Boolean
        ' A new GUID key on each call keeps several blocks in one response from replacing each
        ' other.
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), Guid.NewGuid().ToString(), sScript, True)
        Return False
    End Function

    Private Sub Dddlfill()
        ' 1=2 is never true, so the query returns the columns with no rows and ddlsub binds to an
        ' empty list.
        ssql = " Select Nmain_menu Id, Initcap(Submenu_name) Mdesc From Submenu Where 1=2 Order by Submenu_name "
        erstring = ""
        cdataset.Clear()
        cdataset = classobj.DatasetFill("Hmmenu", ssql, erstring)
        If erstring <> "" Then
            Response.Redirect("../ErrorForm.aspx?ViewString=" & Server.UrlEncode(erstring))
        End If

        ddlsub.DataTextField = "Mdesc"
        ddlsub.DataValueField = "Id"
        ddlsub.DataSource = cdataset.Tables(0)
        ddlsub.DataBind()
    End Sub

    Private Function setalert(ByVal control As String)
        ' The fixed key "setalert" means only the first alert registered in a request is kept.
        ClientScript.RegisterStartupScript(Me.GetType(), "setalert", "<script language='javascript'>alert('" & control & "');</script>")
        Return True
    End Function
#End Region
End Class
