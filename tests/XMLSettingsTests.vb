Imports System.Net.NetworkInformation
Imports XMLSettings

' Config.xml and the .err log beside the library are shared by several tests.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance per test, so every test has its own TempDir and Dispose.
''' </summary>
Public Class XMLSettingsTests
    Implements IDisposable

    ''' <summary>
    ''' The folder is not created here: the first test expects XMLSettings to create the missing
    ''' "sub" folder itself.
    ''' </summary>
    Private ReadOnly TempDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' This is the folder of XMLSettings.dll, where the parameterless constructor keeps Config.xml
    ''' and ErrLog writes XMLSettings.err.
    ''' </summary>
    Private Shared ReadOnly LibraryDir As String = Path.GetDirectoryName(GetType(XMLSettings.XMLSettings).Assembly.Location)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The check is needed because some tests never create TempDir.
        If Directory.Exists(TempDir) Then Directory.Delete(TempDir, True)
    End Sub

    <Fact>
    Public Sub SettingsFile_IsCreatedWrittenReadAndDeletedFrom()
        Dim File As String = Path.Combine(TempDir, "sub", "settings.xml")
        Dim Settings As New XMLSettings.XMLSettings(File)
        Settings.SetValue("Main", "Name", "Wert")
        Settings.SetValue("Main", "Other", "2")
        ' Setting an existing key again replaces its value rather than adding a second entry.
        Settings.SetValue("Main", "Name", "Neu")

        ' Reopening from disk shows that SetValue saved each change without any separate save
        ' call.
        Settings = New XMLSettings.XMLSettings(File)
        Assert.Equal("Neu", Settings.GetValue("Main", "Name"))
        Assert.True(Settings.ExistElement("Main"))
        Assert.False(Settings.ExistElement("Missing"))
        Dim Names() As String = Nothing, Values() As String = Nothing
        ' The call returns the count and fills both arrays in insertion order. The replaced Name
        ' keeps its first position.
        Assert.Equal(2, Settings.GetAllKeysAndValues("Main", Names, Values))
        Assert.Equal({"Name", "Other"}, Names)
        Assert.Equal({"Neu", "2"}, Values)
        ' A new file already holds a Redirect element, ahead of the elements added later.
        Assert.Equal({"Redirect", "Main"}, Settings.GetElementNames())

        Settings.DeleteAttribut("Main", "Name")
        ' A deleted attribute reads back as Nothing, not as an empty string.
        Assert.Null(Settings.GetValue("Main", "Name"))
        Settings.DeleteElement("Main")
        Assert.False(New XMLSettings.XMLSettings(File).ExistElement("Main"))
    End Sub

    <Fact>
    Public Sub Redirect_ReadsMissingAndEmptyValuesFromTheAlternateFile()
        Dim Alternate As New XMLSettings.XMLSettings(Path.Combine(TempDir, "alternate.xml"))
        Alternate.SetValue("Main", "Missing", "from alternate")
        Alternate.SetValue("Main", "Empty", "alternate too")
        Alternate.SetValue("Main", "Own", "not read")
        Dim Main As New XMLSettings.XMLSettings(Path.Combine(TempDir, "main.xml"))
        ' With AlternateFile "True" and a path set, GetValue falls back to the alternate file for
        ' keys missing here (Missing) or empty here (Empty). A non-empty own value (Own) wins.
        Main.SetValue("Redirect", "AlternateFile", "True")
        Main.SetValue("Redirect", "AlternateFilePath", Path.Combine(TempDir, "alternate.xml"))
        Main.SetValue("Main", "Empty", "")
        Main.SetValue("Main", "Own", "main")

        ' The file is reopened so that Redirect is read from the saved file.
        Main = New XMLSettings.XMLSettings(Path.Combine(TempDir, "main.xml"))
        Assert.True(Main.Redirect)
        Assert.Equal("from alternate", Main.GetValue("Main", "Missing"))
        Assert.Equal("alternate too", Main.GetValue("Main", "Empty"))
        Assert.Equal("main", Main.GetValue("Main", "Own"))
    End Sub

    <Fact>
    Public Sub ConfigXml_BesideTheLibrary_KeepsTheAssemblyDetailsItWasCreatedWith()
        Dim Config As String = Path.Combine(LibraryDir, "Config.xml")
        ' Starting from no file, the parameterless constructor must not add an ASSEMBLEY element.
        IO.File.Delete(Config)
        Try
            Assert.False(New XMLSettings.XMLSettings().ExistElement("ASSEMBLEY"))
            ' The file is deleted again so that the five-argument constructor below is the one
            ' that creates it.
            IO.File.Delete(Config)
            Dim Settings As New XMLSettings.XMLSettings("Tool.dll", "{ID}", "Tool", "A tool", "2015")
            Assert.True(IO.File.Exists(Config))
            ' A second call with other details does not overwrite the first ones: the Tool.dll
            ' values are read back.
            Settings = New XMLSettings.XMLSettings("Other.dll", "{OTHER}", "Other", "Other", "2020")
            Settings = New XMLSettings.XMLSettings()
            Dim Names() As String = Nothing, Values() As String = Nothing
            Settings.GetAllKeysAndValues("ASSEMBLEY", Names, Values)
            ' The keys come back in this fixed order.
            Assert.Equal({"AssemblyFileName", "ClassID", "DisplayName", "Description", "Version"}, Names)
            Assert.Equal({"Tool.dll", "{ID}", "Tool", "A tool", "2015"}, Values)
        Finally
            ' The file is removed so that later tests, which share this Config.xml, start without
            ' it.
            IO.File.Delete(Config)
        End Try
    End Sub

    <Fact>
    Public Sub Helper_WriteProtection()
        Dim File As String = Path.Combine(Directory.CreateDirectory(Path.Combine(TempDir, "a", "b")).FullName, "f.txt")
        IO.File.WriteAllText(File, "x")
        ' A writable existing file does not count as write-protected.
        Assert.False(Helper.IssWriteProtection(File))
        Assert.True(Helper.SetReadOnly(New DateTime(2020, 1, 2), File))
        Assert.True(Helper.IssWriteProtection(File))
        Assert.True(Helper.RemoveWriteProtection(File))
        Assert.False(Helper.IssWriteProtection(File))
        ' Removing protection from an unprotected file still reports success.
        Assert.True(Helper.RemoveWriteProtection(File))
        Assert.False(Helper.IssWriteProtection(File))

        Dim Missing As String = Path.Combine(TempDir, "missing.txt")
        ' A missing file counts as write-protected, and both setters return False for it.
        Assert.True(Helper.IssWriteProtection(Missing))
        Assert.False(Helper.SetReadOnly(Date.Now, Missing))
        Assert.False(Helper.RemoveWriteProtection(Missing))

        ' The attribute reaches nested folders: a/b, two levels down, gets the flag and loses it
        ' again.
        Helper.SetDirectoryAttributes(TempDir, FileAttributes.ReadOnly)
        Assert.True(New DirectoryInfo(Path.Combine(TempDir, "a", "b")).Attributes.HasFlag(FileAttributes.ReadOnly))
        Helper.SetDirectoryAttributes(TempDir, FileAttributes.Normal)
        Assert.False(New DirectoryInfo(Path.Combine(TempDir, "a", "b")).Attributes.HasFlag(FileAttributes.ReadOnly))
    End Sub

    <Fact>
    Public Sub Helper_PathAndNumberHelpers()
        ' True returns the folder part of the path, False the file name.
        Assert.Equal(Path.Combine("", "a", "b"), Helper.GetPathfromString(Path.Combine("", "a", "b", "c.xml"), True))
        Assert.Equal("c.xml", Helper.GetPathfromString(Path.Combine("", "a", "b", "c.xml"), False))
        ' With True a trailing backslash is stripped, with False one is ensured, and repeating
        ' either call changes nothing.
        Assert.Equal("C:\a", Helper.VerifySeparator("C:\a\", True))
        Assert.Equal("C:\a", Helper.VerifySeparator("C:\a", True))
        Assert.Equal("C:\a\", Helper.VerifySeparator("C:\a", False))
        Assert.Equal("C:\a\", Helper.VerifySeparator("C:\a\", False))
        ' Without a digit count the value keeps its decimals, written with a dot.
        Assert.Equal("3.5", Helper.Dbl2Str(3.5))
        ' With zero digits, halves round to the even neighbour: 2.5 gives "2" and 3.5 gives "4".
        Assert.Equal("2", Helper.Dbl2Str(2.5, 0))
        Assert.Equal("4", Helper.Dbl2Str(3.5, 0))
        Assert.Equal("3.14", Helper.Dbl2Str(3.14159, 2))
    End Sub

    <Fact>
    Public Sub Helper_ErrLog_AppendsToTheErrFileBesideTheLibrary()
        Dim LogFile As String = Path.Combine(LibraryDir, "XMLSettings.err")
        ' The log is deleted first so that only this test's entries are read.
        IO.File.Delete(LogFile)
        Try
            Helper.ErrLog(New InvalidOperationException("first failure"))
            Helper.ErrLog("second entry")
            Dim Text As String = IO.File.ReadAllText(LogFile)
            ' Entries are appended in call order, whether the entry is an exception or a plain
            ' string. Passing Text shows the log if the check fails.
            Assert.True(Text.IndexOf("first failure") < Text.IndexOf("second entry"), Text)
        Finally
            IO.File.Delete(LogFile)
        End Try
    End Sub

    <Fact>
    Public Sub TripleDES_EncryptsOnlyWithTheInitialisationCode()
        ' Only this initialisation code makes the instance work. The lowercase variant below
        ' returns Nothing from Encrypt, Decrypt and GetMacAdress.
        Dim Des As New XMLSettings.TripleDES("Tauri")
        Dim Secret As String = Des.Encrypt("Lizenz für Ä")
        ' The round trip must also keep non-ASCII characters.
        Assert.NotEqual("Lizenz für Ä", Secret)
        Assert.Equal("Lizenz für Ä", Des.Decrypt(Secret))

        Dim Wrong As New XMLSettings.TripleDES("tauri")
        Assert.Null(Wrong.Encrypt("Lizenz"))
        Assert.Null(Wrong.Decrypt(Secret))
        Assert.Null(Wrong.GetMacAdress(False))
    End Sub

    <Fact>
    Public Sub TripleDES_WritesAndReadsTheLicenceFile()
        Dim Des As New XMLSettings.TripleDES("Tauri")
        Dim Licence As String = Path.Combine(Directory.CreateDirectory(TempDir).FullName, "app.lic")
        ' The second CreateLic replaces "old". The trailing line break written with the secret
        ' does not stop Decrypt from reading it back.
        Des.CreateLic(Licence, "old")
        Des.CreateLic(Licence, Des.Encrypt("licensed") & vbCrLf)
        Assert.Equal("licensed", Des.Decrypt(Des.ReadLic(Licence)))
        ' A missing licence file reads as Nothing.
        Assert.Null(Des.ReadLic(Path.Combine(TempDir, "missing.lic")))
    End Sub

    <Fact>
    Public Sub TripleDES_GetMacAdress_GivesThisMachinesAdapter()
        Dim Des As New XMLSettings.TripleDES("Tauri")
        ' The expected addresses are adapters that are up and not loopback, written as upper-case
        ' hex pairs joined by colons.
        Dim Macs = From Nic In NetworkInterface.GetAllNetworkInterfaces()
                   Where Nic.OperationalStatus = OperationalStatus.Up AndAlso Nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback
                   Select BitConverter.ToString(Nic.GetPhysicalAddress().GetAddressBytes()).Replace("-", ":")
        Dim Mac As String = Des.GetMacAdress(False)
        Assert.Contains(Mac, Macs)
        ' The address must be six pairs of upper-case hex digits separated by colons.
        Assert.Matches("^([0-9A-F]{2}:){5}[0-9A-F]{2}$", Mac)
        ' GetMacAdress(True) gives the encrypted form of the same address.
        Assert.Equal(Mac, Des.Decrypt(Des.GetMacAdress(True)))
    End Sub

End Class
