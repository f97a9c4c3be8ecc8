' Stand-in for Microsoft.VisualBasic's Join, compiled into the projects whose Join must give ""
' for an empty array as on the .NET Framework: Mono's Visual Basic runtime returns Nothing there.
Friend Module VisualBasicJoin
    Friend Function Join(ByVal SourceArray() As String, ByVal Delimiter As String) As String
        If SourceArray IsNot Nothing AndAlso SourceArray.Length = 0 Then Return ""
        Return Microsoft.VisualBasic.Join(SourceArray, Delimiter)
    End Function
End Module
