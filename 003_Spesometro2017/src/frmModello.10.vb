' Form helpers for writing log lines, choosing the next period to create and converting numbers.
' SettaPeriodoDaCreare reads the latest saved header row for the current company and data type,
' then sets the period options to the period after it. If no row exists, it picks the previous
' month and, for BL data, the previous quarter. Both converters turn non-numeric input into zero.
Imports System.IO
Imports ADODB

Partial Public Class frmModello
    Inherits System.Windows.Forms.Form

    Private Sub CreaLog(ByVal Testo As String)
        ' Each call opens, appends one line to and closes a desktop text file, so nothing stays
        ' open between calls.
        Dim DesktopPath As String: DesktopPath = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        Dim oFsLog As StreamWriter: oFsLog = System.IO.File.AppendText(DesktopPath & "\Logspesometro2017.txt")
        ' The flag is set before the write, so it is true even if WriteLine fails.
        ControlloFormaleScrittoLog = True
        oFsLog.WriteLine(Testo)
        oFsLog.Flush()
        oFsLog.Close()
    End Sub
    Private Sub SettaPeriodoDaCreare()
        Dim RsPeriodi As New Recordset
        ' Single quotes are doubled so the company code and data type stay inside their SQL string
        ' literals.
        RsPeriodi.Open("SELECT TOP 1 * FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "' AND TIPO_DATI='" & Replace(TipoDati_A_D_BL_SE, "'", "''") & "' ORDER BY ANNO DESC, MESE DESC", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Not RsPeriodi.EOF Then
            If TipoDati_A_D_BL_SE = "BL" Then
                If Not IsDBNull(RsPeriodi.Fields("MESE").Value) Then
                    ' Quarterly periods are stored as "T1" to "T4" and each moves to the next
                    ' quarter and its first month; T4 wraps to quarter 1, month 01.
                    If Mid(RsPeriodi.Fields("MESE").Value, 1, 1) = "T" Then
                        optPeriodo1.Checked = False
                        optPeriodo2.Checked = True
                        Select Case RsPeriodi.Fields("MESE").Value
                            Case "T1"
                                udTrimestre.Text = "2"
                                udMese.Text = "04"
                            Case "T2"
                                udTrimestre.Text = "3"
                                udMese.Text = "07"
                            Case "T3"
                                udTrimestre.Text = "4"
                                udMese.Text = "10"
                            Case "T4"
                                udTrimestre.Text = "1"
                                udMese.Text = "01"
                        End Select
                    Else
                        optPeriodo2.Checked = False
                        optPeriodo1.Checked = True
                        ' The month advances with wrap-around: 05 gives 06 and 12 gives 01.
                        udMese.Text = Format((CInt(RsPeriodi.Fields("MESE").Value) Mod 12) + 1, "00")
                        udTrimestre.Text = "04"
                    End If
                End If
            Else
                optPeriodo2.Checked = False
                optPeriodo1.Checked = True
                If IsNumeric(RsPeriodi.Fields("MESE").Value) Then
                    udMese.Text = Format((CInt(RsPeriodi.Fields("MESE").Value) Mod 12) + 1, "00")
                    udTrimestre.Text = "04"
                End If
            End If
        Else
            ' With no saved period, the default is last month: in January this gives 12.
            udMese.Text = Format(Month(DateAdd(DateInterval.Month, -1, Now)), "00")
            If TipoDati_A_D_BL_SE = "BL" Then
                ' The previous quarter is chosen: May gives 1 and February gives 4.
                Select Case Month(Now)
                    Case 1, 2, 3 : udTrimestre.Text = "4"
                    Case 4, 5, 6 : udTrimestre.Text = "1"
                    Case 7, 8, 9 : udTrimestre.Text = "2"
                    Case 10, 11, 12 : udTrimestre.Text = "3"
                End Select
            End If
            stbPanelLeft.Text = "Nuovo Modello"
        End If
        RsPeriodi.Close()
    End Sub
    Private Function ClngDaStr(ByVal Numero As Object) As Long
        ' Non-numeric values such as Nothing or "" become 0.
        If Not IsNumeric(Numero) Then Numero = 0
        ClngDaStr = CLng(Numero)
    End Function
    Private Function CintDaStr(ByVal Numero As Object) As Integer
        If Not IsNumeric(Numero) Then Numero = 0
        CintDaStr = CLng(Numero)
    End Function
    Private Sub tabModello_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tabModello.MouseClick
        AbilitaControlli()
    End Sub
End Class
