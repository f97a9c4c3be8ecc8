Imports Inventor

''' <summary>
''' What the add-in's command and its dialog share: the favourite property names, the add-in's
''' settings and the documents that the dialog writes into.
''' </summary>
Public Module General

    Public FavArray() As String
    Public MySetting As XMLSettings.XMLSettings
    ' One document, else the documents of the selected occurrences (the other one is Nothing).
    Public SelDoc As Document
    Public MultiSelDocs As List(Of Document)

    ' A standard part is a part whose component definition is a Content Center member.
    Public Function IsNormteil(ByVal Doc As Document) As Boolean
        Return TypeOf Doc Is PartDocument AndAlso CType(Doc, PartDocument).ComponentDefinition.IsContentMember
    End Function

    ' Sets the value of an existing user-defined property, else adds it.
    Public Sub SetUDP(ByVal Doc As Document, ByVal Name As String, ByVal Value As String)
        Dim UDPs As PropertySet = Doc.PropertySets.Item("Inventor User Defined Properties")
        Try
            UDPs.Item(Name).Value = Value
        Catch ex As Exception
            UDPs.Add(Value, Name)
        End Try
    End Sub

End Module
