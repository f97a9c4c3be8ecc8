Imports iGrid

' Runs the add-in as the host joins it: Activate, then a click on its button opens the modal dialog,
' which a timer fills and confirms.
Public Class iGridTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own temp folder for the documents it opens.
    ''' </summary>
    Private ReadOnly TempDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' This is the Config.xml beside XMLSettings.dll that Activate reads the favourites from.
    ''' </summary>
    Private ReadOnly Config As String = Path.Combine(Path.GetDirectoryName(GetType(XMLSettings.XMLSettings).Assembly.Location), "Config.xml")
    Private ReadOnly App As New Inventor.Application
    Private ReadOnly AddIn As New StandardAddInServer

    Public Sub New()
        ' Removed so that Activate starts with no favourites left over from other tests.
        File.Delete(Config)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clears the module's shared state after every test.
        AddIn.Deactivate()
        File.Delete(Config)
        Directory.Delete(TempDir, True)
    End Sub

    Private Function Open(ByVal Name As String) As Inventor.Document
        ' Documents.Open opens ".ipt" names as parts and any other name as a plain document.
        File.WriteAllText(Path.Combine(TempDir, Name), "")
        Return App.Documents.Open(Path.Combine(TempDir, Name))
    End Function

    ' Clicks the add-in's button and answers the dialog; returns whether OK was enabled before a name was typed.
    Private Function RunCommand(ByVal Name As String, ByVal Value As String, ByVal Favourite As Boolean) As Boolean
        Dim OkBeforeName As Boolean = True
        ' A Windows Forms timer ticks on the UI thread while ShowDialog runs its modal loop, so it
        ' can reach the dialog that Execute opens and waits on.
        Dim Answer As New Timer With {.Interval = 100}
        AddHandler Answer.Tick, Sub()
                                    Dim Dialog As Form1 = Application.OpenForms.OfType(Of Form1)().FirstOrDefault()
                                    ' Ticks that come before the dialog is shown return and try
                                    ' again 100 ms later.
                                    If Dialog Is Nothing OrElse Not Dialog.Visible Then Return
                                    ' The timer is stopped first so that the answer is given only
                                    ' once.
                                    Answer.Stop()
                                    ' The OK state is read before any name is typed.
                                    OkBeforeName = Dialog.Controls("GlassButton2").Enabled
                                    Dialog.Controls("TextBox1").Text = Name
                                    Dialog.Controls("TextBox2").Text = Value
                                    CType(Dialog.Controls("CheckBox1"), CheckBox).Checked = Favourite
                                    CType(Dialog.Controls("GlassButton2"), Button).PerformClick()
                                    ' The dialog is closed if OK left it open, so Execute returns
                                    ' and the test cannot hang.
                                    If Dialog.Visible Then Dialog.Close()
                                End Sub
        Answer.Start()
        App.CommandManager.ControlDefinitions.Single().Execute()
        ' Execute has returned only once the dialog is closed.
        Answer.Dispose()
        Return OkBeforeName
    End Function

    Private Function UDP(ByVal Doc As Inventor.Document, ByVal Name As String) As Object
        ' Item throws for a property name that the document does not hold.
        Return Doc.PropertySets.Item("Inventor User Defined Properties").Item(Name).Value
    End Function

    <Fact>
    Public Sub OK_WritesThePropertyIntoTheActiveOrTheSelectedDocuments()
        App.ActiveDocument = Open("part.ipt")
        AddIn.Activate(New Inventor.ApplicationAddInSite(App), True)
        ' OK starts disabled, and with nothing selected the active part receives the property.
        Assert.False(RunCommand("Material", "Stahl", False))
        Assert.Equal("Stahl", UDP(App.ActiveDocument, "Material"))
        RunCommand("Material", "Guss", False)
        Assert.Equal("Guss", UDP(App.ActiveDocument, "Material"))
        ' Running again with the same name updated the one property instead of adding a second.
        Assert.Single(App.ActiveDocument.PropertySets.Item("Inventor User Defined Properties"))

        Dim Assembly As Inventor.Document = Open("assembly.iam")
        Dim Parts() As Inventor.Document = {Open("a.ipt"), Open("b.ipt")}
        App.ActiveDocument = Assembly
        For Each Part As Inventor.Document In Parts
            ' With occurrences selected, their part documents get the property and the assembly
            ' gets none.
            Assembly.SelectSet.Add(New Inventor.ComponentOccurrence(Part))
        Next
        RunCommand("Farbe", "Rot", False)
        Assert.Equal("Rot", UDP(Parts(0), "Farbe"))
        Assert.Equal("Rot", UDP(Parts(1), "Farbe"))
        Assert.Empty(Assembly.PropertySets.Item("Inventor User Defined Properties"))
    End Sub

    <Fact>
    Public Sub Favourites_AreStoredOnceInConfigXmlAndReadBackOnActivate()
        App.ActiveDocument = Open("part.ipt")
        AddIn.Activate(New Inventor.ApplicationAddInSite(App), True)
        RunCommand("Material", "Stahl", True)
        ' Ticking the favourite box stores the name in FAVORITEN/Choice.
        Assert.Equal("Material", New XMLSettings.XMLSettings().GetValue("FAVORITEN", "Choice"))
        RunCommand("Farbe", "Rot", True)
        RunCommand("Gewicht", "1", False)
        RunCommand("Material", "Guss", True)
        ' "Gewicht", left unticked, is not stored, and "Material" ticked again is not stored
        ' twice. The first order is kept.
        Assert.Equal("Material,Farbe", New XMLSettings.XMLSettings().GetValue("FAVORITEN", "Choice"))

        AddIn.Deactivate()
        ' A new Application shows the favourites come from Config.xml, read again by Activate
        ' after Deactivate.
        AddIn.Activate(New Inventor.ApplicationAddInSite(New Inventor.Application), True)
        Assert.Equal({"Material", "Farbe"}, General.FavArray)
    End Sub

End Class
