Imports System.IO

Module CLIP_INCIDENT_Tools

    ''' <summary>
    ''' Full path of the file of the texts folder that matches pattern (such as "INCIDENT_*.htm"),
    ''' the one whose name ends with "_" and the current language where there are several.
    ''' Nothing when none matches.
    ''' </summary>
    Friend Function getTranslatedFilePath(ByVal pattern As String) As String
        Dim folder As String = textCodes.getTextsDirectory()
        If (folder Is Nothing) Then
            Return Nothing
        End If
        folder = folder.Replace("\"c, Path.DirectorySeparatorChar)
        Dim files As String() = Directory.GetFiles(folder, pattern.TrimStart("\"c))
        For Each filePath As String In files
            If Path.GetFileNameWithoutExtension(filePath).EndsWith("_" & s_ClipLNG, StringComparison.OrdinalIgnoreCase) Then
                Return filePath
            End If
        Next
        If (0 = files.Length) Then
            Return Nothing
        End If
        Return files(0)
    End Function

End Module
