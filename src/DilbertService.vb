Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Design

<ComClass("71a6143a-ec9f-4ca0-9031-68ffd05e26e5", "bb0620d7-1562-480e-a3b7-48771c124ca5", _
  "66c0227b-147a-4756-a91b-4e61e9238dcb")> Partial Public Class DilbertService
    Inherits System.Windows.Forms.UserControl

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "71a6143a-ec9f-4ca0-9031-68ffd05e26e5"
    ''' <summary>
    ''' These values must match the ComClass attribute arguments above.
    ''' </summary>
    Public Const InterfaceId As String = "bb0620d7-1562-480e-a3b7-48771c124ca5"
    Public Const EventsId As String = "66c0227b-147a-4756-a91b-4e61e9238dcb"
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
    <ComRegisterFunction()> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t, "102")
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
    ''' Click and DblClick take no arguments, and the handlers below forward the .NET events to
    ''' them.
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
    ''' Redeclared so the property is part of the ComClass interface. It only forwards to the base
    ''' value.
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
    ''' Colors cross COM as OLE color integers and are converted in both directions.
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
    ''' The getter always returns Nothing and the setter always clears the base image, so no
    ''' background image is ever kept.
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
        ' Dispose destroys the window handle, which can send WM_DESTROY again. The IsDisposed and
        ' Disposing checks keep that message from starting disposal a second time.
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
                ' A click on a child that already holds focus does not raise Enter again.
                OnEnter(New EventArgs)
            End If
        ElseIf m.Msg = WM_DESTROY AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
            ' Dispose the control when its window is destroyed.
            Dispose()
        End If
        ' Every message reaches the base handler, including WM_DESTROY after Dispose, so default
        ' processing is never skipped.
        MyBase.WndProc(m)
    End Sub
    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ' Every added child gets ValidationHandler, so focus leaving through a child still runs
        ' Leave and validation.
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    '''<summary>
    ''' Need validation handler to move focus around
    '''</summary>
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Leave and validation run only once focus has left this control and all its children.
        If ContainsFocus Then
            Return
        End If
        OnLeave(e)
        If CausesValidation Then
            Dim args As New CancelEventArgs
            OnValidating(args)
            ' A cancelled Validating puts focus back on the active child and skips Validated. If
            ' there is no active child, Validated is still raised.
            If args.Cancel AndAlso Not ActiveControl Is Nothing Then
                ActiveControl.Focus()
            Else
                OnValidated(e)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fetches and shows the image in one synchronous step. A failed service call or unreadable
    ''' bytes throw out of this handler, and the picture box keeps its previous image.
    ''' </summary>
    Private Sub RetrieveButton_Click(sender As Object, e As EventArgs) Handles RetrieveButton.Click
        Dim DayCartoon As New DailyDilbertControl.DDService.DailyDilbert()
        ' Image.FromStream needs its stream open for as long as the image lives, so this stream
        ' must not be disposed while the image is shown. A null byte array makes the MemoryStream
        ' constructor throw.
        Dim dilbertstream As New IO.MemoryStream(DayCartoon.DailyDilbertImage)
        With DilbertPictureBox
            ' The replaced image is disposed, which also lets go of the stream it was read from.
            Dim previousImage As System.Drawing.Image = .Image
            .Image = System.Drawing.Image.FromStream(dilbertstream)
            If Not previousImage Is Nothing Then
                previousImage.Dispose()
            End If
            ' The 3D border is set only here, so the picture box keeps its designer border until
            ' the first image arrives.
            .BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        End With
    End Sub
End Class
