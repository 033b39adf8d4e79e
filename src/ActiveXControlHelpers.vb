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

    Friend Function GetOleColorFromColor(ByVal inColor As Color) As Integer
        Return ColorTranslator.ToOle(inColor)
    End Function

    Friend Function GetColorFromOleColor(ByVal oleColor As Integer) As Color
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
