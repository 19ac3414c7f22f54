' Registers and unregisters this assembly's Lisa8.LisaCode class as a COM server under the current
' user's Software\Classes registry keys. Register writes three trees: a CLSID entry that loads the
' class through mscoree.dll, a ProgID that maps back to that CLSID, and a TypeLib entry that
' points at lisa8.tlb. Unregister deletes whichever of those trees exist. ClassGUID, TypeLibGUID
' and TypeLibVersion derive every key name from the executing assembly, so both operations address
' the same keys. RefreshForm updates the status label on load and after each button.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Reflection
<Assembly: Guid("42FDF99C-381E-4EBC-B1EE-3DF492D82409")>
Public Class frmComRegistration

    Private Sub RefreshForm()
        ' Status depends only on the CLSID key, so leftover ProgID or TypeLib keys still read as
        ' not registered.
        If My.Computer.Registry.CurrentUser.OpenSubKey("Software\Classes\CLSID\{" & ClassGUID() & "}") Is Nothing Then
            Me.lblStatus.Text = "COM server is not registered"
        Else
            Me.lblStatus.Text = "COM server is registered"
        End If
    End Sub
    Private Sub Register()
        Dim LisaAssembly As Assembly = Assembly.GetExecutingAssembly()
        Dim RKey As RegistryKey
        RKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Classes\CLSID\{" & ClassGUID() & "}")
        RKey.SetValue("", "LISA 8 FEA", RegistryValueKind.String)
        ' RKey is reassigned to the InprocServer32 subkey, so the values below land there rather
        ' than on the CLSID key itself.
        RKey = RKey.CreateSubKey("InprocServer32")

        ' mscoree.dll is the .NET runtime shim; it loads the managed class named by Class from the
        ' Assembly and CodeBase values.
        RKey.SetValue("", "mscoree.dll", RegistryValueKind.String)
        RKey.SetValue("Class", "Lisa8.LisaCode", RegistryValueKind.String)
        RKey.SetValue("Assembly", LisaAssembly.GetName.Name & ", Version=" & LisaAssembly.GetName.Version.ToString & ", Culture=neutral", RegistryValueKind.String)
        RKey.SetValue("ThreadingModel", "both", RegistryValueKind.String)
        RKey.SetValue("CodeBase", "file:///" & Assembly.GetExecutingAssembly.Location, RegistryValueKind.String)

        RKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Classes\Lisa8.LisaCode")
        RKey.SetValue("", "Lisa8.LisaCode", RegistryValueKind.String)

        RKey = RKey.CreateSubKey("CLSID")
        RKey.SetValue("", "{" & ClassGUID() & "}", RegistryValueKind.String)


        RKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Classes\TypeLib\{" & TypeLibGUID() & "}\" & TypeLibVersion())
        RKey.SetValue("", "LISA 8 FEA Type Library", RegistryValueKind.String)

        RKey.CreateSubKey("FLAGS").SetValue("", "0", RegistryValueKind.String)
        RKey.CreateSubKey("HELPDIR").SetValue("", "", RegistryValueKind.String)
        ' "0" is the language-neutral locale; the path assumes lisa8.tlb sits beside the
        ' executable, and this method does not create that file.
        RKey = RKey.CreateSubKey("0\win32")
        RKey.SetValue("", System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location) & "\lisa8.tlb", RegistryValueKind.String)

    End Sub
    Private Sub Unregister()
        If My.Computer.Registry.CurrentUser.OpenSubKey("Software\Classes\CLSID\{" & ClassGUID() & "}") IsNot Nothing Then _
            My.Computer.Registry.CurrentUser.DeleteSubKeyTree("Software\Classes\CLSID\{" & ClassGUID() & "}")
        If My.Computer.Registry.CurrentUser.OpenSubKey("Software\Classes\Lisa8.LisaCode") IsNot Nothing Then _
            My.Computer.Registry.CurrentUser.DeleteSubKeyTree("Software\Classes\Lisa8.LisaCode")
        ' This removes the whole TypeLib GUID key, including any version subkeys besides the
        ' current one.
        If My.Computer.Registry.CurrentUser.OpenSubKey("Software\Classes\TypeLib\{" & TypeLibGUID() & "}") IsNot Nothing Then _
            My.Computer.Registry.CurrentUser.DeleteSubKeyTree("Software\Classes\TypeLib\{" & TypeLibGUID() & "}")


    End Sub

    Private Function ClassGUID() As String
        Dim LisaAssembly As Assembly = Assembly.GetExecutingAssembly()
        ' GetType returns Nothing if the type is absent, and reading GUID then throws.
        Return LisaAssembly.GetType("Lisa8.LisaCode").GUID.ToString.ToUpper
    End Function
    Private Function TypeLibGUID() As String
        Dim LisaAssembly As Assembly = Assembly.GetExecutingAssembly()
        ' The assembly's Guid attribute, which is what the runtime's type library GUID is when set.
        Return CType(Attribute.GetCustomAttribute(LisaAssembly, GetType(GuidAttribute)), GuidAttribute).Value.ToUpper
    End Function
    Private Function TypeLibVersion() As String
        Dim LisaAssembly As Assembly = Assembly.GetExecutingAssembly()
        ' The assembly version's major.minor, which is the runtime's type library version.
        Return LisaAssembly.GetName.Version.ToString(2)
    End Function

    Private Sub frmComRegistration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshForm()
    End Sub
    Private Sub cmdRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegister.Click
        ' CreateSubKey opens keys that already exist, so registering again overwrites the same
        ' values.
        Register()
        RefreshForm()

    End Sub
    Private Sub cmdUnregister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUnregister.Click
        Unregister()
        RefreshForm()
    End Sub
End Class
