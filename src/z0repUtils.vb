''' <summary>
''' Helpers for report programs.
''' </summary>
Public Class z0repUtils

    ''' <summary>Splits the command line into rPstrParams, a value per space-separated word.</summary>
    Public Sub getParams(ByVal vPstrLine As String, ByRef rPstrParams() As String)

        rPstrParams = vPstrLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    End Sub

End Class
