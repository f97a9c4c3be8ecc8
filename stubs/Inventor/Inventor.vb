' Stand-in for the Inventor host's object model (the host itself is not rebuilt): only the members
' that the iGrid add-in and the host example call. Documents live in memory; nothing is rendered.

Public Interface ApplicationAddInServer
    Sub Activate(ByVal AddInSiteObject As ApplicationAddInSite, ByVal FirstTime As Boolean)
    Sub Deactivate()
End Interface

Public Class ApplicationAddInSite
    Public ReadOnly Property Application As Application

    Public Sub New(ByVal Application As Application)
        Me.Application = Application
    End Sub
End Class

Public Class Application
    Public Property ActiveDocument As Document
    Public ReadOnly Property CommandManager As New CommandManager
    Public ReadOnly Property Documents As New Documents
End Class

Public Class Documents
    ' A .ipt opens as a part; a part stored under a folder "Content Center Files" is a Content
    ' Center member.
    Public Function Open(ByVal FullDocumentName As String) As Document
        If IO.Path.GetExtension(FullDocumentName).ToLower() <> ".ipt" Then Return New Document(FullDocumentName, False)
        Return New PartDocument(FullDocumentName, FullDocumentName.Split(IO.Path.DirectorySeparatorChar).Contains("Content Center Files"))
    End Function
End Class

Public Class CommandManager
    Public ReadOnly Property ControlDefinitions As New ControlDefinitions
End Class

Public Class ControlDefinitions
    Inherits List(Of ButtonDefinition)

    Public Function AddButtonDefinition(ByVal DisplayName As String, ByVal InternalName As String) As ButtonDefinition
        Dim Button As New ButtonDefinition
        Add(Button)
        Return Button
    End Function
End Class

Public Class ButtonDefinition
    Public Event OnExecute()

    ' What a click on the button does.
    Public Sub Execute()
        RaiseEvent OnExecute()
    End Sub
End Class

Public Class Document
    Public ReadOnly Property FullFileName As String
    Public ReadOnly Property PropertySets As New PropertySets
    Public ReadOnly Property SelectSet As New SelectSet
    Public ReadOnly Property ComponentDefinition As ComponentDefinition

    Public Sub New(ByVal FullFileName As String, ByVal IsContentMember As Boolean)
        Me.FullFileName = FullFileName
        ComponentDefinition = New ComponentDefinition(Me, IsContentMember)
    End Sub
End Class

Public Class PartDocument
    Inherits Document

    Public Sub New(ByVal FullFileName As String, ByVal IsContentMember As Boolean)
        MyBase.New(FullFileName, IsContentMember)
    End Sub
End Class

Public Class ComponentDefinition
    Public ReadOnly Property Document As Document
    Public ReadOnly Property IsContentMember As Boolean

    Public Sub New(ByVal Document As Document, ByVal IsContentMember As Boolean)
        Me.Document = Document
        Me.IsContentMember = IsContentMember
    End Sub
End Class

Public Class ComponentOccurrence
    Public ReadOnly Property Definition As ComponentDefinition

    Public Sub New(ByVal Document As Document)
        Definition = Document.ComponentDefinition
    End Sub
End Class

Public Class SelectSet
    Inherits List(Of Object)
End Class

' Item throws for a set name that the document does not hold.
Public Class PropertySets
    Inherits Dictionary(Of String, PropertySet)

    Public Sub New()
        Add("Inventor User Defined Properties", New PropertySet)
    End Sub
End Class

Public Class PropertySet
    Inherits List(Of [Property])

    ' Throws for a missing name, as Inventor does.
    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As [Property]
        Get
            Dim Found As [Property] = Find(Function(p) p.Name = Name)
            If Found Is Nothing Then Throw New ArgumentException("No property " & Name, NameOf(Name))
            Return Found
        End Get
    End Property

    Public Overloads Function Add(ByVal PropValue As Object, ByVal Name As String) As [Property]
        Dim Prop As New [Property] With {.Name = Name, .Value = PropValue}
        Add(Prop)
        Return Prop
    End Function
End Class

Public Class [Property]
    Public Property Name As String
    Public Property Value As Object
End Class
