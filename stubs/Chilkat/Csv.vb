' Stand-in for Chilkat's Csv class (commercial component, not available): the file is parsed by
' Microsoft.VisualBasic.FileIO.TextFieldParser and its cells are served by row and column.
Imports Microsoft.VisualBasic.FileIO

Public Class Csv
    Public HasColumnNames As Boolean
    Public Delimiter As String = ","
    Public LastErrorText As String = ""
    Private righe As New List(Of String())
    Private intest As String()

    Public Function LoadFile(ByVal path As String) As Boolean
        righe.Clear() : intest = Nothing
        Try
            Using p As New TextFieldParser(path, Text.Encoding.Default)
                p.SetDelimiters(Delimiter)
                While Not p.EndOfData
                    Dim r = p.ReadFields()
                    If HasColumnNames AndAlso intest Is Nothing Then intest = r Else righe.Add(r)
                End While
            End Using
            Return True
        Catch ex As Exception
            LastErrorText = ex.Message
            Return False
        End Try
    End Function

    ' Data rows, without the title line when HasColumnNames is set.
    Public ReadOnly Property NumRows As Integer
        Get
            Return righe.Count
        End Get
    End Property

    ' Fields of the title line, or of the first row when there is none.
    Public ReadOnly Property NumColumns As Integer
        Get
            Dim r = If(intest, If(righe.Count > 0, righe(0), Nothing))
            Return If(r Is Nothing, 0, r.Length)
        End Get
    End Property

    Public Function GetCell(ByVal row As Integer, ByVal col As Integer) As String
        If row < 0 OrElse row >= righe.Count OrElse col < 0 OrElse col >= righe(row).Length Then Return ""
        Return righe(row)(col)
    End Function
End Class
