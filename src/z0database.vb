''' <summary>
''' The database connection (ODBC; the connection string is [database] connect in z0database.ini beside
''' the exe) and the queries kept beside the exe as PID.FUNCTION.sql.
''' </summary>
Public Class z0database

    Private MobjConnection As OdbcConnection
    Private MstrLastError As String

    Public Function connect() As Boolean

        On Error GoTo lblError

        MobjConnection = New OdbcConnection(getValue(IO.File.ReadAllLines(getPath("z0database.ini")), "database", "connect"))
        MobjConnection.Open()

        connect = True
        Exit Function
lblError:
        MstrLastError = Err.Description
    End Function

    Public Function disconnect() As Boolean

        On Error GoTo lblError

        If Not MobjConnection Is Nothing Then
            MobjConnection.Close()
        End If

        disconnect = True
        Exit Function
lblError:
        MstrLastError = Err.Description
    End Function

    ''' <summary>The text of the last error.</summary>
    Public Function getLastError() As String

        Return MstrLastError
    End Function

    ''' <summary>
    ''' Runs the query kept for vPstrPid and vPstrFunction with the values of vPstrParams (see
    ''' z0string.addParam) bound in order to its ? parameters, and fills rPclsRs with the rows.
    ''' </summary>
    Public Function openResultsetFile(ByRef rPclsRs As z0dbResultset, ByVal vPstrPid As String, ByVal vPstrFunction As String, ByVal vPstrParams As String) As Boolean

        Dim objCommand As OdbcCommand
        Dim objAdapter As OdbcDataAdapter
        Dim strValues() As String

        On Error GoTo lblError

        objCommand = New OdbcCommand(IO.File.ReadAllText(getPath(vPstrPid & "." & vPstrFunction & ".sql")), MobjConnection)
        strValues = Split(vPstrParams, z0string.PARAM_SEPARATOR)
        For lngIndex As Integer = 1 To UBound(strValues)
            objCommand.Parameters.AddWithValue("p" & lngIndex, strValues(lngIndex))
        Next

        rPclsRs.MobjTable = New DataTable
        rPclsRs.MlngPosition = 0
        objAdapter = New OdbcDataAdapter(objCommand)
        objAdapter.Fill(rPclsRs.MobjTable)

        openResultsetFile = True
        Exit Function
lblError:
        MstrLastError = Err.Description
    End Function

    Public Function isEOF(ByRef rPclsRs As z0dbResultset) As Boolean

        Return rPclsRs.MlngPosition >= rPclsRs.MobjTable.Rows.Count
    End Function

    ''' <summary>The column's value in the current row as text; "" for NULL.</summary>
    Public Function getStringValue(ByRef rPclsRs As z0dbResultset, ByVal vPstrColumn As String) As String

        Dim objValue As Object = rPclsRs.MobjTable.Rows(rPclsRs.MlngPosition)(vPstrColumn)

        If IsDBNull(objValue) Then
            Return ""
        End If

        Return CStr(objValue)
    End Function

    ''' <summary>The column's value in the current row as a number; 0 for NULL.</summary>
    Public Function getLongValue(ByRef rPclsRs As z0dbResultset, ByVal vPstrColumn As String) As Long

        Dim objValue As Object = rPclsRs.MobjTable.Rows(rPclsRs.MlngPosition)(vPstrColumn)

        If IsDBNull(objValue) Then
            Return 0
        End If

        Return CLng(objValue)
    End Function

    Public Sub moveNext(ByRef rPclsRs As z0dbResultset)

        rPclsRs.MlngPosition = rPclsRs.MlngPosition + 1
    End Sub

End Class
