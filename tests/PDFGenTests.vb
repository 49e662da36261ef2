Imports System.IO
Imports System.Web.Script.Serialization
Imports Xunit

''' <summary>
''' Runs PDFGen's Main as the main program starts it, on input made here in the main program's
''' format: a JSON object whose values are JSON strings, then each image after "ѬѬ". The PDF is
''' read back with poppler's pdftotext and pdfimages; the viewer is the stand-in stubs/xdg-open.
''' </summary>
Public Class PDFGenTests
    Implements IDisposable

    ''' <summary>
    ''' Set one second back so a PDF written in the same second the test began still passes the
    ''' last-write filter in NewPdfs, while older PDFs in the temp folder are ignored.
    ''' </summary>
    Private ReadOnly started As DateTime = DateTime.Now.AddSeconds(-1)
    Private ReadOnly output As New StringWriter()
    ''' <summary>
    ''' The name holds spaces on purpose so the split-path test has pieces to pass; the "N" GUID
    ''' format gives 32 hex digits, so each test has its own file.
    ''' </summary>
    Private ReadOnly input As String = Path.Combine(Path.GetTempPath(), "astro input " & Guid.NewGuid().ToString("N") & ".txt")

    Public Sub New()
        ' An empty reader makes any console read return end of input instead of waiting.
        Console.SetOut(output)
        Console.SetIn(New StringReader(""))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Real stdout is restored, and ExitCode is reset because Main sets it to 1 on error and it
        ' belongs to the whole process.
        Console.SetOut(New StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
        Environment.ExitCode = 0
        For Each pdf In NewPdfs("*")
            File.Delete(pdf)
        Next
    End Sub

    ''' <summary>
    ''' The values are unique markers, so pdftotext output shows which sections reached the page.
    ''' </summary>
    Private Shared ReadOnly Sections As New Dictionary(Of String, Object) From {
        {"UserInfo", {New Dictionary(Of String, Object) From {{"Name", "Ravi Kumar"}, {"Place", "New Delhi"}, {"Eventname", "Griha Pravesh"}, {"MatchNotes", "notes-text"}}}},
        {"HouseInfo", {Row("Cusp", "house-row-1"), Row("Cusp", "house-row-2")}},
        {"PlanetInfo", {Row("Planet", "planet-row-1")}},
        {"AntaraDBAInfo", {Row("Bhukti", "antara-row-1")}},
        {"Antara", {Row("Bhukti", "antara-row-1")}},
        {"RPInfo", Row("Day lord", "rp-value")},
        {"Prediction", "prediction-text"},
        {"Personality", "personality-text"},
        {"Dasa", {Row("Dasa", "dasa-row-1")}},
        {"Sukshma", {Row("Sukshma", "sukshma-row-1")}},
        {"Saptaka", {Row("Saptaka", "saptaka-row-1")}},
        {"Astaka", {Row("Astaka", "astaka-row-1")}},
        {"CategoryInfo", {Row("Category", "category-row-1")}},
        {"ClientInfo", {Row("Client", "client-row-1")}},
        {"ProspectInfo", {Row("Name", "prospect-name")}},
        {"MuhurthaInfo", {Row("Date", "muhurtha-row-1")}}}

    ''' <summary>
    ''' Each row carries its own column plus a "Note" column.
    ''' </summary>
    Private Shared Function Row(key As String, value As String) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {{key, value}, {"Note", "x"}}
    End Function

    ' A 2 x 2 PNG.
    Private Const Png As String = "iVBORw0KGgoAAAANSUhEUgAAAAIAAAACCAIAAAD91JpzAAAAEElEQVR4nGM4kWIERAwQCgAorgV5QuEn7gAAAABJRU5ErkJggg=="

    Private Sub WriteInput(images As Integer)
        Dim json As New JavaScriptSerializer()
        ' Each section is serialized on its own, then the outer object maps section names to those
        ' JSON strings.
        Dim text = json.Serialize(Sections.ToDictionary(Function(s) s.Key, Function(s) json.Serialize(s.Value)))
        ' Each image adds "ѬѬ" and the PNG, so 2 gives "…}ѬѬ<png>ѬѬ<png>" and 0 adds nothing.
        File.WriteAllText(input, text & String.Concat(Enumerable.Repeat("ѬѬ" & Png, images)))
    End Sub

    Private Function NewPdfs(prefix As String) As String()
        ' The pattern is prefix_*.pdf, so "*" matches a PDF of any report.
        Return Directory.GetFiles(Path.GetTempPath(), prefix & "_*.pdf").Where(Function(f) File.GetLastWriteTime(f) >= started).ToArray()
    End Function

    Private Shared Function Run(tool As String, args As String) As String
        Dim p = Process.Start(New ProcessStartInfo(tool, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Standard output is read to the end before WaitForExit, so a full pipe cannot stall the
        ' child while the test waits on it.
        Dim text = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return text
    End Function

    <Theory>
    <InlineData("OnePageReport", "OnePageReport", 1, "House cusps|house-row-2|planet-row-1|antara-row-1|Ruling planets|rp-value")>
    <InlineData("AnnualHoroscope", "OnePageReport", 1, "house-row-2|rp-value")>
    <InlineData("DBAReport", "DBAReport", 0, "dasa-row-1|antara-row-1|sukshma-row-1")>
    <InlineData("PersonalityReport", "PersonalityReport", 1, "personality-text")>
    <InlineData("PredictionReport", "PredictionReport", 1, "house-row-2|rp-value|prediction-text")>
    <InlineData("CategoryReport", "CategoryReport", 0, "category-row-1")>
    <InlineData("ClientReport", "ClientReport", 0, "client-row-1")>
    <InlineData("FullKPReport", "FullKPReport", 2, "house-row-2|planet-row-1|rp-value|prediction-text|personality-text|dasa-row-1|sukshma-row-1")>
    <InlineData("FullVedicReport", "FullVedicReport", 2, "house-row-2|prediction-text|sukshma-row-1|saptaka-row-1|astaka-row-1")>
    <InlineData("MatchMakingReport", "MatchMakingReport", 2, "prospect-name|notes-text")>
    <InlineData("MuhurthaReport", "MuhurthaReport", 0, "Muhurtha Report: Griha Pravesh|muhurtha-row-1")>
    Public Sub EachReportTypeMakesItsPdf(reportType As String, pdfPrefix As String, images As Integer, expected As String)
        ' The columns are the type passed to Main, the expected PDF prefix, the image count and
        ' the markers; AnnualHoroscope writes a OnePageReport file.
        WriteInput(images)
        PDFGen.Module1.Main({reportType, input})

        Dim pdf = Assert.Single(NewPdfs(pdfPrefix))
        ' With "-" as the output, pdftotext writes the text to stdout, which Run returns.
        Dim text = Run("pdftotext", $"-layout ""{pdf}"" -")
        Assert.Contains("Ravi Kumar", text)
        Assert.Contains("New Delhi", text)
        For Each marker In expected.Split("|"c)
            Assert.Contains(marker, text)
        Next
        ' pdfimages -list prints a header and then one row per image; counting the lines that
        ' contain " image " gives the number of images embedded.
        Assert.Equal(images, Run("pdfimages", $"-list ""{pdf}""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Count(Function(l) l.Contains(" image ")))
        ' Main deletes its input file after a report.
        Assert.False(File.Exists(input))
    End Sub

    <Fact>
    Public Sub TooFewArgumentsPrintTheUsage()
        ' With a single argument, Main prints the usage line and sets the exit code to 1.
        PDFGen.Module1.Main({"OnePageReport"})
        Assert.Contains("Error: Invalid arguments. Expected: ReportType FilePath", output.ToString())
        Assert.Equal(1, Environment.ExitCode)
    End Sub

    <Fact>
    Public Sub UnknownTypeMakesNothingButDeletesTheInput()
        WriteInput(1)
        ' A path with spaces arrives in pieces and is joined again.
        Dim pieces = input.Split(" "c)
        ' The path arrives as several arguments; deleting the file shows Main joined them back
        ' into the real path.
        PDFGen.Module1.Main({"NoSuchReport"}.Concat(pieces).ToArray())
        Assert.Empty(NewPdfs("*"))
        Assert.False(File.Exists(input))
    End Sub

    <Fact>
    Public Sub MissingImageSectionPrintsTheStackTrace()
        ' No "ѬѬ" section is written, while a one-page report expects one image.
        WriteInput(0)
        PDFGen.Module1.Main({"OnePageReport", input})
        Assert.Contains("Call1pageReport", output.ToString())
        ' The default message is built the same way Main's exception builds it, so the check does
        ' not depend on the UI language.
        Assert.Contains(New IndexOutOfRangeException().Message, output.ToString())
        Assert.Equal(1, Environment.ExitCode)
        Assert.Empty(NewPdfs("*"))
        Assert.False(File.Exists(input))
    End Sub
End Class
