''' <summary>
''' The print preview: RefrPrnt fills the document's branch, type and number and hands the page
''' that ConvertToHtmlFile built to WebBrowser1, which shows it and prints it from its own menu.
''' </summary>
Public Class ShowHTMLRpt

End Class
