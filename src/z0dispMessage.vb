''' <summary>
''' Shows messages to the user.
''' </summary>
Public Class z0dispMessage

    ''' <summary>
    ''' Shows vPstrMessage in a warning message box titled vPstrTitle. vPlngNo is taken from the
    ''' caller; the box is the same either way.
    ''' </summary>
    Public Sub dispWarning(ByVal vPstrMessage As String, ByVal vPstrTitle As String, ByVal vPlngNo As Integer)

        MsgBox(vPstrMessage, MsgBoxStyle.Exclamation, vPstrTitle)
    End Sub

End Class
