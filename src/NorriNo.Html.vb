' Builds a printable HTML journal voucher as one string by reading the form's current controls.
' The function reads the company name in sCompName, the voucher type, branch, number and date
' controls, every row of DataGridView1, and the two total text boxes, so the output reflects
' whatever the form shows at the moment of the call. The markup is appended in document order: a
' centred title, a one-row header table with the document id and date, a bordered seven-column
' line table followed by a total row, and a signature block.
Imports MySql.Data.MySqlClient
Partial Public Class NorriNo
    Inherits System.Windows.Forms.Form

#Region "toHTML"
    Private Function ConvertToHtmlFile() As String
        ' Every Append adds to the end of the builder, so the order of the calls below is exactly
        ' the order of the markup in the result.
        Dim ExportData As New System.Text.StringBuilder

        ExportData.Append("<html xmlns='http://www.w3.org/1999/xhtml'>")

        ExportData.Append("<head>")
        ExportData.Append("<title>")
        ExportData.Append("</title>")

        ExportData.Append("<style>")
        ExportData.Append("p.ex1 {")
        ExportData.Append("padding-bottom: 25px;")
        ExportData.Append("}")
        ExportData.Append("</style>")

        ExportData.Append("</head>")

        ExportData.Append("<body>")

        ExportData.Append("<br />")
        ExportData.Append("<center><h1>" & sCompName & "</center></h1>")
        ExportData.Append("<center><h3>Journal Voucher</center></h3>")
        ExportData.Append("</p>")
        ExportData.Append("</p>")

        ' Header table with a single row holding two label and value pairs, each value in a
        ' blue-bordered cell.
        ExportData.Append("<table width='100%' align='center' cellpadding='5' cellspacing='0' style='font-size:x-small;'>")
        ExportData.Append("<tr align='left' valign='top'>")
        ExportData.Append("<td width='90px' align='left' valign='top'>Document :</td>")
        ExportData.Append("<td width='120px' align='left' valign='top' style='border: solid 1px blue;'>")
        ' The branch code is trimmed but the type and number are not, so type "JV", branch " 01 "
        ' and number "15" give "JV - 01-15".
        ExportData.Append(vochtype.Text & " - " & Trim(brancode.Text) & "-" & vochno.Text)
        ExportData.Append("</td>")

        ExportData.Append("<td width='90px' align='right' valign='top'>Date :</td>")
        ExportData.Append("<td width='120px' align='left' valign='top' style='border: solid 1px blue;'>")
        ' The custom format gives a two-digit day, the month abbreviation of the current culture
        ' and a four-digit year, so day 5 of March in an English culture renders as "05-Mar"
        ' followed by the year.
        ExportData.Append(Format(vochdate.Value, "dd-MMM-yyyy"))
        ExportData.Append("</td>")

        ExportData.Append("</tr>")

        ExportData.Append("</table>")
        ExportData.Append("</p>")
        ExportData.Append("</p>")


        ' Line table with seven columns; the header cells, the per-row cells in the loop and the
        ' total row must keep the same count and order, or the columns shift.
        ExportData.Append("<table width='100%' align='center' border='1px' cellpadding='5' cellspacing='0' ")
        ExportData.Append("style='border: solid 1px Silver; font-size: x-small;'>")

        ExportData.Append("<tr align='center' valign='top'>")

        ExportData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("<strong>")
        ExportData.Append("S.No.")
        ExportData.Append("</strong>")
        ExportData.Append("</td>")

        ExportData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("<strong>")
        ExportData.Append("Account_Code")
        ExportData.Append("</strong>")
        ExportData.Append("</td>")

        ExportData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("<strong>")
        ExportData.Append("Account_Description")
        ExportData.Append("</strong>")
        ExportData.Append("</td>")

        ExportData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("<strong>")
        ExportData.Append("Reference")
        ExportData.Append("</strong>")
        ExportData.Append("</td>")

        ExportData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("<strong>")
        ExportData.Append("Remarks")
        ExportData.Append("</strong>")
        ExportData.Append("</td>")

        ExportData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("<strong>")
        ExportData.Append("Debit")
        ExportData.Append("</strong>")
        ExportData.Append("</td>")

        ExportData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("<strong>")
        ExportData.Append("Credit")
        ExportData.Append("</strong>")
        ExportData.Append("</td>")

        ExportData.Append("</tr>")

        ' One table row is written per grid row, indexed from 0 to Count - 1; an empty grid yields
        ' no line rows, but the header and the total row are still written. Each cell lookup is by
        ' column name, so the grid must have columns named tranno, acctcode, acctdesc, refno,
        ' remarks, dramount and cramount.
        For i = 0 To DataGridView1.Rows.Count - 1
            ExportData.Append("<tr align='left' valign='top'>")

            ExportData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
            ' A DBNull cell is written as a non-breaking space so the cell keeps its height and
            ' border. Any other value is appended as its string form, the text cells HTML-encoded.
            If IsDBNull(DataGridView1.Rows(i).Cells("tranno").Value) Then
                ExportData.Append("&nbsp;")
            Else
                ' Append receives the cell value as an Object and writes its ToString form, so a
                ' number follows the current culture's formatting and is not HTML-encoded. A value
                ' of Nothing appends nothing, which leaves the cell empty rather than holding a
                ' space.
                ExportData.Append(DataGridView1.Rows(i).Cells("tranno").Value)
            End If
            ExportData.Append("</td>")

            ExportData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
            If IsDBNull(DataGridView1.Rows(i).Cells("acctcode").Value) Then
                ExportData.Append("&nbsp;")
            Else
                ' HtmlEncode takes a string, so the cell value is converted to one first; text
                ' such as "A&B" is written as "A&amp;B" and cannot break the table markup.
                ExportData.Append(System.Net.WebUtility.HtmlEncode(DataGridView1.Rows(i).Cells("acctcode").Value))
            End If
            ExportData.Append("</td>")

            ExportData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
            If IsDBNull(DataGridView1.Rows(i).Cells("acctdesc").Value) Then
                ExportData.Append("&nbsp;")
            Else
                ExportData.Append(System.Net.WebUtility.HtmlEncode(DataGridView1.Rows(i).Cells("acctdesc").Value))
            End If
            ExportData.Append("</td>")

            ExportData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
            If IsDBNull(DataGridView1.Rows(i).Cells("refno").Value) Then
                ExportData.Append("&nbsp;")
            Else
                ExportData.Append(System.Net.WebUtility.HtmlEncode(DataGridView1.Rows(i).Cells("refno").Value))
            End If
            ExportData.Append("</td>")

            ExportData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
            If IsDBNull(DataGridView1.Rows(i).Cells("remarks").Value) Then
                ExportData.Append("&nbsp;")
            Else
                ExportData.Append(System.Net.WebUtility.HtmlEncode(DataGridView1.Rows(i).Cells("remarks").Value))
            End If
            ExportData.Append("</td>")

            ExportData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
            If IsDBNull(DataGridView1.Rows(i).Cells("dramount").Value) Then
                ExportData.Append("&nbsp;")
            Else
                ' Debit and credit values are written as stored in the grid, with no fixed decimal
                ' places, so the column shows whatever precision each value carries.
                ExportData.Append(DataGridView1.Rows(i).Cells("dramount").Value)
            End If
            ExportData.Append("</td>")

            ExportData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
            If IsDBNull(DataGridView1.Rows(i).Cells("cramount").Value) Then
                ExportData.Append("&nbsp;")
            Else
                ExportData.Append(DataGridView1.Rows(i).Cells("cramount").Value)
            End If
            ExportData.Append("</td>")


            ExportData.Append("</tr>")

        Next

        ' The total row keeps all seven cells so its borders line up with the rows above: four
        ' empty cells, the label in the Remarks column, then the two totals under Debit and
        ' Credit.
        ExportData.Append("<tr align='left' valign='top'>")

        ExportData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("</td>")

        ExportData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("</td>")

        ExportData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("</td>")

        ExportData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("</td>")

        ExportData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append("Total : ")
        ExportData.Append("</td>")

        ExportData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        ' The totals are copied from the Tdramount and Tcramount text boxes as displayed, not
        ' summed from the grid rows here, so they match the rows only if those boxes were kept up
        ' to date.
        ExportData.Append(Tdramount.Text)
        ExportData.Append("</td>")

        ExportData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        ExportData.Append(Tcramount.Text)
        ExportData.Append("</td>")

        ExportData.Append("</tr>")

        ExportData.Append("</table>")

        ' The four line breaks leave vertical space above the signature rules.
        ExportData.Append("<br />")
        ExportData.Append("<br />")
        ExportData.Append("<br />")
        ExportData.Append("<br />")
        ' Signature block: the first row draws a horizontal rule in each of two cells, and the
        ' second row puts the captions "Accounts" and "Verified By" beneath them.
        ExportData.Append("<table width='100%' align='center' cellpadding='5' cellspacing='0' style='font-size: small;'>")

        ExportData.Append("<tr align='center' valign='top'>")
        ExportData.Append("<td width='200px' align='left' valign='top' ><hr style='border: 1px solid black;'/></td>")
        ExportData.Append("<td width='200px' align='right' valign='top' ><hr style='border: 1px solid black;'/></td>")
        ExportData.Append("</tr>")
        ExportData.Append("<tr align='center' valign='top'>")
        ExportData.Append("<td width='200px' align='left' valign='top' >Accounts</td>")
        ExportData.Append("<td width='200px' align='right' valign='top' >Verified By</td>")
        ExportData.Append("</tr>")

        ExportData.Append("</table>")
        ExportData.Append("<br />")
        ExportData.Append("<br />")
        ExportData.Append("</body>")
        ExportData.Append("</html>")


        ' Only the markup is returned; nothing is saved or shown here, so writing the string to a
        ' file or a viewer is up to the caller.
        Return ExportData.ToString()
    End Function
#End Region

End Class
