Imports System.Collections
Imports System.IO
Imports System.Web.Script.Serialization
Imports MigraDocCore.DocumentObjectModel
Imports MigraDocCore.DocumentObjectModel.MigraDoc.DocumentObjectModel.Shapes
Imports MigraDocCore.Rendering

Namespace AstroReports
    ''' <summary>
    ''' Draws the reports. A section shows what the main program sends: an array of records as a
    ''' table with the keys as header row, one record as key/value rows, text as a paragraph.
    ''' </summary>
    Public Module ReportsUtil
        Private ReadOnly PageWidth As Unit = Unit.FromCentimeter(16)

        ''' <summary>
        ''' On Unix the PDF goes to xdg-open, because Mono cannot shell-open a document.
        ''' </summary>
        Public Sub ViewFile(filePath As String)
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Process.Start("xdg-open", """" & filePath & """")
            Else
                Process.Start(filePath)
            End If
        End Sub

        ''' <summary>
        ''' Writes the title, the first UserInfo record, each (heading, data) section in order,
        ''' the images scaled to the page width and the notes, and saves the PDF to the temp
        ''' folder under the report type and the time. Returns the path.
        ''' </summary>
        Public Function GenerateReport(reportType As String, title As String, userInfo As Object,
                                       sections As (Heading As String, Data As Object)(),
                                       Optional images As IEnumerable(Of MemoryStream) = Nothing,
                                       Optional notes As String = Nothing) As String
            Dim doc As New Document()
            Dim section = doc.AddSection()
            section.AddParagraph(title).Format.Font.Size = 16
            AddRecord(section, FirstRecord(userInfo))
            For Each s In sections
                AddSection(section, s.Heading, s.Data)
            Next
            If images IsNot Nothing Then
                If ImageSource.ImageSourceImpl Is Nothing Then
                    ImageSource.ImageSourceImpl = New PdfSharpCore.Utils.ImageSharpImageSource(Of SixLabors.ImageSharp.PixelFormats.Rgba32)()
                End If
                Dim n As Integer = 0
                For Each img In images
                    n += 1
                    Dim bytes = img.ToArray()
                    Dim shape = section.AddImage(ImageSource.FromBinary("chart" & n, Function() bytes))
                    shape.Width = PageWidth
                    shape.LockAspectRatio = True
                Next
            End If
            If Not String.IsNullOrEmpty(notes) Then AddSection(section, "Notes", notes)

            Dim pdfPath = Path.Combine(Path.GetTempPath(), $"{reportType}_{DateTime.Now:yyyyMMdd_HHmmss_fff}.pdf")
            Dim renderer As New PdfDocumentRenderer() With {.Document = doc}
            renderer.RenderDocument()
            renderer.PdfDocument.Save(pdfPath)
            Return pdfPath
        End Function

        Public Function FirstRecord(data As Object) As Object
            Dim list = TryCast(data, IList)
            If list IsNot Nothing AndAlso list.Count > 0 Then Return list(0)
            Return data
        End Function

        ''' <summary>
        ''' Draws one section under its heading.
        ''' </summary>
        Public Sub AddSection(section As Section, heading As String, data As Object)
            Dim head = section.AddParagraph(heading)
            head.Format.Font.Bold = True
            head.Format.SpaceBefore = Unit.FromPoint(10)
            Dim records = TryCast(data, IList)
            If records IsNot Nothing AndAlso records.Count > 0 AndAlso TypeOf records(0) Is IDictionary Then
                Dim keys = CType(records(0), IDictionary).Keys.Cast(Of Object).ToList()
                Dim table = NewTable(section, keys.Count)
                Dim header = table.AddRow()
                header.Format.Font.Bold = True
                For c = 0 To keys.Count - 1
                    header.Cells(c).AddParagraph(CStr(keys(c)))
                Next
                For Each rec As IDictionary In records
                    Dim row = table.AddRow()
                    For c = 0 To keys.Count - 1
                        row.Cells(c).AddParagraph(AsText(rec(keys(c))))
                    Next
                Next
            ElseIf records IsNot Nothing Then
                For Each item In records
                    section.AddParagraph(AsText(item))
                Next
            Else
                AddRecord(section, data)
            End If
        End Sub

        ''' <summary>
        ''' One record as key/value rows; anything else as a paragraph.
        ''' </summary>
        Private Sub AddRecord(section As Section, data As Object)
            Dim rec = TryCast(data, IDictionary)
            If rec Is Nothing Then
                section.AddParagraph(AsText(data))
                Return
            End If
            Dim table = NewTable(section, 2)
            For Each key In rec.Keys
                Dim row = table.AddRow()
                row.Cells(0).AddParagraph(CStr(key))
                row.Cells(1).AddParagraph(AsText(rec(key)))
            Next
        End Sub

        Private Function NewTable(section As Section, columns As Integer) As Tables.Table
            Dim table = section.AddTable()
            table.Borders.Width = 0.5
            table.Format.Font.Size = 8
            For c = 1 To columns
                table.AddColumn(Unit.FromCentimeter(PageWidth.Centimeter / columns))
            Next
            Return table
        End Function

        Private Function AsText(value As Object) As String
            If TypeOf value Is IDictionary OrElse TypeOf value Is IList Then Return New JavaScriptSerializer().Serialize(value)
            Return Convert.ToString(value)
        End Function
    End Module
End Namespace
