Imports System.Reflection

''' <summary>
''' Shared helpers of the interop user controls: OLE colour conversion and the focus handling
''' that an ActiveX container needs.
''' </summary>
Friend Module ActiveXControlHelpers

    ' The field behind ContainerControl.ActiveControl: "activeControl" in the .NET Framework,
    ' "active_control" in Mono.
    Private ReadOnly ActiveControlField As FieldInfo = If( _
        GetType(ContainerControl).GetField("activeControl", BindingFlags.Instance Or BindingFlags.NonPublic), _
        GetType(ContainerControl).GetField("active_control", BindingFlags.Instance Or BindingFlags.NonPublic))

    ' The system colours by their Win32 index: an OLE colour with the high bit set names one by
    ' that index. Mono's ColorTranslator converts these as plain colours, so they are mapped here.
    Private ReadOnly SystemColorIndexes() As KnownColor = { _
        KnownColor.ScrollBar, KnownColor.Desktop, KnownColor.ActiveCaption, KnownColor.InactiveCaption, _
        KnownColor.Menu, KnownColor.Window, KnownColor.WindowFrame, KnownColor.MenuText, _
        KnownColor.WindowText, KnownColor.ActiveCaptionText, KnownColor.ActiveBorder, _
        KnownColor.InactiveBorder, KnownColor.AppWorkspace, KnownColor.Highlight, _
        KnownColor.HighlightText, KnownColor.Control, KnownColor.ControlDark, KnownColor.GrayText, _
        KnownColor.ControlText, KnownColor.InactiveCaptionText, KnownColor.ControlLightLight, _
        KnownColor.ControlDarkDark, KnownColor.ControlLight, KnownColor.InfoText, KnownColor.Info, _
        CType(0, KnownColor), KnownColor.HotTrack, KnownColor.GradientActiveCaption, _
        KnownColor.GradientInactiveCaption, KnownColor.MenuHighlight, KnownColor.MenuBar}

    Friend Function GetOleColorFromColor(ByVal inColor As Color) As Integer
        Dim index As Integer = Array.IndexOf(SystemColorIndexes, inColor.ToKnownColor())
        If inColor.IsSystemColor AndAlso index >= 0 Then
            Return &H80000000 Or index
        End If
        Return ColorTranslator.ToOle(inColor)
    End Function

    Friend Function GetColorFromOleColor(ByVal oleColor As Integer) As Color
        If oleColor < 0 Then
            Return Color.FromKnownColor(SystemColorIndexes(oleColor And &HFF))
        End If
        Return ColorTranslator.FromOle(oleColor)
    End Function

    '''<summary>
    ''' Once focus has left the control and all its children, clears the ActiveControl that is
    ''' left standing, so the next focus from the host starts clean. The field is cleared
    ''' directly: setting ActiveControl to Nothing can move focus back into the control.
    '''</summary>
    Friend Sub HandleFocus(ByVal f As UserControl)
        If Not f.ContainsFocus AndAlso Not f.ActiveControl Is Nothing Then
            ActiveControlField.SetValue(f, Nothing)
        End If
    End Sub

    '''<summary>
    ''' Runs the handler when the control, or any control nested in it, also one added later,
    ''' loses focus.
    '''</summary>
    Friend Sub WireUpHandlers(ByVal ctl As Control, ByVal ValidationHandler As EventHandler)
        AddHandler ctl.LostFocus, ValidationHandler
        AddHandler ctl.ControlAdded, Sub(sender As Object, e As ControlEventArgs) WireUpHandlers(e.Control, ValidationHandler)
        For Each child As Control In ctl.Controls
            WireUpHandlers(child, ValidationHandler)
        Next
    End Sub

End Module
