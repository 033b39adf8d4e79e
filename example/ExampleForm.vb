''' <summary>
''' Does an ActiveX container's part: one window that hosts both controls, created as they are.
''' </summary>
Public Class ExampleForm
    Inherits Form

    Public Sub New()
        Dim dilbert As New DilbertService()
        Dim doNothing As New DoNothingControl()
        doNothing.Top = dilbert.Bottom
        Controls.AddRange(New Control() {dilbert, doNothing})
        ClientSize = New Drawing.Size(dilbert.Width, doNothing.Bottom)
        Text = "DailyDilbertControl example"
    End Sub

    <STAThread()> _
    Shared Sub Main()
        Application.Run(New ExampleForm())
    End Sub
End Class
