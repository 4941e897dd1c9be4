' Stand-in for Microsoft Excel, which is not on this machine. z0report drives Excel late bound through
' CreateObject("Excel.Application"); this dll, beside NSPR5110.exe, answers that call with the members
' z0report calls and nothing more. It keeps the cells that are set. PrintOut stands in for the printer:
' each sheet is written as text, a line a row and its cells split by tabs, to print/<sheet name>.txt
' under the working folder. PrintPreview shows that text in a modal window titled with the sheet name,
' closed with Enter.

<ProgId("Excel.Application")>
Public Class Application

    Public ReadOnly Property Workbooks As New Items(Of Workbook)

    Public Sub Quit()
    End Sub

End Class

''' <summary>Workbooks and Worksheets: Add makes a new item at the end.</summary>
Public Class Items(Of T As New)
    Inherits List(Of T)

    Public Overloads Function Add() As T
        Dim item As New T
        MyBase.Add(item)
        Return item
    End Function

End Class

Public Class Workbook

    Public ReadOnly Property Worksheets As New Items(Of Worksheet)

    Public Sub PrintOut()
        For Each sheet In Worksheets
            IO.Directory.CreateDirectory("print")
            IO.File.WriteAllText(IO.Path.Combine("print", sheet.Name & ".txt"), sheet.Text())
        Next
    End Sub

    Public Sub PrintPreview()
        For Each sheet In Worksheets
            Windows.Forms.MessageBox.Show(sheet.Text(), sheet.Name)
        Next
    End Sub

    Public Sub Close(ByVal saveChanges As Boolean)
        Worksheets.Clear()
    End Sub

End Class

Public Class Worksheet

    Public Property Name As String
    Friend ReadOnly CellsByPlace As New Dictionary(Of Tuple(Of Integer, Integer), Range)
    Friend ReadOnly ColumnWidths As New Dictionary(Of Integer, Integer)

    Public ReadOnly Property Cells(ByVal row As Integer, ByVal column As Integer) As Range
        Get
            Dim place = Tuple.Create(row, column)
            If Not CellsByPlace.ContainsKey(place) Then CellsByPlace(place) = New Range(Me)
            Return CellsByPlace(place)
        End Get
    End Property

    Public ReadOnly Property Columns As Range
        Get
            Return New Range(Me)
        End Get
    End Property

    ''' <summary>The sheet from row 1 and column 1 to its last cells, a line a row, cells split by tabs.</summary>
    Friend Function Text() As String
        Dim lastRow = CellsByPlace.Keys.Max(Function(place) place.Item1)
        Dim lastColumn = CellsByPlace.Keys.Max(Function(place) place.Item2)
        Dim lines As New List(Of String)
        For row = 1 To lastRow
            Dim values As New List(Of String)
            For column = 1 To lastColumn
                Dim cell As Range = Nothing
                values.Add(If(CellsByPlace.TryGetValue(Tuple.Create(row, column), cell), CStr(cell.Value), ""))
            Next
            lines.Add(String.Join(vbTab, values))
        Next
        Return String.Join(vbLf, lines) & vbLf
    End Function

End Class

Public Class Range

    Private ReadOnly sheet As Worksheet

    Friend Sub New(ByVal sheet As Worksheet)
        Me.sheet = sheet
    End Sub

    Public Property Value As Object

    ''' <summary>A formula is kept as the cell's text.</summary>
    Public Property Formula As Object
        Get
            Return Value
        End Get
        Set(ByVal formula As Object)
            Value = formula
        End Set
    End Property

    ''' <summary>Fits each column of the sheet to its longest text.</summary>
    Public Sub AutoFit()
        For Each cell In sheet.CellsByPlace
            Dim column = cell.Key.Item2
            Dim width = Len(CStr(cell.Value.Value))
            If Not sheet.ColumnWidths.ContainsKey(column) OrElse sheet.ColumnWidths(column) < width Then sheet.ColumnWidths(column) = width
        Next
    End Sub

End Class
