''' <summary>
''' Builds query parameter lists and CSV lines.
''' </summary>
Public Class z0string

    ''' <summary>Stands before each value of a parameter list.</summary>
    Friend Const PARAM_SEPARATOR As String = vbTab

    ''' <summary>Appends one value to a parameter list; vbNullString starts a new list.</summary>
    Public Function addParam(ByVal vPstrList As String, ByVal vPstrValue As String) As String

        Return vPstrList & PARAM_SEPARATOR & vPstrValue
    End Function

    ''' <summary>A CSV field left unquoted, or vPstrDefault when the value is NULL or empty.</summary>
    Public Function getCsvNumber(ByVal vPobjValue As Object, ByVal vPstrDefault As String) As String

        If IsDBNull(vPobjValue) OrElse Trim(CStr(vPobjValue)) = "" Then
            Return vPstrDefault
        End If

        Return Trim(CStr(vPobjValue))
    End Function

    ''' <summary>A quoted CSV field, or vPstrDefault when the value is NULL.</summary>
    Public Function getCsvString(ByVal vPobjValue As Object, ByVal vPstrDefault As String) As String

        If IsDBNull(vPobjValue) Then
            Return vPstrDefault
        End If

        Return """" & Replace(CStr(vPobjValue), """", """""") & """"
    End Function

    ''' <summary>Appends one CSV field to the line.</summary>
    Public Sub addCsv(ByRef rPstrLine As String, ByVal vPstrField As String)

        rPstrLine = rPstrLine & "," & vPstrField
    End Sub

End Class
