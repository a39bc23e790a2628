''' <summary>
''' Tests of the HTML helper, checked by the strings and controls that each call gives back.
''' StripHtmlTags is checked for how it treats breaks, entities, script and style blocks, and how it
''' cuts the text. The AddTD overloads all work on one Table in a fixed order, because a True flag
''' starts a new row and later calls add cells to that row. RenderControl, ImageTag, LinkTag and
''' DataTable_To_TableControl are each checked against the exact markup or cell texts they should
''' give.
''' </summary>
Public Class HTMLTests

    <Fact>
    Public Sub StripHtmlTagsKeepsInnerBreaksAndCutsAtMaxLength()
        Dim markup As String = "<BR><p>Hi&nbsp;&nbsp;<b>there</b></p><script>alert('x')</script><style>p{}</style><br/>next<br />"
        ' The leading and trailing breaks are dropped and the inner "<br/>" becomes "<br>". The
        ' two &nbsp; become one space, and the script and style blocks go with their content.
        Assert.Equal("Hi there<br>next", HTML.StripHtmlTags(markup, False, 0))
        ' With True and 5, the result "Hi there<br>next" is cut to its first 5 characters, "Hi
        ' th", and "..." is added.
        Assert.Equal("Hi th...", HTML.StripHtmlTags(markup, True, 5))
    End Sub

    <Fact>
    Public Sub AddTDStartsRowsAndSetsClassesSpansAndControls()
        Dim table As New Table()
        ' A control stands in one cell at a time, so each call gets its own.
        Dim controls = Function() New List(Of Control) From {New Literal With {.Text = "x"}}
        ' A False flag on an empty table still opens the first row; "b" then joins that row.
        HTML.AddTD(table, False, "a")
        HTML.AddTD(table, False, "b", 2)
        ' The row class "tr1" goes to the row that this True call opens; "d" and "e" join it, and
        ' e's "tr2" leaves the row's class as it is.
        HTML.AddTD(table, True, "c", "td1", "tr1")
        HTML.AddTD(table, False, "d", controls())
        HTML.AddTD(table, False, "e", controls(), "td2", "tr2")
        HTML.AddTD(table, True, "f", controls(), 3)
        HTML.AddTD(table, True, "g", "td3", "tr3", 4)
        HTML.AddTD(table, True, "h", controls(), "td4", "tr4", 5)
        ' Each row reads as "rowclass:text/colspan/class/controls" for each cell; a ColumnSpan of
        ' 0 means no span was set.
        Dim rows As String() = table.Rows.Cast(Of TableRow)().Select(
            Function(r) r.CssClass & ":" & String.Join(",", r.Cells.Cast(Of TableCell)().Select(
                Function(c) c.Text & "/" & c.ColumnSpan & "/" & c.Attributes("class") & "/" & c.Controls.Count))).ToArray()
        Assert.Equal({":a/0//0,b/2//0", "tr1:c/0/td1/0,d/0//1,e/0/td2/1", ":f/3//1", "tr3:g/4/td3/0", "tr4:h/5/td4/1"}, rows)
    End Sub

    <Fact>
    Public Sub RenderControlGivesTheMarkup()
        Dim table As New Table()
        HTML.AddTD(table, True, "cell", 2)
        Dim markup As String = HTML.RenderControl(table)
        ' The pattern allows attributes on <table> and whitespace between tags; the cell has
        ' colspan but no class attribute.
        Assert.Matches("^<table[^>]*>\s*<tr>\s*<td colspan=""2"">cell</td>\s*</tr>\s*</table>$", markup)
    End Sub

    <Fact>
    Public Sub ImageAndLinkTags()
        Assert.Equal("<img src=""a.png"" alt=""Logo"" title=""Logo"" border=""0"" />", HTML.ImageTag("a.png", "Logo"))
        ' A non-empty onclick also adds the pointer style, and the last argument is put in
        ' verbatim before " />".
        Assert.Equal("<img src=""a.png"" alt=""Logo"" title=""Logo"" border=""0"" onclick=""go()"" style=""cursor:pointer"" width=""5"" />",
                     HTML.ImageTag("a.png", "Logo", "go()", "width=""5"""))
        Assert.Equal("<a href=""u"" target=""_blank"" onclick=""go()"">Go</a>", HTML.LinkTag("u", "Go", "go()", HTML.LinkTarget.blank))
        ' An empty onclick leaves out the attribute.
        Assert.Equal("<a href=""u"" target=""_self"">Go</a>", HTML.LinkTag("u", "Go", "", HTML.LinkTarget.self))
    End Sub

    <Fact>
    Public Sub DataTableBecomesAHeaderRowAndARowPerRecord()
        Dim dt As New DataTable()
        dt.Columns.Add("Name")
        dt.Columns.Add("Count", GetType(Integer))
        dt.Rows.Add("a", 1)
        dt.Rows.Add("b", 2)
        dt.Rows.Add("c", DBNull.Value)
        Dim table As New Table()
        HTML.Table.DataTable_To_TableControl(table, dt)
        ' The column names make a header row ahead of the data rows.
        Assert.IsType(Of TableHeaderRow)(table.Rows(0))
        ' The DBNull in "c" gives an empty cell text.
        Assert.Equal({"Name|Count", "a|1", "b|2", "c|"}, table.Rows.Cast(Of TableRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of TableCell)().Select(Function(c) c.Text))))
    End Sub

End Class
