' Tries the XMLSettings library by hand: opens or creates the settings file, sets a value when one
' is given, and prints the element's keys and values.
Module Program
    Sub Main(ByVal args() As String)
        If args.Length <> 2 AndAlso args.Length <> 4 Then
            Console.WriteLine("Usage: XMLSettingsExample.exe <settings file> <element> [<name> <value>]")
            Return
        End If
        Dim Settings As New XMLSettings.XMLSettings(IO.Path.GetFullPath(args(0)))
        If args.Length = 4 Then Settings.SetValue(args(1), args(2), args(3))
        Dim Names() As String = Nothing, Values() As String = Nothing
        For i As Integer = 0 To Settings.GetAllKeysAndValues(args(1), Names, Values) - 1
            Console.WriteLine(Names(i) & " = " & Values(i))
        Next
    End Sub
End Module
