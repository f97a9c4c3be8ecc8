' Stand-in for the GlassButton control (not served by NuGet): a plain Windows Forms button.
Namespace Glass
    Public Class GlassButton
        Inherits System.Windows.Forms.Button
    End Class
End Namespace
