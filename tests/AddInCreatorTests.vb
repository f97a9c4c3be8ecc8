Imports System.Xml
Imports AddInCreator

' Version 9999 is one that no real Inventor install has; what the tests create for it is removed.
Public Class AddInCreatorTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own random temp folder, created when the field initialises.
    ''' </summary>
    Private ReadOnly TempDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' This is the all-users add-in folder for version 9999 under the common application data
    ''' folder. The constructor creates it and Dispose removes it.
    ''' </summary>
    Private ReadOnly AllUsersAddins As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Autodesk", "Inventor 9999", "Addins")
    ''' <summary>
    ''' The value is kept so that Dispose can restore the variable that the constructor redirects.
    ''' </summary>
    Private ReadOnly OldConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        Directory.CreateDirectory(AllUsersAddins)
        ' The tests expect the current-user manifest under config/Autodesk/ApplicationPlugins
        ' inside the temp folder, so nothing lands in the real profile.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(TempDir, "config"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", OldConfigHome)
        ' The Autodesk folder sits two levels above Addins.
        Dim Autodesk As String = Path.GetDirectoryName(Path.GetDirectoryName(AllUsersAddins))
        ' This removes the "Inventor 9999" folder with everything in it.
        Directory.Delete(Path.GetDirectoryName(AllUsersAddins), True)
        ' The Autodesk folder is removed only when it is left empty, so other versions' folders
        ' survive.
        If Not Directory.EnumerateFileSystemEntries(Autodesk).Any() Then Directory.Delete(Autodesk)
        Directory.Delete(TempDir, True)
    End Sub

    ''' <summary>
    ''' Returns the inner text of Addin/&lt;Element&gt; in a written manifest.
    ''' </summary>
    Private Function Manifest(ByVal File As String, ByVal Element As String) As String
        Dim Doc As New XmlDocument
        Doc.Load(File)
        Return Doc.SelectSingleNode("Addin/" & Element).InnerText
    End Function

    <Fact>
    Public Sub Start_WritesTheManifestFromConfigXml_OnlyWhenTheDllIsThere()
        Dim ProgramDir As String = AppDomain.CurrentDomain.BaseDirectory
        ' The program and the libraries it loads are copied together, so the Config.xml beside the
        ' copied XMLSettings.dll is the one written below.
        For Each Name As String In {"AddInCreator.exe", "XMLSettings.dll", "Stubs.Management.dll"}
            File.Copy(Path.Combine(ProgramDir, Name), Path.Combine(TempDir, Name))
        Next
        Dim Settings As New XMLSettings.XMLSettings(Path.Combine(TempDir, "Config.xml"))
        ' The five entries go under ASSEMBLEY, where the program reads its assembly details.
        For Each Pair In {({"AssemblyFileName", "Tool.dll"}), ({"ClassID", "{C1}"}), ({"DisplayName", "Tool"}), ({"Description", "A tool"}), ({"Version", "9999"})}
            Settings.SetValue("ASSEMBLEY", Pair(0), Pair(1))
        Next
        Dim AddinFile As String = Path.Combine(AllUsersAddins, "VELRERIXAddInTool.addin")

        ' The first run, without Tool.dll, must write no manifest. The second run, after an empty
        ' Tool.dll exists, must write it.
        For Each WithDll As Boolean In {False, True}
            If WithDll Then File.WriteAllText(Path.Combine(TempDir, "Tool.dll"), "")
            ' The quoted path survives spaces in the temp folder. The wait is capped at 60 seconds
            ' so a hanging run fails instead of blocking.
            Using Run As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(TempDir, "AddInCreator.exe") & """") With {.UseShellExecute = False})
                Assert.True(Run.WaitForExit(60000), "AddInCreator did not end")
            End Using
            Assert.Equal(WithDll, File.Exists(AddinFile))
        Next
        ' The one ClassID is expected in both ClassId and ClientId.
        Assert.Equal("{C1}", Manifest(AddinFile, "ClassId"))
        Assert.Equal("{C1}", Manifest(AddinFile, "ClientId"))
        Assert.Equal("Tool", Manifest(AddinFile, "DisplayName"))
        Assert.Equal("A tool", Manifest(AddinFile, "Description"))
        ' Assembly holds the DLL's full path beside the program.
        Assert.Equal(Path.Combine(TempDir, "Tool.dll"), Manifest(AddinFile, "Assembly"))
        ' Version "9999" is expected as "99..", just as "2015" gives "15.." below.
        Assert.Equal("99..", Manifest(AddinFile, "SupportedSoftwareVersionGreaterThan"))
    End Sub

    <Fact>
    Public Sub CreateAddIn_ForTheCurrentUser_AndAMissingDllLeavesTheManifest()
        ' The current-user folder is created before the call, and the manifest is expected in it.
        Dim UserAddins As String = Directory.CreateDirectory(Path.Combine(TempDir, "config", "Autodesk", "ApplicationPlugins")).FullName
        Dim Dll As String = Path.Combine(TempDir, "Tool.dll")
        File.WriteAllText(Dll, "")
        AddInManager.CreateAddIn(False, Dll, "{C2}", "Tool", "A tool", "2015")
        Dim AddinFile As String = Path.Combine(UserAddins, "VELRERIXAddInTool.addin")
        Assert.Equal(Dll, Manifest(AddinFile, "Assembly"))
        Assert.Equal("15..", Manifest(AddinFile, "SupportedSoftwareVersionGreaterThan"))

        ' A DLL in a folder that does not exist makes the call throw. The manifest written before
        ' still holds {C2}, so the failed call overwrote nothing.
        Assert.ThrowsAny(Of Exception)(Sub() AddInManager.CreateAddIn(False, Path.Combine(TempDir, "gone", "Tool.dll"), "{C3}", "Tool", "A tool", "2015"))
        Assert.Equal("{C2}", Manifest(AddinFile, "ClassId"))
    End Sub

    <Fact>
    Public Sub DeleteAddInFile_FindsTheManifestByClassIdForAllUsersAndTheCurrentUser()
        Directory.CreateDirectory(Path.Combine(TempDir, "config", "Autodesk", "ApplicationPlugins"))
        Dim Dll As String = Path.Combine(TempDir, "Tool.dll")
        File.WriteAllText(Dll, "")
        AddInManager.CreateAddIn(True, Dll, "{ALL}", "Tool", "A tool", "9999")
        ' AddinFullFilePath holds the manifest path of the last CreateAddIn call, so it is read
        ' right after each call.
        Dim AllUsersFile As String = AddInManager.AddinFullFilePath
        AddInManager.CreateAddIn(False, Dll, "{USER}", "Tool", "A tool", "9999")
        Dim UserFile As String = AddInManager.AddinFullFilePath

        ' Deleting by class id returns True and removes only the matching manifest. The all-users
        ' one stays until its own id is given.
        Assert.True(AddInManager.DeleteAddInFile("{USER}"))
        Assert.False(File.Exists(UserFile))
        Assert.True(File.Exists(AllUsersFile))
        Assert.True(AddInManager.DeleteAddInFile("{ALL}"))
        Assert.False(File.Exists(AllUsersFile))
    End Sub

End Class
