' Writes business listings to one worksheet of an Excel workbook after dropping duplicates with
' the same name, address and phone key as the CSV export. Headers go in row 1 through AddHeader,
' which advances a shared column counter by reference. The counter's final value sizes the styled
' header range. Each kept listing then fills one row from row 2, with the counter reset per row
' and bumped only for included fields. The file is saved once all cells and column widths are set.
Imports ClosedXML.Excel
Imports Gxtractor.Models

Namespace Export
Public Class ExcelExporter
    Public Shared Sub ExportToExcel(filePath As String, listings As IEnumerable(Of BusinessListing), fields As ScrapeFieldOptions)
        ' 1. Deduplication logic (Name + Address + Phone triplet)
        Dim uniqueListings As New List(Of BusinessListing)
        Dim seen As New HashSet(Of String)

        For Each item In listings
            ' Name and address compare case-insensitively after trimming, phone only after
            ' trimming. A null part becomes empty text, and the first listing per key is kept in
            ' input order.
            Dim key = $"{item.Name?.Trim()?.ToLower()}|{item.Address?.Trim()?.ToLower()}|{item.Phone?.Trim()}"
            If Not seen.Contains(key) Then
                seen.Add(key)
                uniqueListings.Add(item)
            End If
        Next

        ' 2. Workbook Generation
        Using workbook As New XLWorkbook()
            Dim worksheet = workbook.Worksheets.Add("Gxtractor Leads")

            ' Build headers dynamically
            Dim colIndex As Integer = 1
            ' After these calls colIndex is one past the last header. With Name, Phone and
            ' Latitude/Longitude selected it ends at 5.
            If fields.IncludeName Then AddHeader(worksheet, colIndex, "Business Name")
            If fields.IncludePhone Then AddHeader(worksheet, colIndex, "Phone Number")
            If fields.IncludeEmail Then AddHeader(worksheet, colIndex, "Email")
            If fields.IncludeWebsite Then AddHeader(worksheet, colIndex, "Website URL")
            If fields.IncludeAddress Then AddHeader(worksheet, colIndex, "Full Address")
            If fields.IncludeCategory Then AddHeader(worksheet, colIndex, "Category")
            If fields.IncludeRating Then AddHeader(worksheet, colIndex, "Rating")
            If fields.IncludeReviews Then AddHeader(worksheet, colIndex, "Reviews Count")
            If fields.IncludeLatLng Then
                AddHeader(worksheet, colIndex, "Latitude")
                AddHeader(worksheet, colIndex, "Longitude")
            End If
            If fields.IncludeHours Then AddHeader(worksheet, colIndex, "Business Hours")
            If fields.IncludeMapsUrl Then AddHeader(worksheet, colIndex, "Google Maps URL")

            ' Format headers: Bold, highlight color, alignment
            Dim headerRange = worksheet.Range(1, 1, 1, Math.Max(1, colIndex - 1))
            headerRange.Style.Font.Bold = True
            headerRange.Style.Fill.BackgroundColor = XLColor.FromHtml("#1E293B") ' Midnight theme
            headerRange.Style.Font.FontColor = XLColor.White
            headerRange.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center

            ' 3. Insert Rows iteratively
            Dim rowIdx As Integer = 2
            For Each item In uniqueListings
                ' The counter is reset so each row starts again at column A, aligned with the
                ' headers.
                colIndex = 1
                ' In a single-line If, the statement after the colon also belongs to the Then
                ' branch. So colIndex advances only when the field is written, keeping each value
                ' under its header.
                If fields.IncludeName Then worksheet.Cell(rowIdx, colIndex).Value = item.Name : colIndex += 1
                If fields.IncludePhone Then worksheet.Cell(rowIdx, colIndex).Value = item.Phone : colIndex += 1
                If fields.IncludeEmail Then worksheet.Cell(rowIdx, colIndex).Value = item.Email : colIndex += 1
                If fields.IncludeWebsite Then worksheet.Cell(rowIdx, colIndex).Value = item.Website : colIndex += 1
                If fields.IncludeAddress Then worksheet.Cell(rowIdx, colIndex).Value = item.Address : colIndex += 1
                If fields.IncludeCategory Then worksheet.Cell(rowIdx, colIndex).Value = item.Category : colIndex += 1
                If fields.IncludeRating Then worksheet.Cell(rowIdx, colIndex).Value = item.Rating : colIndex += 1
                If fields.IncludeReviews Then worksheet.Cell(rowIdx, colIndex).Value = item.ReviewsCount : colIndex += 1
                ' Latitude and longitude fill two adjacent columns, matching the two headers added
                ' for the same flag.
                If fields.IncludeLatLng Then
                    worksheet.Cell(rowIdx, colIndex).Value = item.Latitude : colIndex += 1
                    worksheet.Cell(rowIdx, colIndex).Value = item.Longitude : colIndex += 1
                End If
                If fields.IncludeHours Then worksheet.Cell(rowIdx, colIndex).Value = item.BusinessHours : colIndex += 1
                If fields.IncludeMapsUrl Then worksheet.Cell(rowIdx, colIndex).Value = item.MapsUrl : colIndex += 1

                rowIdx += 1
            Next

            ' Auto-fit columns to content width
            worksheet.Columns().AdjustToContents()

            ' Saving is the last step inside the Using, so nothing reaches disk if an earlier step
            ' throws.
            workbook.SaveAs(filePath)
        End Using
    End Sub

    ''' <summary>
    ''' Writes a header into row 1 at the current column and moves the caller's counter on. Because
    ''' colIndex is ByRef, successive calls fill consecutive columns.
    ''' </summary>
    Private Shared Sub AddHeader(worksheet As IXLWorksheet, ByRef colIndex As Integer, text As String)
        worksheet.Cell(1, colIndex).Value = text
        colIndex += 1
    End Sub
End Class
End Namespace
