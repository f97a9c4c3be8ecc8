' Static helpers for the file system and for text: setting attributes on a directory tree,
' setting, testing and clearing a file's read-only flag, formatting doubles with a period, adding
' or removing a trailing backslash, splitting a full name into folder and file, and appending
' error entries to a log beside the running assembly. The methods share no state and can be called
' in any order. XMLSettings uses GetPathfromString to find the folder of its settings file.
Imports System
Imports System.IO



Public Class Helper

    ''' <summary>
    ''' Applies the same attributes to the given directory and to every directory below it, depth
    ''' first. Each level sets its direct subfolders, then recurses into those that have subfolders
    ''' of their own. A path that does not exist is ignored, and files are never touched.
    ''' </summary>
    Public Shared Sub SetDirectoryAttributes(ByVal p_sDirectoryPath As String, ByVal p_FileAttributes As FileAttributes)
        If Directory.Exists(p_sDirectoryPath) = True Then
            Dim diRoot As New DirectoryInfo(p_sDirectoryPath)
            Dim diaSubs As DirectoryInfo()

            diRoot.Attributes = p_FileAttributes
            diaSubs = diRoot.GetDirectories

            For Each di As DirectoryInfo In diaSubs
                di.Attributes = p_FileAttributes

                If di.GetDirectories.Length > 0 Then
                    SetDirectoryAttributes(di.FullName, p_FileAttributes)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Formats a number with a period as the decimal mark, whatever separator the current culture
    ''' uses. The default of -1 keeps full precision, while 0 or more rounds first, so 3.14159 with
    ''' 2 gives "3.14" even where the culture writes "3,14". Any other negative Digits returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function Dbl2Str(ByVal d As Double, Optional ByVal Digits As Integer = -1) As String
        Dim strReturn As String = Nothing

        Try

            'if digits not given return the the decimal point replaced with the point.
            If Digits = -1 Then
                strReturn = d.ToString.Replace(",", ".")
            ElseIf Digits >= 0 Then
                strReturn = Math.Round(d, Digits).ToString.Replace(",", ".")
            End If

        Catch ex As Exception

        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Returns True when the file is read-only, and also when it does not exist or its attributes
    ''' cannot be read, so True covers missing and unreadable files as well.
    ''' </summary>
    Public Shared Function IssWriteProtection(ByVal sFile As String) As Boolean

        If IO.File.Exists(sFile) = False Then
            Return True
        End If

        Dim Info As New IO.FileInfo(sFile)

        With Info 'Now this with-block is pretty straightforward and, at the end of the day,
            'simply checks to see if the read-only attribute is set or not.
            Try
                If (.Attributes And IO.FileAttributes.ReadOnly) <> 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch
                Return True
            End Try
        End With
    End Function

    ''' <summary>
    ''' Sets the file's creation time, then adds the read-only flag while keeping its other
    ''' attributes. Returns False for a missing file or when either step throws; if only the second
    ''' step throws, the new creation time remains.
    ''' </summary>
    Public Shared Function SetReadOnly(ByVal CreateDate As DateTime, ByVal localpath As String) As Boolean
        If IO.File.Exists(localpath) = False Then Return False
        Try
            Dim Info As New IO.FileInfo(localpath)
            Info.CreationTime = CreateDate
            Info.Attributes = Info.Attributes Or FileAttributes.ReadOnly



        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Clears only the read-only flag. Xor is applied only after the bit is known to be set, so it
    ''' can only clear it. Returns False for a missing file or when the attributes cannot be
    ''' changed, and True when the file was already writable.
    ''' </summary>
    Public Shared Function RemoveWriteProtection(ByVal sFile As String) As Boolean
        Dim bReturn As Boolean = True
        If IO.File.Exists(sFile) = False Then
            Return False
        End If

        Dim Info As New IO.FileInfo(sFile)

        With Info 'Now this with-block is pretty straightforward and, at the end of the day,
            'simply clears the read-only attribute if it is set.
            Try
                If (.Attributes And IO.FileAttributes.ReadOnly) <> 0 Then
                    .Attributes = .Attributes Xor FileAttributes.ReadOnly
                End If
            Catch
                bReturn = False
            End Try
        End With
        Return bReturn
    End Function

    ''' <summary>
    ''' Adds or removes a single trailing backslash: with ohneBackSlashamSchluss True, "C:\a\"
    ''' becomes "C:\a", and with False, "C:\a" becomes "C:\a\". Only one backslash is removed, and s
    ''' must be at least one character long or Substring throws.
    ''' </summary>
    Public Shared Function VerifySeparator(ByVal s As String, ByVal ohneBackSlashamSchluss As Boolean) As String
        If ohneBackSlashamSchluss = True Then
            If s.Substring(s.Length - 1, 1) = "\" Then
                Return s.Substring(0, s.Length - 1)
            Else
                Return s
            End If
        Else
            If s.Substring(s.Length - 1, 1) = "\" Then
                Return s
            Else
                Return s & "\"
            End If

        End If
    End Function

    Public Shared Function GetPathfromString(ByVal FullName As String, ByVal Path As Boolean) As String
        On Error Resume Next
        Dim Parts() As String
        Dim FileName As String
        ' Splits on the platform's separator only ("\" on Windows): "C:\a\b.xml" gives "C:\a" when
        ' Path is True and "b.xml" when False. A name without a separator gives an empty path.
        Parts = Split(FullName, IO.Path.DirectorySeparatorChar)
        FileName = Parts(UBound(Parts))
        ' Drops the last element, the file name, so the parts that remain rebuild the folder path.
        ReDim Preserve Parts(UBound(Parts) - 1)
        If Path = True Then
            Return Join(Parts, IO.Path.DirectorySeparatorChar)
        Else
            Return FileName
        End If
    End Function

    ''' <summary>
    ''' Appends the time, message and stack trace to a log file. Its path is the executing
    ''' assembly's path with ".dll" or ".exe" replaced by ".err", and the writer opens in append
    ''' mode so entries accumulate. Any failure while logging is swallowed, so a logging call does
    ''' not raise.
    ''' </summary>
    Public Shared Sub ErrLog(ByVal ex As Exception)
        Try
            Dim LogText As String = String.Empty
            Dim LogFile As String = System.Reflection.Assembly.GetExecutingAssembly.Location.Replace(".dll", ".err").Replace(".exe", ".err")
            Dim LogWriter As StreamWriter

            LogText = Date.Now.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & vbCrLf
            LogWriter = New StreamWriter(LogFile, True)
            LogWriter.Write(LogText)
            LogWriter.Close()
        Catch
            'Keine Fehlerbehandlung bei Fehler in Fehlerbehandlung
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same log file and entry layout as the exception overload, with free text in place
    ''' of the message and stack trace.
    ''' </summary>
    Public Shared Sub ErrLog(ByVal text As String)
        Try

            Dim LogFile As String = System.Reflection.Assembly.GetExecutingAssembly.Location.Replace(".dll", ".err").Replace(".exe", ".err")
            Dim LogWriter As System.IO.StreamWriter = Nothing

            text = Date.Now.ToString & vbCrLf & text & vbCrLf & vbCrLf
            LogWriter = New System.IO.StreamWriter(LogFile, True)
            LogWriter.Write(text)
            LogWriter.Close()

        Catch
            'Keine Fehlerbehandlung bei Fehler in Fehlerbehandlung
        End Try
    End Sub

End Class
