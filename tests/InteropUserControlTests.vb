Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' The interop plumbing of both controls, used the way a container uses them.
''' </summary>
Public Class InteropUserControlTests

    ''' <summary>
    ''' Looks up a protected member of Control by name and invokes it on the target. Invoke
    ''' dispatches virtually, so the control's override is what runs, just as when the framework
    ''' raises the event.
    ''' </summary>
    Private Shared Function CallHidden(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Control).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

    <Fact>
    Public Sub NetClickAndDoubleClickRaiseTheComEvents()
        Dim log As New List(Of String)
        Dim dilbert As New DilbertService()
        Dim nothingControl As New DoNothingControl()
        AddHandler dilbert.Click, Sub() log.Add("DilbertService.Click")
        AddHandler dilbert.DblClick, Sub() log.Add("DilbertService.DblClick")
        AddHandler nothingControl.Click, Sub() log.Add("DoNothingControl.Click")
        AddHandler nothingControl.DblClick, Sub() log.Add("DoNothingControl.DblClick")
        ' Each .NET event must raise exactly its COM-named counterpart once, in order, for both
        ' control types. The log catches an event that is missing, doubled or crossed.
        For Each c As Control In New Control() {dilbert, nothingControl}
            CallHidden(c, "OnClick", EventArgs.Empty)
            CallHidden(c, "OnDoubleClick", EventArgs.Empty)
        Next
        Assert.Equal(New String() {"DilbertService.Click", "DilbertService.DblClick", _
            "DoNothingControl.Click", "DoNothingControl.DblClick"}, log)
    End Sub

    <Theory>
    <InlineData(GetType(DilbertService))>
    <InlineData(GetType(DoNothingControl))>
    Public Sub ComPropertiesForwardAndConvertOleColors(ByVal controlType As Type)
        ' The variable is typed as Object so the COM properties are reached by late binding, by
        ' name, as a container calls them; this lets one test cover both types.
        Dim c As Object = Activator.CreateInstance(controlType)
        c.Enabled = False
        Assert.False(CType(c, Control).Enabled)
        ' An OLE colour keeps red in its low byte, so &H345678 gives red &H78, green &H56 and blue
        ' &H34. Reading the property back must return the same integer.
        c.ForegroundColor = &H345678
        Assert.Equal(Color.FromArgb(&H78, &H56, &H34).ToArgb(), CType(c, Control).ForeColor.ToArgb())
        Assert.Equal(&H345678, c.ForegroundColor)
        ' A set high bit means a system colour by index: the low byte 5 picks Window from the
        ' index table. Reading back must give &H80000005 again, not the RGB value of that colour.
        c.BackgroundColor = &H80000005
        Assert.Equal(SystemColors.Window, CType(c, Control).BackColor)
        Assert.Equal(&H80000005, c.BackgroundColor)
        c.BackgroundImage = Nothing
        Assert.Null(c.BackgroundImage)
    End Sub

    <Theory>
    <InlineData(GetType(DilbertService))>
    <InlineData(GetType(DoNothingControl))>
    Public Sub WndProcRaisesEnterAndDisposesOnDestroy(ByVal controlType As Type)
        Const WM_SETFOCUS As Integer = &H7, WM_PARENTNOTIFY As Integer = &H210, WM_DESTROY As Integer = 2
        Dim c As Control = CType(Activator.CreateInstance(controlType), Control)
        Dim child As New TextBox(), outside As New TextBox()
        c.Controls.Add(child)
        Using host As New Form()
            host.Controls.AddRange(New Control() {outside, c})
            host.Show()
            ' Focus starts outside the control, so the first notice arrives while the control does
            ' not contain focus.
            Assert.True(outside.Focus())
            Dim enters As Integer = 0, disposals As Integer = 0
            AddHandler c.Enter, Sub() enters += 1
            AddHandler c.Disposed, Sub() disposals += 1
            ' A right button-down notice from a child while focus is outside raises Enter; a left
            ' one while focus is inside does not.
            CallHidden(c, "WndProc", Message.Create(c.Handle, WM_PARENTNOTIFY, New IntPtr(&H204), IntPtr.Zero))
            Assert.Equal(1, enters)
            Assert.True(child.Focus())
            enters = 0
            CallHidden(c, "WndProc", Message.Create(c.Handle, WM_PARENTNOTIFY, New IntPtr(&H201), IntPtr.Zero))
            Assert.Equal(0, enters)
            ' A focus message raises Enter even though focus is already inside the control.
            CallHidden(c, "WndProc", Message.Create(c.Handle, WM_SETFOCUS, IntPtr.Zero, IntPtr.Zero))
            Assert.Equal(1, enters)
            ' Destroying the window disposes the control exactly once.
            CallHidden(c, "WndProc", Message.Create(c.Handle, WM_DESTROY, IntPtr.Zero, IntPtr.Zero))
            Assert.True(c.IsDisposed)
            Assert.Equal(1, disposals)
        End Using
    End Sub

    <Fact>
    Public Sub FocusLeavingThroughAChildRaisesLeaveAndValidationOnce()
        Dim c As New DoNothingControl()
        Dim panel As New Panel(), nested As New TextBox(), later As New TextBox(), sibling As New TextBox()
        Dim elsewhere As New TextBox()
        panel.Controls.Add(nested)
        c.Controls.AddRange(New Control() {panel, sibling})
        ' This TextBox joins the panel after the panel is already inside the control, so the focus
        ' handling has to reach children that are added later too.
        panel.Controls.Add(later)
        Using host As New Form(), other As New Form()
            host.Controls.Add(c)
            other.Controls.Add(elsewhere)
            host.Show()
            other.Show()
            Dim log As New List(Of String), cancel As Boolean = False
            AddHandler c.Leave, Sub() log.Add("Leave")
            AddHandler c.Validating, Sub(sender As Object, e As CancelEventArgs)
                                         log.Add("Validating")
                                         e.Cancel = cancel
                                     End Sub
            AddHandler c.Validated, Sub() log.Add("Validated")
            ' The other form stands for the container's own windows, where focus leaves without
            ' passing through the .NET parent.
            Assert.True(nested.Focus())
            ' Moving between the control's own children, at any depth, does not count as leaving
            ' it, so nothing may be logged yet.
            Assert.True(sibling.Focus())
            Assert.True(later.Focus())
            Assert.Empty(log)
            Assert.True(elsewhere.Focus())
            Assert.Equal(New String() {"Leave", "Validating", "Validated"}, log)
            Assert.True(nested.Focus())
            log.Clear()
            ' With validation cancelled, Validated is skipped and focus must return to the child
            ' that had it.
            cancel = True
            elsewhere.Focus()
            Assert.Equal(New String() {"Leave", "Validating"}, log)
            Assert.True(nested.Focused)
        End Using
    End Sub

    <Fact>
    Public Sub LosingFocusClearsTheActiveControlLeftStanding()
        Dim c As New DilbertService()
        Dim elsewhere As New TextBox()
        Using host As New Form(), other As New Form()
            host.Controls.Add(c)
            other.Controls.Add(elsewhere)
            host.Show()
            other.Show()
            Dim button As Control = c.Controls("RetrieveButton")
            Assert.True(button.Focus())
            ' Focus moved to another form without passing through the host form, so the control's
            ' ActiveControl still names the button.
            Assert.True(elsewhere.Focus())
            Assert.Same(button, c.ActiveControl)
            ' After the lost-focus handling, the field behind ActiveControl must be empty while
            ' focus stays in the other form. Setting the property instead could pull focus back
            ' into the control.
            CallHidden(c, "OnLostFocus", EventArgs.Empty)
            Assert.Null(c.ActiveControl)
            Assert.True(elsewhere.Focused)
        End Using
    End Sub

    <Theory>
    <InlineData(GetType(DilbertService), "102")>
    <InlineData(GetType(DoNothingControl), "101")>
    Public Sub ComRegisterFunctionsWriteAndRemoveTheActiveXKeys(ByVal controlType As Type, ByVal bitmapId As String)
        ' Only static non-public methods are searched, and Single fails unless exactly one of them
        ' carries the attribute. The register functions must therefore stay non-public and be
        ' unique for each type.
        Dim comFunction = Function(attribute As Type) controlType.GetMethods(BindingFlags.Static Or BindingFlags.NonPublic) _
            .Single(Function(m) m.IsDefined(attribute, False))
        comFunction(GetType(ComRegisterFunctionAttribute)).Invoke(Nothing, New Object() {controlType})
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey("CLSID\" & controlType.GUID.ToString("B"))
            Assert.NotNull(key.OpenSubKey("Control"))
            ' 131473 is &H1 + &H10 + &H80 + &H100 + &H20000, the MiscStatus flags written out as
            ' decimal text.
            Assert.Equal("131473", key.OpenSubKey("MiscStatus\1").GetValue(""))
            Assert.Equal(controlType.Assembly.Location & ", " & bitmapId, key.OpenSubKey("ToolboxBitmap32").GetValue(""))
        End Using
        comFunction(GetType(ComUnregisterFunctionAttribute)).Invoke(Nothing, New Object() {controlType})
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey("CLSID\" & controlType.GUID.ToString("B"))
            ' Unregistering deletes the three subkeys but leaves the CLSID key itself, so the key
            ' still opens and must be empty.
            Assert.Empty(key.GetSubKeyNames())
        End Using
    End Sub

End Class
