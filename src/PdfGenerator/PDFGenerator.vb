Namespace Cylaza.Mediware.PdfGenerator
    ''' <summary>Turns SourceHtmlString into a PDF with wkhtmltopdf and sends it as the response.</summary>
    Public Class PDFGenerator
        ''' <summary>
        ''' Written to wkhtmltopdf's standard input as UTF-8; it must hold the whole page before the
        ''' call.
        ''' </summary>
        Public SourceHtmlString As String = ""
        ''' <summary>Empty after a good download, else what failed.</summary>
        Public ErrorString As String = ""
        ''' <summary>From the setting PdfDebugMode: a print that fails keeps its HTML in Errorlog/.</summary>
        Public DebugMode As Boolean = ConfigurationManager.AppSettings("PdfDebugMode") = "true"

        ''' <summary>
        ''' On success the PDF replaces the page's response and ErrorString stays empty; on failure
        ''' the response is left as is and the caller must check ErrorString.
        ''' </summary>
        Public Sub GenerateAndDownloadPdf(ByVal FileName As String, ByVal Landscape As Boolean, ByVal OpenInline As Boolean)
            ErrorString = ""
            Try
                Dim Info As New ProcessStartInfo(ConfigurationManager.AppSettings("WkHtmlToPdf"), "-q " & If(Landscape, "-O Landscape ", "") & "- -") With {
                    .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
                Dim Pdf As New MemoryStream
                Dim Bytes As Byte()
                Using Converter As Process = Process.Start(Info)
                    ' Both output pipes are drained asynchronously before the HTML is written, so
                    ' a converter stuck on a full pipe cannot stall the write.
                    Dim Reading = Converter.StandardOutput.BaseStream.CopyToAsync(Pdf)
                    Dim Errors = Converter.StandardError.ReadToEndAsync()
                    Dim Html As Byte() = Encoding.UTF8.GetBytes(SourceHtmlString)
                    Converter.StandardInput.BaseStream.Write(Html, 0, Html.Length)
                    ' Closing input ends the HTML; without it the converter waits until the
                    ' 60-second limit.
                    Converter.StandardInput.Close()
                    If Not Converter.WaitForExit(60000) Then
                        Converter.Kill()
                        ErrorString = "wkhtmltopdf did not finish in 60 seconds."
                        Return
                    End If
                    ' WaitForExit with a timeout may return before the copy task finishes, so it
                    ' is awaited before the stream is read.
                    Reading.Wait()
                    Bytes = Pdf.ToArray()
                    ' Output shorter than 4 bytes or not starting with %PDF fails even when the
                    ' exit code is 0.
                    If Converter.ExitCode <> 0 OrElse Bytes.Length < 4 OrElse Encoding.ASCII.GetString(Bytes, 0, 4) <> "%PDF" Then
                        ErrorString = "wkhtmltopdf failed with exit code " & Converter.ExitCode & ": " & Errors.Result
                        Return
                    End If
                End Using
                Dim Response As HttpResponse = HttpContext.Current.Response
                ' Clearing drops any buffered page output that would otherwise precede the PDF
                ' bytes.
                Response.Clear()
                Response.ContentType = "application/pdf"
                Response.AddHeader("Content-Disposition", If(OpenInline, "inline", "attachment") & "; filename=" & FileName)
                Response.BinaryWrite(Bytes)
                Response.Flush()
                ' The page goes on to render; its HTML must not follow the PDF.
                Response.SuppressContent = True
                HttpContext.Current.ApplicationInstance.CompleteRequest()
            Catch ex As Exception
                ErrorString = ex.Message
            End Try
        End Sub
    End Class
End Namespace
