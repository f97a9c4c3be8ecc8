' Stand-in for the Inventor program (the host is not rebuilt): opens the named files as documents,
' selects all but the first as occurrences of the active one, activates the iGrid add-in, runs its
' button as a click would and prints each document's user-defined properties.
' Usage: InventorHost.exe <active document> [<selected component document> ...]
Module Program
    Sub Main(ByVal args() As String)
        Dim App As New Inventor.Application
        App.ActiveDocument = App.Documents.Open(IO.Path.GetFullPath(args(0)))
        Dim Docs As New List(Of Inventor.Document) From {App.ActiveDocument}
        For Each Name As String In args.Skip(1)
            Docs.Add(App.Documents.Open(IO.Path.GetFullPath(Name)))
            App.ActiveDocument.SelectSet.Add(New Inventor.ComponentOccurrence(Docs.Last()))
        Next

        Dim AddIn As Inventor.ApplicationAddInServer = New iGrid.StandardAddInServer
        AddIn.Activate(New Inventor.ApplicationAddInSite(App), True)
        For Each Button As Inventor.ButtonDefinition In App.CommandManager.ControlDefinitions
            Button.Execute()
        Next
        For Each Doc As Inventor.Document In Docs
            Console.WriteLine(Doc.FullFileName)
            For Each Prop As Inventor.Property In Doc.PropertySets.Item("Inventor User Defined Properties")
                Console.WriteLine("  " & Prop.Name & " = " & CStr(Prop.Value))
            Next
        Next
        AddIn.Deactivate()
    End Sub
End Module
