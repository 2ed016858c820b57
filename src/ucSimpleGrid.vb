Imports System.Drawing

''' <summary>
''' Grid of small cells, each painted by its CellStatus (media, event, bookmark) with its text.
''' Clicking a cell raises CellSelected.
''' </summary>
Public Class ucSimpleGrid
    Inherits System.Windows.Forms.UserControl

    Public Event CellSelected(ByVal index As Integer, ByVal text As String)

    ''' <summary>
    ''' Kept the same length as celltext by Reset and SetCell; a cell's number is its index in both.
    ''' </summary>
    Private cellstatus As New List(Of mMain.CellStatus)
    Private celltext As New List(Of String)

    Public Sub New()
        DoubleBuffered = True
        BackColor = Color.DimGray
        Font = New Font("Tahoma", 7.0!, FontStyle.Regular)
    End Sub

    Public Sub Reset()
        cellstatus.Clear()
        celltext.Clear()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Grows both lists with empty cells (status 0, blank text) up to index. For example,
    ''' SetCell(5, ...) on an empty grid makes six cells, with cells 0 to 4 gray and blank. A
    ''' negative index throws from the List indexer.
    ''' </summary>
    Public Sub SetCell(ByVal index As Integer, ByVal status As mMain.CellStatus, ByVal text As String)
        While cellstatus.Count <= index
            cellstatus.Add(0)
            celltext.Add(String.Empty)
        End While
        cellstatus(index) = status
        celltext(index) = text
        Invalidate()
    End Sub

    ''' <summary>
    ''' Seven columns for the day view (up to 42 days), six for hours and two-minute slots.
    ''' </summary>
    Private Function getcellrectangle(ByVal index As Integer) As Rectangle
        ' For example, 24 hours give 6 columns and 4 rows, 30 slots give 6 columns and 5 rows, and
        ' 31 days give 7 columns and 5 rows. Math.Max keeps rows at 1 for an empty grid, so the
        ' division below never divides by zero.
        Dim columns As Integer = IIf(cellstatus.Count > 30, 7, 6)
        Dim rows As Integer = Math.Max((cellstatus.Count + columns - 1) \ columns, 1)
        Dim width As Integer = Me.Width \ columns
        Dim height As Integer = Me.Height \ rows
        ' Integer division leaves any leftover pixels blank at the right and bottom. The width-1
        ' and height-1 leave a one-pixel gap of BackColor between cells.
        Return New Rectangle((index Mod columns) * width, (index \ columns) * height, width - 1, height - 1)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim format As New StringFormat
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center
        For index As Integer = 0 To cellstatus.Count - 1
            Dim cell As Rectangle = getcellrectangle(index)
            Dim status As mMain.CellStatus = cellstatus(index)
            Dim fill As Color = IIf((status And mMain.CellStatus.ISMEDIA) <> 0, Color.SeaGreen, Color.Gray)
            Using brush As New SolidBrush(fill)
                e.Graphics.FillRectangle(brush, cell)
            End Using
            ' Events are marked by a 4x4 square in the cell's top-left corner, bookmarks by one in
            ' its top-right corner.
            If (status And mMain.CellStatus.ISEVENT) <> 0 Then e.Graphics.FillRectangle(Brushes.OrangeRed, cell.X, cell.Y, 4, 4)
            If (status And mMain.CellStatus.ISBOOKMARK) <> 0 Then e.Graphics.FillRectangle(Brushes.Yellow, cell.Right - 4, cell.Y, 4, 4)
            e.Graphics.DrawString(celltext(index), Font, Brushes.WhiteSmoke, cell, format)
        Next
    End Sub

    ''' <summary>
    ''' Reacts to any mouse button and raises the event for at most one cell. Gap pixels and the
    ''' area after the last cell raise nothing, because Rectangle.Contains excludes the right and
    ''' bottom edges.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        For index As Integer = 0 To cellstatus.Count - 1
            If getcellrectangle(index).Contains(e.Location) Then
                RaiseEvent CellSelected(index, celltext(index))
                Return
            End If
        Next
    End Sub

End Class
