Imports Microsoft.Win32
Imports System.Runtime.InteropServices

''' <summary>
''' Writes and removes the keys under HKEY_CLASSES_ROOT\CLSID\{ClassId} that mark the type as an
''' ActiveX control for COM hosts.
''' </summary>
Friend Module ComRegistration

    Friend Sub RegisterControl(ByVal t As Type)
        Using clsid As RegistryKey = Registry.ClassesRoot.CreateSubKey(ClsidKey(t))
            clsid.CreateSubKey("Control").Close()
            Using version As RegistryKey = clsid.CreateSubKey("Version")
                version.SetValue("", t.Assembly.GetName().Version.ToString(2))
            End Using
            Using typeLib As RegistryKey = clsid.CreateSubKey("TypeLib")
                typeLib.SetValue("", "{" & CType(Attribute.GetCustomAttribute(t.Assembly, GetType(GuidAttribute)), GuidAttribute).Value & "}")
            End Using
        End Using
    End Sub

    Friend Sub UnregisterControl(ByVal t As Type)
        Registry.ClassesRoot.DeleteSubKeyTree(ClsidKey(t), False)
    End Sub

    Private Function ClsidKey(ByVal t As Type) As String
        Return "CLSID\" & t.GUID.ToString("B")
    End Function

End Module
