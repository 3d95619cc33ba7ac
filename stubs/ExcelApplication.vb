' Stand-in for Excel, a host program that is not to be had here (there is no COM under Mono):
' CreateObject("Excel.Application") makes this class by its ProgId. It has only the members that
' btnExport_Click calls. Setting Visible to True shows the active sheet the plainest way: one line a
' row on standard output, from row 1 to the last row written, cells separated by tabs.
<Runtime.InteropServices.ProgId("Excel.Application")>
Public Class ExcelApplication
    Public ReadOnly Property Workbooks As New ExcelWorkbooks

    ' As in Excel, the application's cells are those of the active sheet.
    Public WriteOnly Property Cells(row As Integer, column As Integer) As Object
        Set(value As Object)
            Workbooks.Active.Worksheets(1).Cells(row, column) = value
        End Set
    End Property

    Public WriteOnly Property Visible As Boolean
        Set(value As Boolean)
            If value Then Workbooks.Active.Worksheets(1).Show()
        End Set
    End Property
End Class

Public Class ExcelWorkbooks
    Friend Active As ExcelWorkbook

    Public Function Add() As ExcelWorkbook
        Active = New ExcelWorkbook
        Return Active
    End Function
End Class

Public Class ExcelWorkbook
    Private ReadOnly sheets As New List(Of ExcelWorksheet) From {New ExcelWorksheet}

    Public Function Worksheets(index As Integer) As ExcelWorksheet
        Return sheets(index - 1)
    End Function
End Class

Public Class ExcelWorksheet
    Private ReadOnly rows As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Object))

    Friend WriteOnly Property Cells(row As Integer, column As Integer) As Object
        Set(value As Object)
            If Not rows.ContainsKey(row) Then rows(row) = New SortedDictionary(Of Integer, Object)
            rows(row)(column) = value
        End Set
    End Property

    Friend Sub Show()
        For row = 1 To If(rows.Count = 0, 0, rows.Keys.Last())
            Dim line As New List(Of String)
            If rows.ContainsKey(row) Then
                For column = 1 To rows(row).Keys.Last()
                    Dim value As Object = Nothing
                    rows(row).TryGetValue(column, value)
                    line.Add(Convert.ToString(value))
                Next
            End If
            Console.WriteLine(String.Join(vbTab, line))
        Next
        Console.Out.Flush()
    End Sub
End Class
