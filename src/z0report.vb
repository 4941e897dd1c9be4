''' <summary>
''' Report output through Excel. The report definition is PID.rpt beside the exe (INI text). What the
''' sheets get is recorded in call order from openDat to closeDat; doPrint and doPreview then make the
''' workbook in Excel, late bound, and print or preview it.
''' </summary>
Public Class z0report

    ''' <summary>Reads the report definition of vPstrPid. Shows a message when it fails.</summary>
    Public Function initReport(ByRef rPudtRpt As z0repInfo, ByVal vPstrPid As String) As Boolean

        On Error GoTo lblError

        rPudtRpt.MstrDefine = IO.File.ReadAllLines(getPath(vPstrPid & ".rpt"))

        initReport = True
        Exit Function
lblError:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, vPstrPid & "(initReport)")
    End Function

    Public Function getDefString(ByRef rPudtRpt As z0repInfo, ByVal vPstrSection As String, ByVal vPstrKey As String, ByRef rPstrValue As String) As Boolean

        rPstrValue = getValue(rPudtRpt.MstrDefine, vPstrSection, vPstrKey)

        Return Not rPstrValue Is Nothing
    End Function

    ''' <summary>A range of the definition, written as row,column,row,column.</summary>
    Public Function getDefRange(ByRef rPudtRpt As z0repInfo, ByVal vPstrSection As String, ByVal vPstrKey As String, ByRef rPlngStartRow As Integer, ByRef rPlngStartCol As Integer, ByRef rPlngEndRow As Integer, ByRef rPlngEndCol As Integer) As Boolean

        Dim strValue As String = Nothing
        Dim strItems() As String

        On Error GoTo lblError

        If Not getDefString(rPudtRpt, vPstrSection, vPstrKey, strValue) Then
            Exit Function
        End If

        strItems = Split(strValue, ",")
        rPlngStartRow = CInt(strItems(0))
        rPlngStartCol = CInt(strItems(1))
        rPlngEndRow = CInt(strItems(2))
        rPlngEndCol = CInt(strItems(3))

        getDefRange = True
lblError:
    End Function

    Public Function openDat(ByRef rPudtRpt As z0repInfo) As Boolean

        rPudtRpt.MobjCommands = New List(Of Object())

        Return True
    End Function

    ''' <summary>Starts a new sheet, named vPstrPage until putCmdPageName names it.</summary>
    Public Function putCmdNewPage(ByRef rPudtRpt As z0repInfo, ByVal vPstrPage As String) As Boolean

        Return lputCmd(rPudtRpt, "NewPage", vPstrPage)
    End Function

    ''' <summary>Sets the cell where the next data lines start.</summary>
    Public Function putCmdImport(ByRef rPudtRpt As z0repInfo, ByVal vPlngRow As Integer, ByVal vPlngCol As Integer) As Boolean

        Return lputCmd(rPudtRpt, "Import", vPlngRow, vPlngCol)
    End Function

    Public Function putCmdSetValue(ByRef rPudtRpt As z0repInfo, ByVal vPlngRow As Integer, ByVal vPlngCol As Integer, ByVal vPobjValue As Object) As Boolean

        Return lputCmd(rPudtRpt, "Value", vPlngRow, vPlngCol, vPobjValue)
    End Function

    Public Function putCmdPageName(ByRef rPudtRpt As z0repInfo, ByVal vPstrName As String) As Boolean

        Return lputCmd(rPudtRpt, "PageName", vPstrName)
    End Function

    Public Function putCmdSetFormula(ByRef rPudtRpt As z0repInfo, ByVal vPlngRow As Integer, ByVal vPlngCol As Integer, ByVal vPstrFormula As String) As Boolean

        Return lputCmd(rPudtRpt, "Formula", vPlngRow, vPlngCol, vPstrFormula)
    End Function

    ''' <summary>Fits the columns of the sheet to its cells as finally filled.</summary>
    Public Function putCmdCellsFit(ByRef rPudtRpt As z0repInfo) As Boolean

        Return lputCmd(rPudtRpt, "CellsFit")
    End Function

    ''' <summary>
    ''' Writes one CSV line a row from the import cell down: field i goes to the import column + i, an
    ''' empty field leaves its cell as it is, and a line that is Nothing is an empty row.
    ''' </summary>
    Public Function putDatLineArray(ByRef rPudtRpt As z0repInfo, ByVal vPstrLines() As String) As Boolean

        Return lputCmd(rPudtRpt, "Lines", vPstrLines)
    End Function

    Public Function closeDat(ByRef rPudtRpt As z0repInfo) As Boolean

        On Error GoTo lblError

        rPudtRpt.MobjDat = rPudtRpt.MobjCommands.ToArray()
        rPudtRpt.MobjCommands = Nothing

        closeDat = True
lblError:
    End Function

    Public Function doPrint(ByRef rPudtRpt As z0repInfo) As Boolean

        On Error GoTo lblError

        Call lmakeBook(rPudtRpt)
        rPudtRpt.MobjBook.PrintOut()

        doPrint = True
lblError:
    End Function

    Public Function doPreview(ByRef rPudtRpt As z0repInfo) As Boolean

        On Error GoTo lblError

        Call lmakeBook(rPudtRpt)
        rPudtRpt.MobjBook.PrintPreview()

        doPreview = True
lblError:
    End Function

    ''' <summary>Closes the workbook and Excel, and drops what the report recorded.</summary>
    Public Function termReport(ByRef rPudtRpt As z0repInfo) As Boolean

        On Error GoTo lblError

        If Not rPudtRpt.MobjBook Is Nothing Then
            rPudtRpt.MobjBook.Close(False)
        End If
        If Not rPudtRpt.MobjExcel Is Nothing Then
            rPudtRpt.MobjExcel.Quit()
        End If
        rPudtRpt.MobjBook = Nothing
        rPudtRpt.MobjExcel = Nothing
        rPudtRpt.MobjCommands = Nothing
        rPudtRpt.MobjDat = Nothing

        termReport = True
lblError:
    End Function

    Private Function lputCmd(ByRef rPudtRpt As z0repInfo, ByVal ParamArray vPobjCommand() As Object) As Boolean

        On Error GoTo lblError

        rPudtRpt.MobjCommands.Add(vPobjCommand)

        lputCmd = True
lblError:
    End Function

    ''' <summary>Makes the workbook in Excel from what was recorded up to closeDat.</summary>
    Private Sub lmakeBook(ByRef rPudtRpt As z0repInfo)

        Dim objSheet As Object = Nothing
        Dim objFit As New List(Of Object)
        Dim lngRow As Integer
        Dim lngCol As Integer
        Dim strFields() As String

        rPudtRpt.MobjExcel = CreateObject("Excel.Application")
        rPudtRpt.MobjBook = rPudtRpt.MobjExcel.Workbooks.Add()

        For Each objCmd As Object() In rPudtRpt.MobjDat
            Select Case objCmd(0)
                Case "NewPage"
                    objSheet = rPudtRpt.MobjBook.Worksheets.Add()
                    objSheet.Name = objCmd(1)
                Case "PageName"
                    objSheet.Name = objCmd(1)
                Case "Import"
                    lngRow = objCmd(1)
                    lngCol = objCmd(2)
                Case "Value"
                    objSheet.Cells(objCmd(1), objCmd(2)).Value = objCmd(3)
                Case "Formula"
                    objSheet.Cells(objCmd(1), objCmd(2)).Formula = objCmd(3)
                Case "CellsFit"
                    objFit.Add(objSheet)
                Case "Lines"
                    For Each strLine As String In objCmd(1)
                        If Not strLine Is Nothing Then
                            Using objParser As New FileIO.TextFieldParser(New IO.StringReader(strLine))
                                objParser.SetDelimiters(",")
                                strFields = objParser.ReadFields()
                            End Using
                            For lngIndex As Integer = 0 To UBound(strFields)
                                If strFields(lngIndex) <> "" Then
                                    objSheet.Cells(lngRow, lngCol + lngIndex).Value = strFields(lngIndex)
                                End If
                            Next
                        End If
                        lngRow = lngRow + 1
                    Next
            End Select
        Next

        For Each objSheet In objFit
            objSheet.Columns.AutoFit()
        Next
    End Sub

End Class
