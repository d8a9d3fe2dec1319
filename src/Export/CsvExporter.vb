' Writes business listings to a CSV file after dropping duplicates. The single shared method first
' keeps only the first listing for each name, address and phone combination. It then writes one
' header record and one record per kept listing. Every column is gated by the same
' ScrapeFieldOptions flag in both passes, so headers and values line up.
Imports CsvHelper
Imports CsvHelper.Configuration
Imports System.Globalization
Imports System.IO
Imports Gxtractor.Models

Namespace Export
Public Class CsvExporter
    Public Shared Sub ExportToCsv(filePath As String, listings As IEnumerable(Of BusinessListing), fields As ScrapeFieldOptions)
        ' 1. Deduplication logic (Name + Address + Phone triplet)
        Dim uniqueListings As New List(Of BusinessListing)
        Dim seen As New HashSet(Of String)

        For Each item In listings
            ' Name and address are trimmed and lowercased, but phone is only trimmed. So "Joe's
            ' Diner " and "joe's diner" at the same address and phone give one key, while phones
            ' formatted differently stay distinct. A null part becomes empty text, so null and ""
            ' produce the same key.
            Dim key = $"{item.Name?.Trim()?.ToLower()}|{item.Address?.Trim()?.ToLower()}|{item.Phone?.Trim()}"
            ' The first listing with a given key wins, and the written rows keep the input order.
            If Not seen.Contains(key) Then
                seen.Add(key)
                uniqueListings.Add(item)
            End If
        Next

        ' 2. CSV Configuration & Formatting
        Dim config As New CsvConfiguration(CultureInfo.InvariantCulture) With {.HasHeaderRecord = True}

        ' StreamWriter creates or overwrites the file. The inner Using disposes the CsvWriter
        ' first, so buffered output reaches the stream before the stream closes.
        Using writer As New StreamWriter(filePath)
            Using csv As New CsvWriter(writer, config)
                ' Write Headers dynamically based on selected fields
                If fields.IncludeName Then csv.WriteField("Business Name")
                If fields.IncludePhone Then csv.WriteField("Phone Number")
                If fields.IncludeEmail Then csv.WriteField("Email")
                If fields.IncludeWebsite Then csv.WriteField("Website URL")
                If fields.IncludeAddress Then csv.WriteField("Full Address")
                If fields.IncludeCategory Then csv.WriteField("Category")
                If fields.IncludeRating Then csv.WriteField("Rating")
                If fields.IncludeReviews Then csv.WriteField("Reviews Count")
                ' One flag controls two columns, both here and in the data loop.
                If fields.IncludeLatLng Then
                    csv.WriteField("Latitude")
                    csv.WriteField("Longitude")
                End If
                If fields.IncludeHours Then csv.WriteField("Business Hours")
                If fields.IncludeMapsUrl Then csv.WriteField("Google Maps URL")

                csv.NextRecord()

                For Each listing In uniqueListings
                    If fields.IncludeName Then csv.WriteField(listing.Name)
                    If fields.IncludePhone Then csv.WriteField(listing.Phone)
                    If fields.IncludeEmail Then csv.WriteField(listing.Email)
                    If fields.IncludeWebsite Then csv.WriteField(listing.Website)
                    If fields.IncludeAddress Then csv.WriteField(listing.Address)
                    If fields.IncludeCategory Then csv.WriteField(listing.Category)
                    If fields.IncludeRating Then csv.WriteField(listing.Rating)
                    If fields.IncludeReviews Then csv.WriteField(listing.ReviewsCount)
                    If fields.IncludeLatLng Then
                        csv.WriteField(listing.Latitude)
                        csv.WriteField(listing.Longitude)
                    End If
                    If fields.IncludeHours Then csv.WriteField(listing.BusinessHours)
                    If fields.IncludeMapsUrl Then csv.WriteField(listing.MapsUrl)

                    csv.NextRecord()
                Next
            End Using
        End Using
    End Sub
End Class
End Namespace
