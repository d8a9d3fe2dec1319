' Runs both exporters on four listings: the first three are one business written with different
' case and spacing, and the fourth differs only in phone. Each test checks that the first copy
' survives with its own rating and coordinates, that the fourth row is kept, and which columns
' each option set writes.
Imports ClosedXML.Excel

Public Class ExportTests
    ' The second and third differ from the first only in case and spaces of name and address
    Private ReadOnly listings As BusinessListing() = {
        New BusinessListing With {.Name = "Joe's Cafe", .Address = "1 High St", .Phone = "555", .Rating = "4.5", .Latitude = "51.5", .Longitude = "-0.1"},
        New BusinessListing With {.Name = "joe's cafe ", .Address = "1 HIGH ST", .Phone = "555"},
        New BusinessListing With {.Name = "JOE'S CAFE", .Address = " 1 high st", .Phone = "555"},
        New BusinessListing With {.Name = "Joe's Cafe", .Address = "1 High St", .Phone = "556"}}

    <Fact>
    Public Sub CsvDropsDuplicatesAndWritesTheSelectedColumns()
        Dim path = IO.Path.GetTempFileName()
        ' Email is switched off and latitude and longitude on, so the header has no Email column
        ' but gains two coordinate columns, and Business Hours stays out.
        CsvExporter.ExportToCsv(path, listings, New ScrapeFieldOptions With {.IncludeEmail = False, .IncludeLatLng = True})
        Dim lines = File.ReadAllLines(path)
        Assert.Equal({"Business Name,Phone Number,Website URL,Full Address,Category,Rating,Reviews Count,Latitude,Longitude,Google Maps URL",
                      "Joe's Cafe,555,,1 High St,,4.5,,51.5,-0.1,",
                      "Joe's Cafe,556,,1 High St,,,,,,"}, lines)
    End Sub

    <Fact>
    Public Sub ExcelDropsDuplicatesAndWritesTheSelectedColumns()
        ' Appending the extension gives an .xlsx name for a file that does not exist yet.
        Dim path = IO.Path.GetTempFileName() & ".xlsx"
        ExcelExporter.ExportToExcel(path, listings, New ScrapeFieldOptions With {.IncludeWebsite = False, .IncludeHours = True})
        Using workbook As New XLWorkbook(path)
            Dim sheet = workbook.Worksheet("Gxtractor Leads")
            ' Three rows are used: the header plus the two listings left after duplicates are
            ' dropped.
            Assert.Equal(3, sheet.LastRowUsed().RowNumber())
            ' Nine columns: the default set without Website, plus Business Hours.
            Assert.Equal(9, sheet.LastColumnUsed().ColumnNumber())
            Assert.Equal({"Business Name", "Phone Number", "Email", "Full Address", "Category", "Rating", "Reviews Count", "Business Hours", "Google Maps URL"},
                         sheet.Row(1).Cells(1, 9).Select(Function(c) c.GetString()))
            Assert.Equal({"Joe's Cafe", "555", "", "1 High St", "", "4.5"}, sheet.Row(2).Cells(1, 6).Select(Function(c) c.GetString()))
            Assert.Equal("556", sheet.Cell(3, 2).GetString())
        End Using
    End Sub
End Class
