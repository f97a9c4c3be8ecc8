' Writes an Autodesk Inventor .addin XML manifest that points at a given add-in DLL, and finds or
' deletes such a manifest by its ClassId. CreateAddIn works out the manifest name from the DLL
' file name and picks a per-machine or per-user folder. It then writes the manifest and keeps the
' names and paths it used in the shared fields. DeleteAddInFile relies on GetAddInFile, which
' searches the all-users Autodesk tree first and the current user's ApplicationPlugins folder
' second.
Imports System
Imports System.IO
Imports Microsoft.VisualBasic

Public Class AddInManager
    ''' <summary>
    ''' These shared fields hold the values from the last CreateAddIn call; GetAddInFile and
    ''' DeleteAddInFile do not read them.
    ''' </summary>
    Public Shared AddinFilePath As String = Nothing
    Public Shared AddinFullFilePath As String = Nothing
    Public Shared AddInFileName As String = Nothing
    Public Shared AddInFileNameWithExt As String = Nothing
    Public Shared ClassID As String = Nothing
    Public Shared AddInDLLName As String = Nothing

    ''' <summary>
    ''' Inventorversion needs at least four characters, because it is used in a folder name and its
    ''' third and fourth characters feed the version element.
    ''' </summary>
    Public Shared Sub CreateAddIn(ByVal AllUserPath As Boolean,
                                  ByVal AddInDLLFullPath As String,
                                  ByVal ClassID As String,
                                  ByVal DisplayName As String,
                                  ByVal Description As String,
                                  Optional ByVal Inventorversion As String = "2015")
        Try

            AddInDLLName = GetPathfromString(AddInDLLFullPath, False)
            ' The last four characters are dropped as the extension, so "Tool.dll" gives
            ' "VELRERIXAddInTool"; a DLL name shorter than four characters makes Substring throw.
            AddInFileName = "VELRERIXAddIn" & AddInDLLName.Substring(0, AddInDLLName.Length - 4)
            AddInFileNameWithExt = AddInFileName & ".addin"

            Dim XML As System.Xml.XmlTextWriter = Nothing

            ' True writes into the machine-wide folder for that version (under C:\ProgramData on
            ' Windows, /usr/share under Mono). False writes into the current user's roaming plug-in
            ' folder. Both paths end in a separator so the file name can be appended directly.
            If AllUserPath Then _
                AddinFilePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Autodesk", "Inventor " & Inventorversion, "Addins") & Path.DirectorySeparatorChar _
             Else _
                AddinFilePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Autodesk", "ApplicationPlugins") & Path.DirectorySeparatorChar


            ' This check comes after the name is derived, so a missing DLL still gets its name
            ' parsed but no file is written.
            If Not File.Exists(AddInDLLFullPath) Then
                Throw New Exception("Am angegeben Pfad ist die DLL nicht vorhanden")

            End If
            AddinFullFilePath = AddinFilePath & AddInFileNameWithExt
            Try
                ' Any earlier manifest with the same derived name is removed, so each call yields
                ' a freshly written file.
                If My.Computer.FileSystem.FileExists(AddinFullFilePath) Then File.Delete(AddinFullFilePath)

                ' A Nothing encoding makes XmlTextWriter write UTF-8 and leave the encoding
                ' attribute out of the XML declaration.
                XML = New System.Xml.XmlTextWriter(AddinFullFilePath, Nothing)
                XML.Formatting = System.Xml.Formatting.Indented
                XML.WriteStartDocument()
                XML.WriteStartElement("Addin")
                XML.WriteAttributeString("Type", "Standard")

                ' ClassId and ClientId both receive the same value, and GetAddInFile later matches
                ' manifests on ClassId.
                XML.WriteStartElement("ClassId") : XML.WriteValue(ClassID) : XML.WriteEndElement()
                XML.WriteStartElement("ClientId") : XML.WriteValue(ClassID) : XML.WriteEndElement()
                XML.WriteStartElement("DisplayName") : XML.WriteValue(DisplayName) : XML.WriteEndElement()
                XML.WriteStartElement("Description") : XML.WriteValue(Description) : XML.WriteEndElement()
                ' The full DLL path is stored, so moving the DLL afterwards leaves the manifest
                ' pointing at the old location.
                XML.WriteStartElement("Assembly") : XML.WriteValue(AddInDLLFullPath) : XML.WriteEndElement()

                XML.WriteStartElement("LoadOnStartUp") : XML.WriteValue("1") : XML.WriteEndElement()
                XML.WriteStartElement("UserUnloadable") : XML.WriteValue("1") : XML.WriteEndElement()
                XML.WriteStartElement("Hidden") : XML.WriteValue("0") : XML.WriteEndElement()
                ' Takes characters 3 and 4 of the version and adds "..", so "2015" gives "15..".
                XML.WriteStartElement("SupportedSoftwareVersionGreaterThan") : XML.WriteValue(Inventorversion.Substring(2, 2) & "..") : XML.WriteEndElement()
                XML.WriteStartElement("DataVersion") : XML.WriteValue("1") : XML.WriteEndElement()
                XML.WriteStartElement("UserInterfaceVersion") : XML.WriteValue("1") : XML.WriteEndElement()
                XML.WriteStartElement("LoadBehavior") : XML.WriteValue("0") : XML.WriteEndElement()

                XML.WriteEndElement()
                XML.WriteEndDocument()
                ' Close flushes the writer and releases the file; it is reached only when every
                ' write before it succeeded.
                XML.Close()
            Catch ex As Exception
                Throw ex
            End Try


        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Splits on the platform's separator. True returns the folder without a trailing separator,
    ''' and False returns the last segment. Errors are suppressed, so the result is whatever was
    ''' assigned before a failure.
    ''' </summary>
    Private Shared Function GetPathfromString(ByVal FullName As String, ByVal Path As Boolean) As String
        On Error Resume Next
        ' Without a separator in FullName the array has one element, so True yields an empty
        ' string and False returns the whole input.
        Dim data() As String = Split(FullName, IO.Path.DirectorySeparatorChar)
        Dim Filename As String = data(UBound(data))
        ReDim Preserve data(UBound(data) - 1)
        If Path Then
            GetPathfromString = Join(data, IO.Path.DirectorySeparatorChar)
        Else
            GetPathfromString = Filename
        End If
    End Function

    ''' <summary>
    ''' It returns True once no file remains at the found path. Delete errors are ignored.
    ''' File.Exists gives False for Nothing, so True also results when no manifest matches.
    ''' </summary>
    Public Shared Function DeleteAddInFile(ByVal ClassID As String) As Boolean
        Dim Addinfile As String = GetAddInFile(ClassID)
        Try
            File.Delete(Addinfile)
        Catch ex As Exception

        End Try
        Return (Not File.Exists(Addinfile))
    End Function

    Private Shared Function GetAddInFile(ByVal ClassID As String) As String
        Try

            Dim XmlDoc As System.Xml.XmlDocument = Nothing
            Dim FileClassID As String = Nothing
            ' This searches the whole Autodesk tree under the common data folder, so every
            ' Inventor version's Addins folder is covered.
            Dim AllUsersAutodeskFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Autodesk") & Path.DirectorySeparatorChar

            Dim CurrentUserAddInFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Autodesk", "ApplicationPlugins") & Path.DirectorySeparatorChar
            ' A missing folder or unreadable XML throws here or at Load, and the outer handler
            ' rethrows it, which ends the whole search.
            Dim MyFiles() As String = System.IO.Directory.GetFiles(AllUsersAutodeskFolder, "*.addin", SearchOption.AllDirectories)
            Dim AllUsersFile As String
            Dim e As Exception
            For Each AllUsersFile In MyFiles
                XmlDoc = New System.Xml.XmlDocument()
                ' Clearing the resolver stops Load from fetching any external DTDs or entities the
                ' manifest refers to.
                XmlDoc.XmlResolver = Nothing
                XmlDoc.Load(AllUsersFile)
                Try
                    ' A manifest without an Addin/ClassId path throws here, and the empty Catch
                    ' skips that file's ID.
                    FileClassID = XmlDoc.SelectSingleNode("Addin").SelectSingleNode("ClassId").InnerText

                Catch e

                End Try

                ' The first match wins, so an all-users manifest is preferred over a per-user one
                ' with the same ClassId.
                If FileClassID = ClassID Then Return AllUsersFile
                XmlDoc = Nothing

            Next

            ' The ID is reset so that a value left over from the all-users pass cannot match in
            ' the per-user pass.
            FileClassID = String.Empty
            MyFiles = System.IO.Directory.GetFiles(CurrentUserAddInFolder, "*.addin", SearchOption.AllDirectories)
            Dim CurrentUserFile As String
            For Each CurrentUserFile In MyFiles
                XmlDoc = New System.Xml.XmlDocument()
                XmlDoc.XmlResolver = Nothing
                XmlDoc.Load(CurrentUserFile)
                Try
                    FileClassID = XmlDoc.SelectSingleNode("Addin").SelectSingleNode("ClassId").InnerText

                Catch e

                End Try

                If FileClassID = ClassID Then Return CurrentUserFile
                XmlDoc = Nothing

            Next

        Catch ex As Exception
            Throw ex

        End Try

        ' Nothing means neither folder holds a manifest with this ClassId.
        Return Nothing
    End Function

End Class
