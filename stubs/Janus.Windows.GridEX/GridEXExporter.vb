' Stand-in for the commercial Janus GridEXExporter: writes a GridEX's visible columns (captions first) and its
' rows to a stream as an Excel XML Spreadsheet 2003 worksheet named SheetName.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Xml

Namespace Export
    Public Class GridEXExporter
        Inherits Component
        Private Const Ss = "urn:schemas-microsoft-com:office:spreadsheet"
        Public Property GridEX As GridEX
        Public Property SheetName As String = "Sheet1"

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub Export(stream As Stream)
            Dim cols = GridEX.VisibleColumns()
            Using w = XmlWriter.Create(stream, New XmlWriterSettings With {.Indent = True})
                w.WriteStartDocument()
                w.WriteProcessingInstruction("mso-application", "progid=""Excel.Sheet""")
                w.WriteStartElement("Workbook", Ss)
                w.WriteAttributeString("xmlns", "ss", Nothing, Ss)
                w.WriteStartElement("Worksheet", Ss)
                w.WriteAttributeString("Name", Ss, SheetName)
                w.WriteStartElement("Table", Ss)
                w.WriteStartElement("Row", Ss)
                For Each c In cols
                    Cell(w, "String", c.Caption)
                Next
                w.WriteEndElement()
                For Each r In GridEX.Items
                    w.WriteStartElement("Row", Ss)
                    For Each c In cols
                        Dim cl As New GridEXCell(r, c)
                        Dim v = cl.Value
                        Dim num = TypeOf v Is IConvertible AndAlso Not TypeOf v Is Boolean AndAlso
                                  Type.GetTypeCode(v.GetType()) >= TypeCode.SByte AndAlso Type.GetTypeCode(v.GetType()) <= TypeCode.Decimal
                        If num Then Cell(w, "Number", Convert.ToString(v, CultureInfo.InvariantCulture)) Else Cell(w, "String", cl.Text)
                    Next
                    w.WriteEndElement()
                Next
                w.WriteEndDocument()
            End Using
        End Sub

        Private Shared Sub Cell(w As XmlWriter, type As String, text As String)
            w.WriteStartElement("Cell", Ss)
            w.WriteStartElement("Data", Ss)
            w.WriteAttributeString("Type", Ss, type)
            w.WriteString(text)
            w.WriteEndElement()
            w.WriteEndElement()
        End Sub
    End Class
End Namespace
