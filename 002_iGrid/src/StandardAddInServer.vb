Imports Inventor

''' <summary>
''' The class that Inventor calls: adds the command that opens the new-property dialog.
''' </summary>
Public Class StandardAddInServer
    Implements ApplicationAddInServer

    Private m_inventorApplication As Inventor.Application
    Private WithEvents m_PropertyButton As ButtonDefinition

    Public Sub Activate(ByVal AddInSiteObject As ApplicationAddInSite, ByVal FirstTime As Boolean) Implements ApplicationAddInServer.Activate
        m_inventorApplication = AddInSiteObject.Application
        ' Config.xml beside the add-in's DLLs, the file that AddInCreator reads.
        General.MySetting = New XMLSettings.XMLSettings()
        ' The favourites are kept as one comma-separated value under FAVORITEN/Choice, so
        ' "Material,Farbe" becomes the array {"Material", "Farbe"}.
        Dim Choice As String = General.MySetting.GetValue("FAVORITEN", "Choice")
        ' A missing or empty value gives an empty array instead of being passed to Split.
        If String.IsNullOrEmpty(Choice) Then General.FavArray = New String() {} Else General.FavArray = Split(Choice, ",")
        ' The button is created on every activation, whatever FirstTime says, and its clicks reach
        ' the OnExecute handler through WithEvents.
        m_PropertyButton = m_inventorApplication.CommandManager.ControlDefinitions.AddButtonDefinition("neues Property", "iGrid:NewProperty")
    End Sub

    Private Sub m_PropertyButton_OnExecute() Handles m_PropertyButton.OnExecute
        Dim ActDoc As Document = m_inventorApplication.ActiveDocument
        ' Both are cleared first so that exactly one of them is set when the dialog opens.
        General.SelDoc = Nothing
        General.MultiSelDocs = Nothing
        ' With nothing selected, the active document itself gets the property. Otherwise each
        ' selected object is cast to ComponentOccurrence and the document behind it is collected.
        ' The active document is then left out, and a document selected twice is listed twice.
        If ActDoc.SelectSet.Count = 0 Then
            General.SelDoc = ActDoc
        Else
            General.MultiSelDocs = New List(Of Document)
            For Each Occ As ComponentOccurrence In ActDoc.SelectSet
                General.MultiSelDocs.Add(Occ.Definition.Document)
            Next
        End If
        ' ShowDialog is modal, so the handler returns only after the dialog closes, and Using then
        ' disposes the dialog.
        Using Dialog As New Form1
            Dialog.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The shared module state is released so that a later Activate reads the favourites and the
    ''' selection afresh.
    ''' </summary>
    Public Sub Deactivate() Implements ApplicationAddInServer.Deactivate
        m_PropertyButton = Nothing
        m_inventorApplication = Nothing
        General.MySetting = Nothing
        General.FavArray = Nothing
        General.SelDoc = Nothing
        General.MultiSelDocs = Nothing
    End Sub

End Class
