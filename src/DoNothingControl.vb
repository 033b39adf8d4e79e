Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Design

<ComClass("d1275aba-6ae3-4480-b3b9-a58451a6e7ff", "bf01a117-8770-443c-aa74-338403e2bf58", _
  "73200b81-0694-4b2c-affd-d634f142e034")> Partial Public Class DoNothingControl
    Inherits System.Windows.Forms.UserControl

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "d1275aba-6ae3-4480-b3b9-a58451a6e7ff"
    ''' <summary>
    ''' These values must stay equal to the ComClass attribute arguments above.
    ''' </summary>
    Public Const InterfaceId As String = "bf01a117-8770-443c-aa74-338403e2bf58"
    Public Const EventsId As String = "73200b81-0694-4b2c-affd-d634f142e034"
#End Region

    ' A creatable COM class must have a Public Sub New()  
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        OnCreateControl()
    End Sub
#Region "COM Registration"
    ' This function is called when the object is registered. 
    '  Do not modify the contents of this function or remove it. 
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <ComRegisterFunction()> _
    Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t, "101")
    End Sub

    ' This function is called when the object is unregistered. 
    '  Do not modify the contents of this function or remove it. 
    <ComUnregisterFunction()> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub
#End Region
#Region "OLE/COM Documented Events "
    ''' <summary>
    ''' Parameterless events for COM clients, raised from the .NET Click and DoubleClick handlers
    ''' below.
    ''' </summary>
    Shadows Event Click()
    Event DblClick()

    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub

    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

#End Region
#Region "Documented Public Properties "
    ''' <summary>
    ''' Visible and Enabled are redeclared so they are on the ComClass interface. They only forward
    ''' to the base.
    ''' </summary>
    Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property

    Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' COM clients pass OLE color integers, which are converted to and from Color.
    ''' </summary>
    Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(ByVal Value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(Value)
        End Set
    End Property

    Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(ByVal Value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(Value)
        End Set
    End Property

    ''' <summary>
    ''' No background image is kept: the getter returns Nothing and the setter always clears the
    ''' base value.
    ''' </summary>
    Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            Return Nothing
        End Get
        Set(ByVal Value As System.Drawing.Image)
            If Not Value Is Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub
#End Region
#Region "General Interop UserControl Functionality "
    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

#End Region
#Region "Focus Fixups "
    '''<summary>
    ''' See Microsoft KB Article 813315:
    ''' AX: Winforms Context Menus Do not Appear in Internet Explorer When You Host a Windows Forms Control
    '''</summary>
    <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Sub WndProc(ByRef m As Message)
        Const WM_SETFOCUS As Integer = &H7
        Const WM_PARENTNOTIFY As Integer = &H210
        ' Dispose destroys the window handle, which can produce another WM_DESTROY. The IsDisposed
        ' and Disposing checks stop that from re-entering Dispose.
        Const WM_DESTROY As Integer = 2
        Const WM_LBUTTONDOWN As Integer = &H201
        Const WM_RBUTTONDOWN As Integer = &H204

        If m.Msg = WM_SETFOCUS Then
            ' Raise the Enter event when the control gets the focus.
            OnEnter(New EventArgs)
        ElseIf m.Msg = WM_PARENTNOTIFY AndAlso _
            (m.WParam.ToInt32 = WM_LBUTTONDOWN _
            OrElse m.WParam.ToInt32 = WM_RBUTTONDOWN) Then
            ' Raise the Enter event when a child control is clicked
            ' and the control does not have the focus yet.
            If Not ContainsFocus Then
                ' Enter is raised here only when focus was outside the control, so clicking an
                ' already focused child does not repeat it.
                OnEnter(New EventArgs)
            End If
        ElseIf m.Msg = WM_DESTROY AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
            ' Dispose the control when its window is destroyed.
            Dispose()
        End If
        ' The base handler sees every message, including WM_DESTROY after Dispose.
        MyBase.WndProc(m)
    End Sub
    ''' <summary>
    ''' Every added child gets ValidationHandler, so focus leaving through any child still raises
    ''' Leave and validation.
    ''' </summary>
    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    '''<summary>
    ''' Need validation handler to move focus around
    '''</summary>
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Leave and validation are skipped while focus remains on this control or a child.
        If ContainsFocus Then
            Return
        End If
        OnLeave(e)
        If CausesValidation Then
            Dim args As New CancelEventArgs
            OnValidating(args)
            ' When Validating is cancelled, focus returns to the active child and Validated is not
            ' raised. With no active child, Validated is raised anyway.
            If args.Cancel AndAlso Not ActiveControl Is Nothing Then
                ActiveControl.Focus()
            Else
                OnValidated(e)
            End If
        End If
    End Sub

#End Region

End Class
