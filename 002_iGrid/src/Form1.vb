' A dialog that applies the text of TextBox1 and TextBox2 to the selected Inventor document, or to
' each of several, through General.SetUDP, and can remember TextBox1 as a favorite. The apply
' button stays disabled while TextBox1 is empty. General.SelDoc is checked first, then
' General.MultiSelDocs, and General.FavArray holds the favorites list that is saved as a setting.
Imports System.IO
Imports Inventor

Public Class Form1


    Private Sub GlassButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GlassButton1.Click
        Me.Close()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' TextBox1 is empty when the form opens, so the apply button starts disabled until
        ' TextChanged enables it.
        GlassButton2.Enabled = False
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' Any text at all, even spaces, enables the button.
        If Me.TextBox1.Text.Length > 0 Then
            GlassButton2.Enabled = True
        Else
            GlassButton2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Appends the name to FavArray and saves the whole list, comma-joined, under FAVORITEN/Choice;
    ''' for example, {"A","B"} plus "C" gives i=2 and the setting "A,B,C". Any exception is
    ''' swallowed.
    ''' </summary>
    Sub AddToFavArray(ByVal name As String)
        Try

            ' Only a name that is already a whole favorite is not added again.
            If General.FavArray Is Nothing OrElse Not General.FavArray.Contains(name) Then
                Dim i As Integer
                Try
                    ' When FavArray is Nothing, GetUpperBound throws, so i becomes 0 and the first
                    ' favorite creates a one-element array.
                    i = General.FavArray.GetUpperBound(0) + 1
                Catch ex As Exception
                    i = 0
                End Try
                ' An empty name is not stored, but an existing list is still written back.
                If name.Length > 0 Then
                    ReDim Preserve General.FavArray(i)
                    General.FavArray(i) = name
                End If

                If Not General.FavArray Is Nothing Then
                    If General.FavArray.Length > 0 Then
                        General.MySetting.SetValue("FAVORITEN", "Choice", Join(General.FavArray, ","))
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub GlassButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GlassButton2.Click
        Dim Doc As Document
        Try
            ' A single selection takes precedence; if both selections are Nothing, nothing is
            ' written and the dialog just closes.
            If Not General.SelDoc Is Nothing Then
                If System.IO.File.Exists(General.SelDoc.FullFileName) = True Then
                    ' A file must exist, be writable and not be a standard part, in that order;
                    ' otherwise a message names the file and nothing is written.
                    If XMLSettings.Helper.IssWriteProtection(General.SelDoc.FullFileName) = False Then
                        If General.IsNormteil(General.SelDoc) = False Then
                            General.SetUDP(General.SelDoc, Me.TextBox1.Text, Me.TextBox2.Text)
                            If Me.CheckBox1.Checked = True Then
                                AddToFavArray(Me.TextBox1.Text)
                            End If
                        Else
                            MessageBox.Show(XMLSettings.Helper.GetPathfromString(General.SelDoc.FullFileName, False) & " ist ein Normteil")
                        End If
                    Else
                        MessageBox.Show(XMLSettings.Helper.GetPathfromString(General.SelDoc.FullFileName, False) & " ist schreibgeschützt")
                    End If
                Else
                    MessageBox.Show("Datei: " & XMLSettings.Helper.GetPathfromString(General.SelDoc.FullFileName, False) & " ist nicht vorhanden")
                End If
            ElseIf Not General.MultiSelDocs Is Nothing Then
                ' Each document is checked on its own, so one failure shows a message and the loop
                ' continues with the next.
                For Each Doc In General.MultiSelDocs
                    If System.IO.File.Exists(Doc.FullFileName) = True Then
                        If XMLSettings.Helper.IssWriteProtection(Doc.FullFileName) = False Then
                            If General.IsNormteil(Doc) = False Then
                                General.SetUDP(Doc, Me.TextBox1.Text, Me.TextBox2.Text)
                                If Me.CheckBox1.Checked = True Then
                                    AddToFavArray(Me.TextBox1.Text)
                                End If
                            Else
                                MessageBox.Show(XMLSettings.Helper.GetPathfromString(Doc.FullFileName, False) & " ist ein Normteil")
                            End If
                        Else
                            MessageBox.Show(XMLSettings.Helper.GetPathfromString(Doc.FullFileName, False) & " ist schreibgeschützt")
                        End If
                    Else
                        MessageBox.Show("Datei: " & XMLSettings.Helper.GetPathfromString(Doc.FullFileName, False) & " ist nicht vorhanden")
                    End If
                Next
            End If
            ' Inside the Try, so after an exception the dialog stays open and shows the error.
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try
    End Sub
End Class
