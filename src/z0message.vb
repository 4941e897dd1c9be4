''' <summary>
''' The program's messages, kept as INI text in z0message.ini beside the exe.
''' </summary>
Public Class z0message

    ''' <summary>
    ''' The text of vPstrKey in vPstrSection. vPblnFlag is taken from the caller; the text is the
    ''' same either way.
    ''' </summary>
    Public Function getMessage(ByVal vPstrSection As String, ByVal vPstrKey As String, ByVal vPblnFlag As Boolean) As String

        Return getValue(IO.File.ReadAllLines(getPath("z0message.ini")), vPstrSection, vPstrKey)
    End Function

End Class
