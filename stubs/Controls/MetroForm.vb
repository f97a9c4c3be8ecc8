' Stand-in for DevComponents DotNetBar's MetroForm (not served by NuGet): a plain Windows Forms form.
Namespace DevComponents.DotNetBar.Metro
    Public Class MetroForm
        Inherits System.Windows.Forms.Form
    End Class
End Namespace
