Imports System.Configuration
Imports System.Drawing.Imaging
Imports System.IO
Imports DailyDilbertExample

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Both controls hosted by the example, and the cartoon retrieved from the
''' DailyDilbert stand-in on loopback.
''' </summary>
Public Class ExampleHostTests

    ''' <summary>
    ''' Showing the form creates the window handles, so Visible reports the real state. The children
    ''' are looked up by their control names, so renaming RetrieveButton or DilbertPictureBox breaks
    ''' this test.
    ''' </summary>
    <Fact>
    Public Sub TheExampleShowsBothControlsWithTheirDesignerLayout()
        Using form As New ExampleForm()
            form.Show()
            Dim dilbert As DilbertService = form.Controls.OfType(Of DilbertService)().Single()
            Assert.True(dilbert.Visible AndAlso form.Controls.OfType(Of DoNothingControl)().Single().Visible)
            Assert.Equal("Retrieve Cartoon", dilbert.Controls("RetrieveButton").Text)
            Assert.Equal(BorderStyle.None, CType(dilbert.Controls("DilbertPictureBox"), PictureBox).BorderStyle)
        End Using
    End Sub

    <Fact>
    Public Sub RetrieveCartoonShowsTheLatestCartoonAndKeepsItWhenTheCallFails()
        ' A random folder under the temp path keeps runs apart, and the Finally block removes it.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Using older As New Bitmap(3, 2), latest As New Bitmap(5, 4)
            latest.SetPixel(1, 1, Color.Red)
            ' The folder gets yesterday's 3x2 file and today's 5x4 file. The service picks the
            ' latest date not after today, so a 5x4 image with a red pixel at (1,1) proves that
            ' the right file was sent.
            older.Save(Path.Combine(folder, Date.Today.AddDays(-1).ToString("yyyy-MM-dd") & ".png"), ImageFormat.Png)
            latest.Save(Path.Combine(folder, Date.Today.ToString("yyyy-MM-dd") & ".png"), ImageFormat.Png)
        End Using
        ' Mono reads settings from the config of the entry assembly, which a test host lacks, so the
        ' test points the setting at the stand-in itself.
        Dim settings As ApplicationSettingsBase = CType(GetType(DilbertService).Assembly _
            .GetType("DailyDilbertControl.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        ' The setting must change before any proxy is built, because the proxy reads its address
        ' in its constructor. The fixed port 8732 and this shared setting would clash between
        ' tests running at once, which the assembly attribute above rules out.
        settings("DailyDilbertControl_DDService_DailyDilbert") = "http://127.0.0.1:8732/DailyDilbert.asmx"
        Dim start As New ProcessStartInfo("mono", String.Format("""{0}"" 127.0.0.1:8732 ""{1}""", _
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DailyDilbertService.exe"), folder))
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Using stub As Process = Process.Start(start), form As New ExampleForm()
            Try
                ' The service prints one line after its listener starts, so reading that line
                ' waits until the port accepts requests. A click made earlier could reach a port
                ' that is not yet open.
                stub.StandardOutput.ReadLine()
                form.Show()
                Dim dilbert As DilbertService = form.Controls.OfType(Of DilbertService)().Single()
                Dim box As PictureBox = CType(dilbert.Controls("DilbertPictureBox"), PictureBox)
                Dim retrieve As Button = CType(dilbert.Controls("RetrieveButton"), Button)
                retrieve.PerformClick()
                Assert.Equal(New Size(5, 4), box.Image.Size)
                Assert.Equal(Color.Red.ToArgb(), CType(box.Image, Bitmap).GetPixel(1, 1).ToArgb())
                Assert.Equal(BorderStyle.Fixed3D, box.BorderStyle)
                Dim shown As Image = box.Image
                ' With the folder empty the service answers with a SOAP fault, which escapes from
                ' the click. The picture box must keep the image it showed before.
                Array.ForEach(Directory.GetFiles(folder), AddressOf File.Delete)
                Assert.ThrowsAny(Of Web.Services.Protocols.SoapException)(Sub() retrieve.PerformClick())
                Assert.Same(shown, box.Image)
            Finally
                ' The service loops forever, so it has to be killed; the recursive delete removes
                ' the folder even if files remain in it.
                stub.Kill()
                Directory.Delete(folder, True)
            End Try
        End Using
    End Sub

End Class
