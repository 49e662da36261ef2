' Console entry point that reads a report request from a file, picks a report builder by the
' requested type name, and hands each builder's GenerateReport result to ReportsUtil.ViewFile.
' Main takes the type from the first argument, rebuilds the file path from the rest, and routes
' the file text to one Call method. Each of those treats the text, or its first
' delimiter-separated segment, as a JSON envelope whose properties are themselves JSON strings, so
' every section is deserialized a second time before it reaches a report constructor along with
' any decoded images. Main deletes the input file once it finishes, whether the report succeeded
' or failed.
Imports PDFGen.AstroReports
Imports System.Web.Script.Serialization
Imports System.IO
Public Module Module1
    ''' <summary>
    ''' Separator between the JSON segment and the base64 image segments in the input file; every
    ''' Call method that splits its text uses it.
    ''' </summary>
    Dim delimiter As String = "ѬѬ"
    Sub Main(args As String())
        Dim inputFilePath As String = String.Empty
        Try
            Console.BackgroundColor = ConsoleColor.White
            Console.Clear()
            Console.ForegroundColor = ConsoleColor.Blue
            Console.Title = "ASTRO REPORT"
            Console.Write("      Generating Report Please wait ... ")


            ' With fewer than two arguments there is no path, so the run stops with exit code 1,
            ' and ReadLine holds the console open so the message stays visible.
            If args.Length < 2 Then
                Console.WriteLine("Error: Invalid arguments. Expected: ReportType FilePath")
                Environment.ExitCode = 1
                Console.ReadLine()
                Return
            End If

            Dim reportType As String = args(0)
            ' Every argument after the report type is rejoined with single spaces. A path such as
            ' C:\My Reports\in.txt that arrived as the two arguments "C:\My" and "Reports\in.txt"
            ' becomes one path again.
            Dim filePath As List(Of String) = args.ToList()
            filePath.RemoveAt(0)
            inputFilePath = String.Join(" ", filePath.ToArray())
            Dim fileContent As String = File.ReadAllText(inputFilePath.Trim())

            ' AnnualHoroscope reuses the one-page builder. A type name that matches no branch does
            ' nothing, and the exit code stays at its default.
            If reportType = "OnePageReport" Then
                Call1pageReport(fileContent)
            ElseIf reportType = "DBAReport" Then
                callDBAReport(fileContent)
            ElseIf reportType = "PersonalityReport" Then
                CallpersonalityReport(fileContent)
            ElseIf reportType = "PredictionReport" Then
                CallPredictionReport(fileContent)
            ElseIf reportType = "CategoryReport" Then
                CallCategoryReport(fileContent)
            ElseIf reportType = "ClientReport" Then
                CallClientReport(fileContent)
            ElseIf reportType = "FullKPReport" Then
                CallKPfullpageReport(fileContent)
            ElseIf reportType = "FullVedicReport" Then
                CallVedicFullpageReport(fileContent)
            ElseIf reportType = "MatchMakingReport" Then
                CallMatchMakingReport(fileContent)
            ElseIf reportType = "AnnualHoroscope" Then
                Call1pageReport(fileContent)
            ElseIf reportType = "MuhurthaReport" Then
                callMuhurtham(fileContent)
            End If
        Catch ex As Exception
            ' The message, then the stack trace, and a failing exit code for the caller. ReadLine
            ' keeps the console open so it can be read.
            Console.WriteLine(ex.Message)
            Console.Write(ex.StackTrace)
            Environment.ExitCode = 1
            Console.ReadLine()
        Finally
            ' This runs after success, after a caught failure and after the early return. On that
            ' early return inputFilePath is still empty, so the guard skips deletion.
            If Not String.IsNullOrWhiteSpace(inputFilePath) AndAlso File.Exists(inputFilePath) Then
                File.Delete(inputFilePath)
            End If
        End Try
    End Sub
    Private Sub callMuhurtham(sJsonobj As String)
        ' No split here: the whole file is the JSON envelope, and each section is deserialized
        ' again from its string value. UserInfo comes back as an array, so userobj(0) is its first
        ' record, and the event name is read from that record.
        Dim obj = New JavaScriptSerializer().Deserialize(Of Object)(sJsonobj)
        Dim userobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("UserInfo"))
        Dim muhurtaObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("MuhurthaInfo"))
        Dim report As MuhurtamReport = New MuhurtamReport(userobj, muhurtaObj, userobj(0)("Eventname"))
        ReportsUtil.ViewFile(report.GenerateReport)
    End Sub
    Private Sub CallClientReport(sJsonobj As String)
        ' Same two-stage decoding as the muhurtha request, using the whole file as JSON with no
        ' image segments.
        Dim obj = New JavaScriptSerializer().Deserialize(Of Object)(sJsonobj)
        Dim userobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("UserInfo"))
        Dim ClientObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("ClientInfo"))
        Dim report As ClientReport = New ClientReport(userobj, ClientObj)
        ReportsUtil.ViewFile(report.GenerateReport)
    End Sub
    Private Sub CallCategoryReport(sJsonobj As String)
        ' Same two-stage decoding with no image segments. Only the category section differs from
        ' the client request.
        Dim obj = New JavaScriptSerializer().Deserialize(Of Object)(sJsonobj)
        Dim userobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("UserInfo"))
        Dim CategoryObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("CategoryInfo"))
        Dim report As CategoryReport = New CategoryReport(userobj, CategoryObj)
        ReportsUtil.ViewFile(report.GenerateReport)
    End Sub

    Private Sub Call1pageReport(sJsonobj As String)
        ' Expects at least three segments: the JSON at index 0 and one base64 chart image at index
        ' 2. Segment 1 is never read. Fewer than three segments raises an index error that Main
        ' catches and reports.
        Dim imageParams = sJsonobj.Split(delimiter)
        Dim imgStream = Base64StringToMemoryStream(imageParams(2))
        Dim jsonText As String = imageParams(0)
        Dim obj = New JavaScriptSerializer().Deserialize(Of Object)(jsonText)
        Dim userobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("UserInfo"))
        Dim houseobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("HouseInfo"))
        Dim planetobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("PlanetInfo"))
        ' Dasa data for this report comes from the AntaraDBAInfo key, unlike the full reports,
        ' which read Antara.
        Dim Antaraobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("AntaraDBAInfo"))
        Dim RPobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("RPInfo"))
        Dim report As OnePageReport = New OnePageReport(userobj, houseobj, planetobj, Antaraobj, RPobj, imgStream)
        ReportsUtil.ViewFile(report.GenerateReport)
    End Sub
    Private Sub callDBAReport(sJsonobj As String)
        ' The text is split, but only the JSON segment is used; any image segments are ignored.
        Dim imageParams() = sJsonobj.Split(delimiter)
        Dim jsonText As String = imageParams(0)
        Dim obj = New JavaScriptSerializer().Deserialize(Of Object)(jsonText)
        Dim userobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("UserInfo"))
        Dim dasobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Dasa"))
        Dim AntaraObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Antara"))
        Dim SukshmaObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Sukshma"))

        Dim report As DBAReport = New DBAReport(userobj, dasobj, AntaraObj, SukshmaObj)
        ReportsUtil.ViewFile(report.GenerateReport)
    End Sub
    Private Sub CallpersonalityReport(sJsonobj As String)
        ' Same segment layout as the one-page report: the JSON at index 0 and a single image at
        ' index 2.
        Dim imageParams = sJsonobj.Split(delimiter)
        Dim imgStream = Base64StringToMemoryStream(imageParams(2))
        Dim jsonText As String = imageParams(0)
        Dim obj = New JavaScriptSerializer().Deserialize(Of Object)(jsonText)
        Dim userobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("UserInfo"))
        Dim personalityObject = New JavaScriptSerializer().Deserialize(Of Object)(obj("Personality"))

        Dim report As PersonalityReport = New PersonalityReport(userobj, personalityObject, imgStream)
        ReportsUtil.ViewFile(report.GenerateReport)
    End Sub
    Private Sub CallPredictionReport(sJsonobj As String)
        ' Same segment layout and the same five sections as the one-page report, plus the
        ' Prediction section.
        Dim imageParams() = sJsonobj.Split(delimiter)
        Dim imgStream = Base64StringToMemoryStream(imageParams(2))
        Dim jsonText As String = imageParams(0)
        Dim obj = New JavaScriptSerializer().Deserialize(Of Object)(jsonText)
        Dim userobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("UserInfo"))
        Dim houseobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("HouseInfo"))
        Dim planetobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("PlanetInfo"))
        Dim Antaraobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("AntaraDBAInfo"))
        Dim RPobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("RPInfo"))
        Dim predictionObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Prediction"))

        Dim report As PredictionReport = New PredictionReport(userobj, houseobj, planetobj, Antaraobj, RPobj, predictionObj, imgStream)
        ReportsUtil.ViewFile(report.GenerateReport)
    End Sub
    Private Sub CallKPfullpageReport(sJsonobj As String)
        Dim imageParams() = sJsonobj.Split(delimiter)

        Dim jsonText As String = imageParams(0)

        ' The whole segment array is passed in. The helper itself drops index 0, which holds the
        ' JSON, and any empty segments, so the list holds only decoded images, in file order.
        Dim lstImgStreams As List(Of MemoryStream) = Base64StringToMemoryStreamList(imageParams)
        Dim obj = New JavaScriptSerializer().Deserialize(Of Object)(jsonText)

        Dim userobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("UserInfo"))
        Dim houseobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("HouseInfo"))
        Dim planetobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("PlanetInfo"))
        ' Both Antaraobj and AntObj are deserialized from the same Antara key, so the report
        ' receives two separately decoded copies of that section.
        Dim Antaraobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Antara"))
        Dim RPobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("RPInfo"))
        Dim predictionObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Prediction"))
        Dim personalityObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Personality"))
        Dim dasaobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Dasa"))
        Dim AntObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Antara"))
        Dim SukshmaObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Sukshma"))

        Dim report As FullKPReport = New FullKPReport(userobj, houseobj, planetobj, Antaraobj, RPobj, predictionObj, personalityObj, dasaobj, AntObj, SukshmaObj, lstImgStreams)
        ReportsUtil.ViewFile(report.GenerateReport)
    End Sub
    Private Sub CallVedicFullpageReport(sJsonobj As String)
        Dim imageParams() = sJsonobj.Split(delimiter)

        Dim jsonText As String = imageParams(0)

        ' Images are collected exactly as in the KP report. This report adds the Saptaka and
        ' Astaka sections to the same set of sections.
        Dim lstImgStreams As List(Of MemoryStream) = Base64StringToMemoryStreamList(imageParams)

        Dim obj = New JavaScriptSerializer().Deserialize(Of Object)(jsonText)

        Dim userobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("UserInfo"))
        Dim houseobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("HouseInfo"))
        Dim planetobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("PlanetInfo"))
        Dim Antaraobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Antara"))
        Dim RPobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("RPInfo"))
        Dim predictionObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Prediction"))
        Dim personalityObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Personality"))
        Dim dasaobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Dasa"))
        Dim AntObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Antara"))
        Dim SukshmaObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Sukshma"))
        Dim saptakObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Saptaka"))
        Dim astakObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("Astaka"))

        Dim report As FullVedicReport = New FullVedicReport(userobj, houseobj, planetobj, Antaraobj, RPobj, predictionObj, personalityObj, dasaobj, AntObj, SukshmaObj, saptakObj, astakObj, lstImgStreams)
        ReportsUtil.ViewFile(report.GenerateReport)
    End Sub
    Sub CallMatchMakingReport(sJsonobj As String)
        Dim imageParams() = sJsonobj.Split(delimiter)

        Dim jsonText As String = imageParams(0)

        ' Every non-empty segment after the JSON becomes an image stream for the match report.
        Dim lstImgStreams As List(Of MemoryStream) = Base64StringToMemoryStreamList(imageParams)

        Dim obj = New JavaScriptSerializer().Deserialize(Of Object)(jsonText)

        Dim userobj = New JavaScriptSerializer().Deserialize(Of Object)(obj("UserInfo"))
        Dim prospectObj = New JavaScriptSerializer().Deserialize(Of Object)(obj("ProspectInfo"))

        ' The notes come from the first UserInfo record. Joining a one-element array turns that
        ' late-bound value into a String for the constructor.
        Dim report As MatchMakingReport = New MatchMakingReport(userobj, prospectObj, String.Join(" ", {userobj(0)("MatchNotes")}), lstImgStreams)
        ReportsUtil.ViewFile(report.GenerateReport)
    End Sub

    ''' <summary>
    ''' Wraps the decoded bytes in a stream positioned at 0, ready for a reader. A string that is
    ''' not valid base64 throws FormatException, which propagates up to Main's handler.
    ''' </summary>
    Function Base64StringToMemoryStream(base64String As String) As MemoryStream
        ' Convert the Base64 string to a byte array
        Dim byteArray As Byte() = Convert.FromBase64String(base64String)

        ' Create a MemoryStream from the byte array
        Dim memoryStream As New MemoryStream(byteArray)

        Return memoryStream
    End Function
    ''' <summary>
    ''' Converts split segments into image streams while skipping the JSON segment. For example, the
    ''' segments "{json}", "", "imgA", "", "imgB" yield two streams, one for imgA and one for imgB.
    ''' </summary>
    Function Base64StringToMemoryStreamList(base64String As String()) As List(Of MemoryStream)
        Dim imgMemoryStreams As New List(Of MemoryStream)
        Dim counter As Integer = 0
        For Each imgBase64 As String In base64String
            ' Convert the Base64 string to a byte array
            If counter = 0 Or imgBase64 = "" Then
                counter = counter + 1
            Else
                imgMemoryStreams.Add(Base64StringToMemoryStream(imgBase64))
            End If
        Next
        ' The list may be empty if the file holds no image segments. Builders then receive no
        ' images.
        Return imgMemoryStreams
    End Function
End Module
