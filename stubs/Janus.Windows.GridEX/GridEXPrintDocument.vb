' Stand-in for the commercial Janus GridEXPrintDocument: prints a GridEX's visible columns and rows, with a
' centred page header and footer, over as many pages as needed.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Linq

Public Class GridEXPrintDocument
    Inherits PrintDocument
    Public Property GridEX As GridEX
    Public Property PageHeaderCenter As String = ""
    Public Property PageFooterCenter As String = ""
    ' FitPageWidth stretches the columns to the page width; wider grids are always shrunk to fit.
    Public Property FitColumns As FitColumnsMode
    ' Accepted for the designers; they change nothing here.
    Public Property CardColumnsPerPage As Integer
    Public Property ExpandFarColumn As Boolean
    Public Property PrintCellBackground As Boolean
    Private _next As Integer

    Protected Overrides Sub OnBeginPrint(e As PrintEventArgs)
        MyBase.OnBeginPrint(e)
        _next = 0
    End Sub

    Protected Overrides Sub OnPrintPage(e As PrintPageEventArgs)
        MyBase.OnPrintPage(e)
        ' The page actually drawn, less the margins: Mono gives a landscape document landscape MarginBounds on a portrait page.
        Dim p = e.PageBounds, n = e.PageSettings.Margins
        Dim g = e.Graphics, m As New Rectangle(p.Left + n.Left, p.Top + n.Top, p.Width - n.Left - n.Right, p.Height - n.Top - n.Bottom), f = GridEX.Font
        Dim h = f.GetHeight(g) + 4
        Dim cols = GridEX.VisibleColumns(), rows = GridEX.Items
        Dim total = Math.Max(1, cols.Sum(Function(c) c.Width))
        Dim k = If(total > m.Width OrElse FitColumns = FitColumnsMode.FitPageWidth, CSng(m.Width / total), 1.0F)
        Using mid As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
              cell As New StringFormat(StringFormatFlags.NoWrap) With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
            g.DrawString(PageHeaderCenter, f, Brushes.Black, New RectangleF(m.Left, m.Top, m.Width, h), mid)
            g.DrawString(PageFooterCenter, f, Brushes.Black, New RectangleF(m.Left, m.Bottom - h, m.Width, h), mid)
            Dim y = m.Top + h * 1.5F, hh = h * Math.Max(1, GridEX.RootTable.HeaderLines)
            Dim x = CSng(m.Left)
            For Each c In cols
                Dim r As New RectangleF(x, y, c.Width * k, hh)
                g.FillRectangle(Brushes.Gainsboro, r)
                g.DrawRectangle(Pens.Gray, r.X, r.Y, r.Width, r.Height)
                g.DrawString(c.Caption, f, Brushes.Black, r, mid)
                x += r.Width
            Next
            y += hh
            While _next < rows.Count AndAlso y + h <= m.Bottom - h * 1.5F
                x = m.Left
                For Each c In cols
                    Dim r As New RectangleF(x, y, c.Width * k, h)
                    g.DrawRectangle(Pens.Gray, r.X, r.Y, r.Width, r.Height)
                    cell.Alignment = CType(c.TextAlignment, StringAlignment)
                    g.DrawString(New GridEXCell(rows(_next), c).Text, f, Brushes.Black, r, cell)
                    x += r.Width
                Next
                y += h
                _next += 1
            End While
        End Using
        e.HasMorePages = _next < rows.Count
    End Sub
End Class
