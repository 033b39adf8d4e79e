' Stand-in for the DailyDilbert SOAP web service, a server on the internet that these machines can't
' reach. A console program on HttpListener that answers the one call the controls make,
' DailyDilbertImage, with the bytes of the cartoon of the latest date not after today from a folder
' (files named yyyy-MM-dd with an image extension), and with a SOAP fault when the folder holds none.
' Usage: DailyDilbertService.exe <address:port> <folder>
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Text

Module DailyDilbertService

    Private ReadOnly ImageExtensions() As String = {".bmp", ".gif", ".jpeg", ".jpg", ".png"}

    Sub Main(ByVal args() As String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://" & args(0) & "/")
        listener.Start()
        Console.WriteLine("DailyDilbert stand-in on http://" & args(0) & "/, cartoons from " & args(1))
        Do
            Answer(listener.GetContext(), args(1))
        Loop
    End Sub

    Private Function LatestCartoon(ByVal folder As String) As String
        Dim latest As String = Nothing, latestDate As Date
        For Each file As String In Directory.GetFiles(folder)
            Dim fileDate As Date
            If ImageExtensions.Contains(Path.GetExtension(file).ToLowerInvariant()) AndAlso _
                Date.TryParseExact(Path.GetFileNameWithoutExtension(file), "yyyy-MM-dd", CultureInfo.InvariantCulture, _
                    DateTimeStyles.None, fileDate) AndAlso _
                fileDate <= Date.Today AndAlso (latest Is Nothing OrElse fileDate > latestDate) Then
                latest = file
                latestDate = fileDate
            End If
        Next
        Return latest
    End Function

    Private Sub Answer(ByVal context As HttpListenerContext, ByVal folder As String)
        Dim body As String
        Dim cartoon As String = LatestCartoon(folder)
        If cartoon Is Nothing Then
            context.Response.StatusCode = 500
            body = "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" & SecurityElement.Escape("No cartoon in " & folder) & _
                "</faultstring></soap:Fault>"
        Else
            body = "<DailyDilbertImageResponse xmlns=""http://tempuri.org/""><DailyDilbertImageResult>" & _
                Convert.ToBase64String(File.ReadAllBytes(cartoon)) & "</DailyDilbertImageResult></DailyDilbertImageResponse>"
        End If
        Dim bytes() As Byte = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?>" & _
            "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & body & _
            "</soap:Body></soap:Envelope>")
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

End Module
