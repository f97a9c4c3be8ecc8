' Keeps application settings in an XML file whose root element is "settings" and whose child
' elements hold name/value pairs as attributes. Each constructor writes a default file with a
' "Redirect" element when none exists, loads it, and then reads Redirect. When its AlternateFile
' attribute is true, a second document is loaded from AlternateFilePath. Reads look in the main
' document and fall back to that second document, while every change goes to the main document
' only and is saved to disk at once. The constructors load xmlDoc before anything touches
' Rootnode, because the root node is cached on first use.
Imports System
Imports System.Xml
Imports System.IO

Public Class XMLSettings

    Private xmlPath As String = Nothing ' path to xmlfile
    Private xmlDoc As XmlDocument = Nothing 'the xml document (config)
    Private alterxmlDoc As XmlDocument = Nothing 'the xml document (Redirect) 

    Private m_alternatefile As String = Nothing 'path to alternate xmlfile
    ''' <summary>
    ''' Set only by the Redirect getter. It holds that getter's last result as text, which is
    ''' converted back to Boolean where it is tested. GetValue, GetAllKeysAndValues and
    ''' GetElementNames use this stored value rather than reading the Redirect element again.
    ''' </summary>
    Private m_redirect As String = Nothing 'File redirection used?

    ' In Member-Variable cachen
    Private m_alterrootnode As XmlNode = Nothing
    Private m_rootnode As XmlNode = Nothing

    ''' <summary>
    ''' Returns Nothing while redirection is off, so callers test m_redirect before using it.
    ''' Otherwise the alternate document's "settings" node is looked up once and kept.
    ''' </summary>
    Private ReadOnly Property AlterRootnode() As XmlNode
        Get
            If m_redirect Then
                If m_alterrootnode Is Nothing Then m_alterrootnode = alterxmlDoc.SelectSingleNode("settings")
                Return m_alterrootnode
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Looks up the main document's "settings" node once and keeps it, so xmlDoc has to be loaded
    ''' before the first access.
    ''' </summary>
    Private ReadOnly Property Rootnode() As XmlNode
        Get

            ' In Member-Variable cachen
            If m_rootnode Is Nothing Then m_rootnode = xmlDoc.SelectSingleNode("settings")
            Return m_rootnode

        End Get
    End Property

    ''' <summary>
    ''' Reads the Redirect element on every access and stores the result in m_redirect, plus the
    ''' alternate path when redirection is enabled. A missing element or attribute, or text that
    ''' CBool cannot convert, throws inside the getter and gives False, leaving m_redirect as it
    ''' was.
    ''' </summary>
    Public ReadOnly Property Redirect() As Boolean
        Get
            Try
                Dim xmlelement As XmlNode
                xmlelement = Rootnode.SelectSingleNode("Redirect")
                m_redirect = CBool(xmlelement.Attributes("AlternateFile").Value)
                If m_redirect Then m_alternatefile = xmlelement.Attributes("AlternateFilePath").Value
                Return m_redirect
            Catch ex As Exception
                Return False
            End Try


        End Get

    End Property

    ''' <summary>
    ''' Returns the path stored by the last Redirect read, and Nothing when that read did not enable
    ''' redirection, so Redirect has to be read first.
    ''' </summary>
    Public ReadOnly Property RedirectFile() As String
        Get
            Try
                If m_redirect Then Return m_alternatefile

            Catch ex As Exception

            End Try
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' Writes only the main document; the alternate document is only ever read by this class.
    ''' </summary>
    Public Sub Save()
        xmlDoc.Save(xmlPath)
    End Sub

    ''' <summary>
    ''' Opens or creates the settings file at the given full path, creating its folder when needed.
    ''' </summary>
    Public Sub New(ByVal doc As String)

        xmlPath = doc
        Dim blnExisted As Boolean = True
        Dim xmlwriter As XmlTextWriter = Nothing

        Try

            Dim path As String = Helper.GetPathfromString(doc, True)

            ' A new file gets only the skeleton <settings><Redirect AlternateFile="False"
            ' .../></settings>; an existing file is read as it is.
            If My.Computer.FileSystem.FileExists(doc) = False Then

                If IO.Directory.Exists(path) = False Then IO.Directory.CreateDirectory(path)
                ' Passing Nothing as the encoding makes the writer use UTF-8.
                xmlwriter = New XmlTextWriter(doc, Nothing)
                xmlwriter.Formatting = Formatting.Indented

                ' Writing the document start element.
                xmlwriter.WriteStartDocument()

                ' Writing the start element root.
                xmlwriter.WriteStartElement("settings")

                xmlwriter.WriteStartElement("Redirect")

                xmlwriter.WriteAttributeString("AlternateFile", "False")
                xmlwriter.WriteAttributeString("AlternateFilePath", "FullPath to alternate Configfile")

                xmlwriter.WriteEndElement()

                xmlwriter.WriteEndElement()

                ' Write end document
                xmlwriter.Close()

                blnExisted = False

            End If

            xmlDoc = New XmlDocument()
            ' With no resolver, Load does not fetch external DTDs or entities that the file refers
            ' to.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(xmlPath)
            ' Redirect must run before RedirectFile, since reading Redirect is what stores the
            ' alternate path.
            If Me.Redirect Then
                alterxmlDoc = New XmlDocument()
                alterxmlDoc.XmlResolver = Nothing
                alterxmlDoc.Load(RedirectFile)
            End If

        Catch ex As Exception
            Throw (ex)
        End Try
        ' Runs only when the file was created here, so reading an existing file needs no write
        ' access to it.
        If Not blnExisted Then Save()
    End Sub

    ''' <summary>
    ''' Uses Config.xml beside the executing assembly. The five values are written into an
    ''' "ASSEMBLEY" element only when that file is created; an existing file keeps whatever it
    ''' holds, and the arguments are then unused.
    ''' </summary>
    Public Sub New(ByVal AssemblyFileName As String, ByVal ClassID As String, ByVal DisplayName As String, ByVal Description As String, ByVal Version As String)

        Dim blnExisted As Boolean = True
        Try

            Dim xmlwriter As XmlTextWriter = Nothing

            Dim path As String = Helper.GetPathfromString(System.Reflection.Assembly.GetExecutingAssembly.Location, True)

            xmlPath = path & IO.Path.DirectorySeparatorChar & "Config.xml"


            If My.Computer.FileSystem.FileExists(xmlPath) = False Then

                xmlwriter = New XmlTextWriter(xmlPath, Nothing)
                xmlwriter.Formatting = Formatting.Indented

                ' Writing the document start element.
                xmlwriter.WriteStartDocument()

                ' Writing the start element root.
                xmlwriter.WriteStartElement("settings")

                xmlwriter.WriteStartElement("Redirect")

                xmlwriter.WriteAttributeString("AlternateFile", "False")
                xmlwriter.WriteAttributeString("AlternateFilePath", "FullPath to alternate configfile")

                xmlwriter.WriteEndElement()


                xmlwriter.WriteStartElement("ASSEMBLEY")

                xmlwriter.WriteAttributeString("AssemblyFileName", AssemblyFileName)
                xmlwriter.WriteAttributeString("ClassID", ClassID)
                xmlwriter.WriteAttributeString("DisplayName", DisplayName)
                xmlwriter.WriteAttributeString("Description", Description)
                xmlwriter.WriteAttributeString("Version", Version)

                xmlwriter.WriteEndElement()
                xmlwriter.WriteEndElement()

                ' Write end document
                xmlwriter.Close()
                blnExisted = False

            End If

            xmlDoc = New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(xmlPath)
            If Me.Redirect Then
                alterxmlDoc = New XmlDocument()
                alterxmlDoc.XmlResolver = Nothing
                alterxmlDoc.Load(RedirectFile)
            End If

        Catch ex As Exception
            Throw (ex)
        End Try
        If Not blnExisted Then Save()
    End Sub

    ''' <summary>
    ''' Works like the previous constructor but without the "ASSEMBLEY" element: it opens or creates
    ''' Config.xml beside the executing assembly.
    ''' </summary>
    Public Sub New()

        Dim blnExisted As Boolean = True
        Try

            Dim xmlwriter As XmlTextWriter = Nothing

            Dim path As String = Helper.GetPathfromString(System.Reflection.Assembly.GetExecutingAssembly.Location, True)

            xmlPath = path & IO.Path.DirectorySeparatorChar & "Config.xml"

            If My.Computer.FileSystem.FileExists(xmlPath) = False Then

                xmlwriter = New XmlTextWriter(xmlPath, Nothing)
                xmlwriter.Formatting = Formatting.Indented

                ' Writing the document start element.
                xmlwriter.WriteStartDocument()

                ' Writing the start element root.
                xmlwriter.WriteStartElement("settings")

                xmlwriter.WriteStartElement("Redirect")

                xmlwriter.WriteAttributeString("AlternateFile", "False")
                xmlwriter.WriteAttributeString("AlternateFilePath", "FullPath to alternate configfile")

                xmlwriter.WriteEndElement()

                xmlwriter.WriteEndElement()

                ' Write end document
                xmlwriter.Close()
                blnExisted = False


            End If

            xmlDoc = New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(xmlPath)
            If Me.Redirect Then
                alterxmlDoc = New XmlDocument()
                alterxmlDoc.XmlResolver = Nothing
                alterxmlDoc.Load(RedirectFile)
            End If

        Catch ex As Exception
            Throw (ex)
        End Try
        If Not blnExisted Then Save()
    End Sub

    'Eine Xmlchild mit dementsprechendem Auswahlkriterien suchen
    Public Function ExistElement(ByVal name As String) As Boolean

        ' The name is an XPath expression relative to the root, so "Db" finds a direct child and
        ' "Db/Sub" a nested one. An invalid expression throws and is reported as False.
        Try
            Dim xmlelement As XmlNode
            xmlelement = Rootnode.SelectSingleNode(name)
            If xmlelement IsNot Nothing Then
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False

    End Function

    ''' <summary>
    ''' Sets an attribute on the first element matching Element, adding the attribute or the whole
    ''' element as needed. For example, SetValue("Db","Port","1") with no Db element appends &lt;Db
    ''' Port="1"/&gt; to the root. When inserting, Element becomes the new element's name, so only a
    ''' plain name can be added. Errors are swallowed and the file is saved in every case, so each
    ''' call costs a disk write.
    ''' </summary>
    Public Sub SetValue(ByVal Element As String, ByVal Name As String, ByVal Value As String)

        Try

            Dim xmlelement As XmlNode
            xmlelement = Rootnode.SelectSingleNode(Element)

            Dim xmlattr As XmlAttribute
            Dim xmlvalue As XmlElement
            'Wenn Node do Update
            If xmlelement IsNot Nothing Then
                xmlattr = xmlelement.Attributes(Name)
                ' Exit Try skips the append below but still reaches Save.
                If xmlattr IsNot Nothing Then xmlattr.Value = Value : Exit Try

                xmlattr = xmlDoc.CreateAttribute(Name)
                xmlattr.Value = Value
                xmlelement.Attributes.Append(xmlattr)

            Else
                'Wenn Node main do insert
                xmlvalue = xmlDoc.CreateElement(Element)
                xmlattr = xmlDoc.CreateAttribute(Name)
                xmlattr.Value = Value
                xmlvalue.Attributes.Append(xmlattr)
                Rootnode.AppendChild(xmlvalue)
            End If

        Catch ex As Exception

        End Try
        Save()
    End Sub

    ''' <summary>
    ''' Looks in the main document first. An attribute that is missing or empty there is looked up
    ''' in the alternate document when m_redirect is set. For example, main &lt;Db Port=""/&gt; and
    ''' alternate &lt;Db Port="5"/&gt; give "5". Returns Nothing when the value is found nowhere or
    ''' an error occurs.
    ''' </summary>
    Public Function GetValue(ByVal Element As String, ByVal Name As String) As String
        GetValue = Nothing

        Try

            Dim xmlelement As XmlNode
            ' Erst im Config suchen
            xmlelement = Rootnode.SelectSingleNode(Element)
            If xmlelement IsNot Nothing Then
                Dim xmlattr As XmlAttribute
                xmlattr = xmlelement.Attributes(Name)
                If xmlattr IsNot Nothing Then GetValue = xmlattr.Value
            End If
            ' Wenn Wert leer ist und Redirect gesetzt ist, dann versuchen wir die Alternativdatei
            If GetValue Is Nothing OrElse GetValue.Length = 0 Then
                If m_redirect = True Then
                    ' Zunächst xmlelement auf die Alterdatei zeigen lassen
                    xmlelement = AlterRootnode.SelectSingleNode(Element)
                    If xmlelement IsNot Nothing Then
                        Dim xmlattr As XmlAttribute
                        xmlattr = xmlelement.Attributes(Name)
                        If xmlattr IsNot Nothing Then GetValue = xmlattr.Value
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Fills Names and Values with the attribute pairs of the first matching element and returns
    ''' their count, so &lt;Db Server="x" Port="1"/&gt; gives 2, {"Server","Port"} and {"x","1"}.
    ''' The alternate document is used only when the main one lacks the element entirely, not
    ''' attribute by attribute. If neither document has the element, the result is 0 and both arrays
    ''' are left as passed.
    ''' </summary>
    Public Function GetAllKeysAndValues(ByVal element As String, ByRef Names() As String, ByRef Values() As String) As Integer
        Dim xmlelement As XmlNode
        Try
            xmlelement = Rootnode.SelectSingleNode(element)
            If xmlelement IsNot Nothing Then
                GetAllKeysAndValues = xmlelement.Attributes.Count
                ' An element with no attributes gives a count of 0 and ReDim to -1, which makes
                ' both arrays empty.
                ReDim Names(GetAllKeysAndValues - 1)
                ReDim Values(GetAllKeysAndValues - 1)
                For i As Integer = 0 To (xmlelement.Attributes.Count - 1)
                    Names(i) = xmlelement.Attributes(i).Name
                    Values(i) = xmlelement.Attributes(i).Value
                Next
            Else
                If m_redirect = True Then

                    xmlelement = AlterRootnode.SelectSingleNode(element)
                    If xmlelement IsNot Nothing Then
                        GetAllKeysAndValues = xmlelement.Attributes.Count
                        ReDim Names(GetAllKeysAndValues - 1)
                        ReDim Values(GetAllKeysAndValues - 1)
                        For i As Integer = 0 To (xmlelement.Attributes.Count - 1)
                            Names(i) = xmlelement.Attributes(i).Name
                            Values(i) = xmlelement.Attributes(i).Value
                        Next
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Lists the names of the root's child nodes from one document only, with no merging: the
    ''' alternate one when m_redirect is set, otherwise the main one. Non-element children such as
    ''' comments are listed too, under names like "#comment". Unlike the other members, this
    ''' function does not catch errors.
    ''' </summary>
    Public Function GetElementNames() As String()
        GetElementNames = Nothing
        If m_redirect = False Then

            If Rootnode.ChildNodes IsNot Nothing Then
                ReDim GetElementNames(Rootnode.ChildNodes.Count - 1)

                For i As Integer = 0 To Rootnode.ChildNodes.Count - 1
                    GetElementNames.SetValue(Rootnode.ChildNodes(i).Name, i)
                Next
            End If
        Else
            If AlterRootnode.ChildNodes IsNot Nothing Then
                ReDim GetElementNames(AlterRootnode.ChildNodes.Count - 1)

                For i As Integer = 0 To AlterRootnode.ChildNodes.Count - 1
                    GetElementNames.SetValue(AlterRootnode.ChildNodes(i).Name, i)
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Removes only the first match, and only when it is a direct child of the root; for a deeper
    ''' match RemoveChild throws, and that error is swallowed. The file is saved either way.
    ''' </summary>
    Public Sub DeleteElement(ByVal element As String)
        Try
            Dim xmlelement As XmlNode
            xmlelement = Rootnode.SelectSingleNode(element)
            If xmlelement IsNot Nothing Then Rootnode.RemoveChild(xmlelement)
        Catch ex As Exception

        End Try

        Save()
    End Sub

    ''' <summary>
    ''' Removes one attribute from the first matching element in the main document and saves. A
    ''' missing element or attribute leaves the document unchanged.
    ''' </summary>
    Public Sub DeleteAttribut(ByVal Element As String, ByVal Name As String)
        Try
            Dim xmlelement As XmlNode
            xmlelement = Rootnode.SelectSingleNode(Element)

            Dim xmlattr As XmlAttribute
            If xmlelement IsNot Nothing Then
                xmlattr = xmlelement.Attributes(Name)
                If xmlattr IsNot Nothing Then xmlelement.Attributes.Remove(xmlattr)
            End If

        Catch ex As Exception

        End Try

        Save()
    End Sub

End Class
