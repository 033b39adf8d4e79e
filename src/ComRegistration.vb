Imports Microsoft.Win32

''' <summary>
''' Writes and removes the registry keys that mark a COM class as an ActiveX control, for the
''' controls' ComRegisterFunction and ComUnregisterFunction.
''' </summary>
Friend Module ComRegistration

    ' OLEMISC_RECOMPOSEONRESIZE Or OLEMISC_CANTLINKINSIDE Or OLEMISC_INSIDEOUT Or
    ' OLEMISC_ACTIVATEWHENVISIBLE Or OLEMISC_SETCLIENTSITEFIRST
    Private Const ControlMiscStatus As Integer = &H1 Or &H10 Or &H80 Or &H100 Or &H20000

    Private Function ClsidKey(ByVal t As Type) As String
        Return "CLSID\" & t.GUID.ToString("B")
    End Function

    Friend Sub RegisterControl(ByVal t As Type, ByVal BitmapId As String)
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(ClsidKey(t))
            key.CreateSubKey("Control").Close()
            Using misc As RegistryKey = key.CreateSubKey("MiscStatus\1")
                misc.SetValue("", CStr(ControlMiscStatus))
            End Using
            Using bitmap As RegistryKey = key.CreateSubKey("ToolboxBitmap32")
                bitmap.SetValue("", t.Assembly.Location & ", " & BitmapId)
            End Using
        End Using
    End Sub

    Friend Sub UnregisterControl(ByVal t As Type)
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(ClsidKey(t), True)
            If key Is Nothing Then
                Return
            End If
            key.DeleteSubKey("Control", False)
            key.DeleteSubKeyTree("MiscStatus", False)
            key.DeleteSubKey("ToolboxBitmap32", False)
        End Using
    End Sub

End Module
