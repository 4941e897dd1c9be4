''' <summary>
''' The rows of one query and the current position in them, filled and read by z0database.
''' </summary>
Public Class z0dbResultset

    Friend MobjTable As DataTable
    Friend MlngPosition As Integer

End Class
