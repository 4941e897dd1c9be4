''' <summary>
''' One report's state: its definition, what its sheets get (recorded by z0report from openDat to
''' closeDat), and the Excel that makes them.
''' </summary>
Public Class z0repInfo

    Friend MstrDefine() As String
    Friend MobjCommands As List(Of Object())
    Friend MobjDat As Object()()
    Friend MobjExcel As Object
    Friend MobjBook As Object

End Class
