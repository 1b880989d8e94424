''' <summary>The page's jobs, each through the started site with the rows of tests/data.sql.</summary>
Public Class PageTests
    ''' <summary>
    ''' Script text the page is expected to emit when a search matches no report.
    ''' </summary>
    Private Const HidesList As String = "document.getElementById('divQueryList').style.visibility='hidden'"

    ''' <summary>
    ''' Report names are taken from element text after "lblQry" markup, decoded so that "O'Brien"
    ''' compares as typed.
    ''' </summary>
    Private Shared Function Reports(ByVal page As Browser) As String()
        Return Regex.Matches(page.Html, "lblQry[^>]*>([^<]*)<").Cast(Of Match).Select(Function(m) Net.WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    ''' <summary>
    ''' Opens the page, then picks the module through a full postback of drpmodule, as the dropdown
    ''' would.
    ''' </summary>
    Private Shared Function WithModule(ByVal code As String, Optional ByVal query As String = "") As Browser
        Dim page As New Browser
        page.Open(query)
        page.Fields("drpmodule") = code
        page.PostBack("drpmodule")
        Return page
    End Function

    <Fact>
    Public Sub OpeningThePageListsEachActiveModuleWithReportSubmenusOnceByName()
        Dim page As New Browser
        page.Open()
        Assert.Equal(Net.HttpStatusCode.OK, page.Answer.StatusCode)
        ' Each module appears once after the "--Select--" entry.
        Assert.Equal({"--Select--", "Inventory", "Payroll"}, page.OptionTexts("drpmodule"))
        Assert.Matches("Module:&nbsp;</td><td align=""left"">\s*<select name=""drpmodule""", page.Html)
    End Sub

    <Fact>
    Public Sub ChoosingAModuleListsItsReportSubmenusAndTheFirstOnesReportsWithEditLinks()
        Dim page As New Browser
        page.Open("?Nsubmenuid=3&Submenuid=7")
        page.Fields("drpmodule") = "2"
        ' An async postback returns a delta; the two asserts below show that both panels are
        ' refreshed.
        page.PostBack("drpmodule", async:=True)
        Assert.Contains("|updatePanel|UpdatePanel1|", page.Html)
        Assert.Contains("|updatePanel|UpdatePanel2|", page.Html)
        Assert.Equal({"Issue Reports", "Stock Reports"}, page.OptionTexts("ddlsub"))
        ' The first submenu is selected, and its reports are the ones listed next.
        Assert.Contains("selected=", page.Options("ddlsub")(0))
        Assert.Equal({"Aged Items", "Closing Stock", "O'Brien Stock"}, Reports(page))
        ' Rows are numbered 1 to 3 in right-aligned cells.
        Assert.Equal({"1", "2", "3"}, Regex.Matches(page.Html, "<td align=""right"">(\d+)</td>").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        ' The edit link carries the report code and passes on the opening query's Nsubmenuid and
        ' Submenuid.
        Assert.Contains("href='DynQueryEntry.aspx?code=102&Nsubmenuid=3&Submenuid=7'", page.Html)
    End Sub

    <Fact>
    Public Sub ChoosingAnotherSubmenuListsItsReports()
        Dim page As Browser = WithModule("2")
        page.Fields("ddlsub") = "10"
        page.PostBack("ddlsub")
        Assert.Equal({"Stock Ledger"}, Reports(page))
    End Sub

    <Fact>
    Public Sub ChoosingSelectAgainEmptiesTheSubmenus()
        Dim page As Browser = WithModule("2")
        ' Posting the "--Select--" text as the module should leave the submenu list with no
        ' options.
        page.Fields("drpmodule") = "--Select--"
        page.PostBack("drpmodule")
        Assert.Empty(page.Options("ddlsub"))
    End Sub

    <Fact>
    Public Sub SearchListsOnlyReportsWhoseNamesHoldTheText()
        Dim page As Browser = WithModule("2")
        ' The mixed case checks that matching ignores case; the next search checks that an
        ' apostrophe in the text still matches.
        page.Fields("TxtSearch") = "sTOCK"
        page.PostBack("btnSearch")
        Assert.Equal({"Closing Stock", "O'Brien Stock"}, Reports(page))

        page.Fields("TxtSearch") = "o'brien"
        page.PostBack("btnSearch")
        Assert.Equal({"O'Brien Stock"}, Reports(page))

        page.Fields("TxtSearch") = "no such report"
        page.PostBack("btnSearch")
        ' TxtInit is read back from the answer's hidden field as "0" when nothing matches.
        Assert.Equal("0", page.Fields("TxtInit"))
        Assert.Contains(HidesList, page.Html)
    End Sub

    <Fact>
    Public Sub CloseGoesBackToTheMenuPage()
        Dim page As Browser = WithModule("2", "?value=5&Submenuid=7")
        page.PostBack("Close")
        ' Because redirects are not followed, the 302 and its Location can be checked. The value
        ' parameter comes back empty, while Submenuid is kept.
        Assert.Equal(Net.HttpStatusCode.Found, page.Answer.StatusCode)
        Assert.EndsWith("Details.aspx?value=&Submenuid=7", page.Answer.Headers.Location.OriginalString)

        ' Open drops the query, but Fields keeps the earlier page's values. Without Submenuid, the
        ' Location ends at "value=".
        page.Open()
        page.PostBack("Close")
        Assert.EndsWith("Details.aspx?value=", page.Answer.Headers.Location.OriginalString)
    End Sub
End Class
