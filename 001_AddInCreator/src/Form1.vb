' A small window that reads an add-in's DLL name, ClassId, display name, description and Inventor
' version from XML settings. When shown, it registers the DLL for all users through AddInManager
' and then ends the process. Load must run before Shown, because Shown uses the fields that Load
' fills.
Imports XMLSettings
Imports System.IO

Public Class Form1
    'Betriebssystem aufrufen, um Verschiebeaktion zu tätigen
    Const HTCAPTION As Short = 2
    Const WM_NCLBUTTONDOWN As Short = &HA1S
    Const WM_SYSCOMMAND As Short = &H112S
    Private Declare Function ReleaseCapture Lib "user32" () As Integer
    ''' <summary>
    ''' lParam is passed ByRef As Object, and the callers only pass 0.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Object) As Integer
    Dim AddinFullPath As String
    Dim ClassID As String
    Dim DisplayName As String
    Dim Description As String
    Dim Version As String

    ''' <summary>
    ''' Releasing mouse capture and faking a left-button press on the title bar lets Windows drag
    ''' the borderless window with the mouse.
    ''' </summary>
    Private Sub verschiebe(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)
        ReleaseCapture()
        SendMessage(Handle.ToInt32, WM_NCLBUTTONDOWN, HTCAPTION, 0)
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        Dim Config As New XMLSettings.XMLSettings
        ' The DLL is expected in the folder that holds this executable, under the file name set in
        ' the ASSEMBLEY section.
        AddinFullPath = Helper.GetPathfromString(Reflection.Assembly.GetExecutingAssembly.Location, True) & Path.DirectorySeparatorChar & Config.GetValue("ASSEMBLEY", "AssemblyFileName")
        ClassID = Config.GetValue("ASSEMBLEY", "ClassID")
        DisplayName = Config.GetValue("ASSEMBLEY", "DisplayName")
        Description = Config.GetValue("ASSEMBLEY", "Description")
        ' Version is used both as the Inventor folder name that is checked in Shown and as the
        ' version passed to CreateAddIn.
        Version = Config.GetValue("ASSEMBLEY", "Version")


    End Sub


    Private Sub PictureBox1_MouseDown(sender As Object, e As MouseEventArgs)
        verschiebe(sender, e)
    End Sub

    Public Sub Meldung(text As String)
        Label1.Text = text
        ' Repaints the label at once, because the Shown handler then shows the message and ends the
        ' process.
        Application.DoEvents()

    End Sub


    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Errors other than a failed CreateAddIn are swallowed, and End then terminates the
        ' process whatever the outcome.
        Try

            ' Registration is attempted only when the DLL exists and the machine-wide Addins
            ' folder for that Inventor version exists; otherwise nothing is written.
            If File.Exists(AddinFullPath) AndAlso Directory.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Autodesk", "Inventor " & Version, "Addins")) Then

                Try

                    AddInManager.CreateAddIn(True, AddinFullPath, ClassID, DisplayName, Description, Version)

                Catch ex As Exception
                    Meldung("Inventor-Addin konnte nicht erstellt werden" & vbCrLf & ex.Message)
                    ' The message box blocks until it is closed, so the error stays visible before
                    ' the process ends.
                    MessageBox.Show(Label1.Text)

                End Try
            End If
        Catch ex As Exception

        End Try
        End

    End Sub
End Class
