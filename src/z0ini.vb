''' <summary>
''' Reads the data files shipped beside the exe: the settings, the messages and the report definitions
''' are INI text ([section] lines, then key=value lines).
''' </summary>
Friend Module z0ini

    ''' <summary>The full path of a file beside the exe.</summary>
    Friend Function getPath(ByVal vPstrName As String) As String

        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, vPstrName)
    End Function

    ''' <summary>The value of key in section of the INI lines, or Nothing when it is not there.</summary>
    Friend Function getValue(ByVal vPstrLines() As String, ByVal vPstrSection As String, ByVal vPstrKey As String) As String

        Dim strSection As String = ""
        Dim lngEqual As Integer

        For Each strLine As String In vPstrLines
            strLine = Trim(strLine)
            lngEqual = InStr(strLine, "=")
            If strLine.StartsWith("[") And strLine.EndsWith("]") Then
                strSection = Mid(strLine, 2, Len(strLine) - 2)
            ElseIf lngEqual > 0 And strSection = vPstrSection Then
                If Trim(Left(strLine, lngEqual - 1)) = vPstrKey Then
                    Return Trim(Mid(strLine, lngEqual + 1))
                End If
            End If
        Next

        Return Nothing
    End Function

End Module
