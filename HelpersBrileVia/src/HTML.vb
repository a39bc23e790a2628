''' <summary>
''' Turns HTML into plain text and builds small pieces of markup for Web Forms pages. StripHtmlTags
''' removes tags and collapses whitespace, keeping line breaks only when asked. Every shorter AddTD
''' overload fills in defaults and passes down to the seven-argument version, which appends a cell
''' to a Table control. RenderControl turns a control into its HTML string. ImageTag and LinkTag
''' format single elements, with LinkTag mapping the LinkTarget enum onto an underscore-prefixed
''' target. The nested Table class copies a DataTable into a Table control, header row first.
''' </summary>
Public Class HTML
    ''' <summary>
    ''' Stripping runs in a fixed order: breaks are shielded by a placeholder, then script and style
    ''' blocks are removed with their contents, then every remaining tag. For example
    ''' "&lt;p&gt;Hi&amp;nbsp;&amp;nbsp;&lt;b&gt;you&lt;/b&gt;&lt;/p&gt;" with maxLength 4 becomes
    ''' "Hi you" and then "Hi y...". A maxLength of zero or less means no cut, and the ellipsis adds
    ''' three characters beyond maxLength.
    ''' </summary>
    Public Shared Function StripHtmlTags(inString As String, removeBRs As Boolean, maxLength As Integer) As String
        Dim brs As String() = {"<br>", "<br/>", "<br />", "<br></br>"}
        If Not removeBRs Then
            For Each br As String In brs
                ' The placeholder has no angle brackets, so the tag pattern below leaves it alone.
                ' The match ignores case, so "<BR>" is kept too.
                inString = Replace(inString, br, "XXXBRXXX", , , CompareMethod.Text)
            Next
        End If
        ' [\s\S]*? spans newlines lazily, so each block ends at its first closing tag. This must
        ' run before the general tag pattern, which would remove only the tags and leave the
        ' script or style text behind.
        inString = System.Text.RegularExpressions.Regex.Replace(inString, "<script[^>]*>[\s\S]*?</script>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        inString = System.Text.RegularExpressions.Regex.Replace(inString, "<style[^>]*>[\s\S]*?</style>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' The lazy match removes each tag up to its first ">". Because "." excludes newlines here,
        ' a tag split across lines is not matched.
        inString = System.Text.RegularExpressions.Regex.Replace(inString, "<.*?>", "")
        If Not removeBRs Then
            ' Every kept break comes back as "<br>", whatever spelling it had.
            inString = Replace(inString, "XXXBRXXX", "<br>")
            ' Breaks are peeled off one at a time, with a trim between, so "<br> <br>Text" ends as
            ' "Text". The > "" test stops the loop once the string is empty.
            While inString > "" AndAlso inString.StartsWith("<br>")
                inString = inString.Substring(4)
                inString = inString.Trim
            End While
            While inString > "" AndAlso inString.EndsWith("<br>")
                inString = inString.Substring(0, inString.Length - 4)
                inString = inString.Trim
            End While
        End If
        ' &nbsp; is the only entity turned into text; any other entity stays as written.
        inString = Replace(inString, "&nbsp;", " ", , , CompareMethod.Text)
        ' One pass turns three spaces into two, so the loop repeats until no double space is left.
        While inString > "" AndAlso inString.IndexOf("  ") > -1
            inString = Replace(inString, "  ", " ")
        End While
        inString = inString.Trim()
        ' Length is counted on the cleaned, trimmed text, including any kept "<br>" markup.
        If maxLength > 0 And inString > "" AndAlso inString.Length > maxLength Then inString = inString.Substring(0, maxLength) & "..."
        Return inString
    End Function

    ''' <summary>
    ''' Each shorter overload supplies no controls, no class names and a span of 1 for whatever it
    ''' lacks, then calls through to the full version.
    ''' </summary>
    Public Shared Sub AddTD(tbl As Global.System.Web.UI.WebControls.Table, newRow As Boolean, text As String)
        AddTD(tbl, newRow, text, Nothing, "", 1)
    End Sub
    Public Shared Sub AddTD(tbl As Global.System.Web.UI.WebControls.Table, newRow As Boolean, text As String, controls As List(Of Global.System.Web.UI.Control))
        AddTD(tbl, newRow, text, controls, "", "", 1)
    End Sub
    Public Shared Sub AddTD(tbl As Global.System.Web.UI.WebControls.Table, newRow As Boolean, text As String, tdCssClass As String, trCssClass As String)
        AddTD(tbl, newRow, text, Nothing, tdCssClass, trCssClass, 1)
    End Sub
    Public Shared Sub AddTD(tbl As Global.System.Web.UI.WebControls.Table, newRow As Boolean, text As String, colspan As Integer)
        AddTD(tbl, newRow, text, Nothing, "", colspan)
    End Sub
    Public Shared Sub AddTD(tbl As Global.System.Web.UI.WebControls.Table, newRow As Boolean, text As String, controls As List(Of Global.System.Web.UI.Control), tdCssClass As String, trCssClass As String)
        AddTD(tbl, newRow, text, controls, tdCssClass, trCssClass, 1)
    End Sub
    Public Shared Sub AddTD(tbl As Global.System.Web.UI.WebControls.Table, newRow As Boolean, text As String, controls As List(Of Global.System.Web.UI.Control), colspan As Integer)
        AddTD(tbl, newRow, text, controls, "", "", colspan)
    End Sub
    Public Shared Sub AddTD(tbl As Global.System.Web.UI.WebControls.Table, newRow As Boolean, text As String, tdCssClass As String, trCssClass As String, colspan As Integer)
        AddTD(tbl, newRow, text, Nothing, tdCssClass, trCssClass, colspan)
    End Sub
    ''' <summary>
    ''' The cell goes on the last row. A new row is started when newRow is True or when the table
    ''' has no rows, so a first call works even with newRow False. trCssClass applies only to a
    ''' newly created row and is ignored otherwise. A colspan of 1 or less leaves the default span.
    ''' </summary>
    Public Shared Sub AddTD(tbl As Global.System.Web.UI.WebControls.Table, newRow As Boolean, text As String, controls As List(Of Global.System.Web.UI.Control), tdCssClass As String, trCssClass As String, colspan As Integer)
        Dim tr As Global.System.Web.UI.WebControls.TableRow
        If tbl.Rows.Count = 0 Or newRow Then
            tr = New Global.System.Web.UI.WebControls.TableRow
            tbl.Rows.Add(tr)
            If trCssClass > "" Then tr.CssClass = trCssClass
        Else
            tr = tbl.Rows(tbl.Rows.Count - 1)
        End If
        Dim td As New Global.System.Web.UI.WebControls.TableCell
        tr.Cells.Add(td)
        td.Text = text
        If colspan > 1 Then td.ColumnSpan = colspan
        If tdCssClass > "" Then td.Attributes.Add("class", tdCssClass)
        If Not controls Is Nothing Then
            For Each ctrl As Global.System.Web.UI.Control In controls
                td.Controls.Add(ctrl)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Rendering goes into an in-memory writer, and the collected markup is returned. Nothing is
    ''' written to the page response.
    ''' </summary>
    Public Shared Function RenderControl(ctrl As Global.System.Web.UI.Control) As String
        Dim sw As IO.StringWriter = New IO.StringWriter()
        Dim writer As System.Web.UI.HtmlTextWriter = New System.Web.UI.HtmlTextWriter(sw)
        ctrl.RenderControl(writer)
        Return sw.ToString()
    End Function

    ''' <summary>
    ''' LinkTag uses the member names as text with "_" in front, so renaming a member changes the
    ''' emitted target value.
    ''' </summary>
    Public Enum LinkTarget
        [self]
        blank
        parent
        top
    End Enum

    Public Shared Function ImageTag(src As String, alt As String, Optional onClick As String = "", Optional moreAttributes As String = "") As String
        ' alt fills both alt and title. A non-empty onClick also adds a pointer cursor. For
        ' example ImageTag("a.png", "Logo") gives <img src="a.png" alt="Logo" title="Logo"
        ' border="0" />.
        If onClick > "" Then onClick = String.Format(" onclick=""{0}"" style=""cursor:pointer""", onClick)
        If moreAttributes > "" Then moreAttributes = " " & moreAttributes
        Return String.Format("<img src=""{0}"" alt=""{1}"" title=""{1}"" border=""0""{2}{3} />", src, alt, onClick, moreAttributes)
    End Function

    Public Shared Function LinkTag(href As String, innerHTML As String, onClick As String, target As LinkTarget) As String
        ' For example LinkTarget.blank gives "_blank".
        Dim trg As String = "_" & [Enum].GetName(GetType(LinkTarget), target)
        If onClick > "" Then onClick = String.Format(" onclick=""{0}""", onClick)
        Return String.Format("<a href=""{0}"" target=""{1}""{2}>{3}</a>", href, trg, onClick, innerHTML)
    End Function

    Public Class [Table]
        ''' <summary>
        ''' Header cells are added to Rows(0), so the table should be empty on entry; otherwise they
        ''' land in whatever row is already first.
        ''' </summary>
        Public Shared Sub DataTable_To_TableControl(ByRef table As Global.System.Web.UI.WebControls.Table, dt As DataTable)
            ' Add a header row.
            table.Rows.Add(New Global.System.Web.UI.WebControls.TableHeaderRow())
            For Each column As Global.System.Data.DataColumn In dt.Columns
                table.Rows(0).Cells.Add(New Global.System.Web.UI.WebControls.TableHeaderCell() With {
                    .Text = column.ColumnName
                })
            Next column

            ' Add the data rows.
            For Each row As Global.System.Data.DataRow In dt.Rows
                table.Rows.Add(New Global.System.Web.UI.WebControls.TableRow())
                For Each column As Global.System.Data.DataColumn In dt.Columns
                    ' Each data cell goes into the row just added, which is always the last one. A
                    ' null value leaves the cell empty.
                    table.Rows(table.Rows.Count - 1).Cells.Add(New Global.System.Web.UI.WebControls.TableCell() With {
                        .Text = If(IsDBNull(row(column.ColumnName)), "", row(column.ColumnName))
                    })
                Next column
            Next row
        End Sub

    End Class

End Class
