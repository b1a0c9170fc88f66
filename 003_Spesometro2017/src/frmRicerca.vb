' A lookup dialog that fills a Janus grid from one of three tables, lets the user narrow the rows
' by typing, and hands back the first cell of the chosen row through the module-level
' RisultatoRicerca. The caller passes a table key to CortruisciRicerca, which rebuilds the grid's
' columns and reads rows from an ADODB recordset on the shared Base connection. Every case also
' fills a hidden "fulltext" column that joins the row's values, so the single Contains filter in
' the text handler matches any visible field. Load clears the result, double-click or OK writes
' the selected row's first cell, and Cancel blanks it.
Imports Janus.Windows.GridEX
Imports ADODB


Public Class frmRicerca
	''' <summary>
	''' Holds the key last passed to CortruisciRicerca; the shown code reads it only to pick the
	''' Select Case branch.
	''' </summary>
	Private TabellaRicerca As String

	''' <summary>
	''' Each keystroke replaces the whole root filter with one Contains condition on "fulltext", so
	''' it relies on every CortruisciRicerca branch having added that column.
	''' </summary>
	Private Sub txtFiltroContatti_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFiltro.TextChanged
		Dim c As GridEXFilterCondition
		Dim Colonna As GridEXColumn
		Dim Operatore As ConditionOperator

		'Setto la colonna della tabella da filtrare (toglie dalla Join)
		Colonna = rptcListaCerca.RootTable.Columns("fulltext")

		'Setto il tipo di Operatore da Applicare al filtro
		Operatore = ConditionOperator.Contains

		c = New GridEXFilterCondition(Colonna, Operatore, txtFiltro.Text)
		rptcListaCerca.RootTable.FilterCondition = c
	End Sub

	''' <summary>
	''' Clears and rebuilds columns and rows on each call, so it can be called again for a different
	''' table. A key matching no case leaves the grid and the title unchanged. cParametro is used
	''' only by "Modelli".
	''' </summary>
	Public Sub CortruisciRicerca(ByVal cTabellaRicerca As String, Optional ByVal cParametro As String = "")
		Dim rs As New ADODB.Recordset
		Dim OneRow As GridEXRow
		Dim lCiclo As Integer

		TabellaRicerca = cTabellaRicerca
		Select Case TabellaRicerca
			Case "_CODICEATTIVITA"
				Me.Text = "Codici Attività"

				Me.rptcListaCerca.BoundMode = BoundMode.Bound
				rptcListaCerca.RootTable.Columns.Clear()

				rptcListaCerca.RootTable.HeaderLines = 1
				'Colonna visibile
				rptcListaCerca.RootTable.Columns.Add("Codice")
				rptcListaCerca.RootTable.Columns(0).Width = 30
				rptcListaCerca.RootTable.Columns.Add("Descrizione")
				rptcListaCerca.RootTable.Columns(1).Width = 100

				rptcListaCerca.RootTable.Columns.Add("fulltext")
				rptcListaCerca.RootTable.Columns("fulltext").Visible = False

				rptcListaCerca.ClearItems()
				' Cursor type 1 and lock type 1 are the ADODB keyset cursor and read-only lock;
				' the rows are only read into the grid.
				rs.Open("SELECT * FROM [_CODICEATTIVITA] ORDER BY CODICE", Base, 1, 1)
				Do While Not rs.EOF
					OneRow = rptcListaCerca.AddItem

					OneRow.BeginEdit()
					If Not IsDBNull(rs.Fields("CODICE").Value) Then
						OneRow.Cells(0).Value = CStr(rs.Fields("CODICE").Value)
					Else
						' A null code is shown as "0", so the row can still be selected and would
						' return "0".
						OneRow.Cells(0).Value = "0"
					End If
					If Not IsDBNull(rs.Fields("DESCRIZIONE").Value) Then
						OneRow.Cells(1).Value = rs.Fields("DESCRIZIONE").Value
					Else
						OneRow.Cells(1).Value = ""
					End If
					' The search text joins the code and description with a space, e.g. code "A1"
					' and description "Test" give "A1 Test".
					OneRow.Cells(2).Value = OneRow.Cells(0).Value & " " & OneRow.Cells(1).Value

					rs.MoveNext()
					OneRow.EndEdit()
				Loop
				rs.Close()
			Case "Modelli"
				' Only "BL" and "SE" set a title; any other parameter keeps the current caption.
				If cParametro = "BL" Then Me.Text = "Modelli BL esistenti per l'azienda"
				If cParametro = "SE" Then Me.Text = "Modelli SE esistenti per l'azienda"

				Me.rptcListaCerca.BoundMode = BoundMode.Bound
				rptcListaCerca.RootTable.Columns.Clear()

				rptcListaCerca.RootTable.HeaderLines = 1
				'Colonna visibile
				rptcListaCerca.RootTable.Columns.Add("ID")
				rptcListaCerca.RootTable.Columns("ID").Visible = False

				rptcListaCerca.RootTable.Columns.Add("Anno")
				rptcListaCerca.RootTable.Columns.Add("Periodicità")
				rptcListaCerca.RootTable.Columns.Add("Periodo")
				rptcListaCerca.RootTable.Columns.Add("fulltext")
				rptcListaCerca.RootTable.Columns("fulltext").Visible = False

				rptcListaCerca.ClearItems()
				Cursor.Current = Cursors.WaitCursor
				' Single quotes are doubled so values containing an apostrophe stay inside the SQL
				' literal. There is no ORDER BY, so rows appear in the order the database returns
				' them.
				rs.Open("SELECT * FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "' AND TIPO_DATI='" & Replace(cParametro, "'", "''") & "'", Base, 1, 1)
				Do While Not rs.EOF
					OneRow = rptcListaCerca.AddItem

					OneRow.BeginEdit()
					If Not IsDBNull(rs.Fields("ID").Value) Then
						OneRow.Cells(0).Value = CStr(rs.Fields("ID").Value)
					Else
						OneRow.Cells(0).Value = "0"
					End If
					If Not IsDBNull(rs.Fields("ANNO").Value) Then
						OneRow.Cells(1).Value = rs.Fields("ANNO").Value
					Else
						' A null year is shown as "2017".
						OneRow.Cells(1).Value = "2017"
					End If
					If Not IsDBNull(rs.Fields("MESE").Value) Then
						' A MESE starting with "T" means quarterly, and only its second character
						' is kept as the period, so "T3" gives Trimestrale 3. Any other value is
						' shown whole as a monthly period, e.g. "12" gives Mensile 12.
						If Mid(CStr(rs.Fields("MESE").Value), 1, 1) <> "T" Then
							OneRow.Cells(2).Value = "Mensile"
							OneRow.Cells(3).Value = rs.Fields("MESE").Value
						Else
							OneRow.Cells(2).Value = "Trimestrale"
							OneRow.Cells(3).Value = Mid(CStr(rs.Fields("MESE").Value), 2, 1)
						End If
					Else
						OneRow.Cells(2).Value = "Mensile"
						OneRow.Cells(3).Value = "1"
					End If
					' For example, year 2017 with MESE "T3" gives the search text "2017
					' Trimestrale 3".
					OneRow.Cells(4).Value = OneRow.Cells(1).Value & " " & OneRow.Cells(2).Value & " " & OneRow.Cells(3).Value
					OneRow.EndEdit()

					rs.MoveNext()
				Loop
				rs.Close()
				rs = Nothing
				' Makes the first row current so OK can act without a click; an empty result
				' leaves no row current.
				If rptcListaCerca.RowCount > 0 Then
					rptcListaCerca.Row = 0
				End If
				Cursor.Current = Cursors.Default
				Me.Enabled = True
			Case "_ANA_CLI_FOR"
				Me.Text = "Anagrafiche"

				Me.rptcListaCerca.BoundMode = BoundMode.Bound
				rptcListaCerca.RootTable.Columns.Clear()

				rptcListaCerca.RootTable.HeaderLines = 1
				'Colonna visibile
				rptcListaCerca.RootTable.Columns.Add("ID")
				rptcListaCerca.RootTable.Columns(0).Visible = False

				rptcListaCerca.RootTable.Columns.Add("Cognome")
				rptcListaCerca.RootTable.Columns(1).Width = 100
				rptcListaCerca.RootTable.Columns.Add("Nome")
				rptcListaCerca.RootTable.Columns(2).Width = 100
				rptcListaCerca.RootTable.Columns.Add("Data nasc.")
				rptcListaCerca.RootTable.Columns(3).Width = 100
				rptcListaCerca.RootTable.Columns.Add("Comune nasc.")
				rptcListaCerca.RootTable.Columns(4).Width = 100
				rptcListaCerca.RootTable.Columns.Add("Pr. nasc.")
				rptcListaCerca.RootTable.Columns(5).Width = 100
				rptcListaCerca.RootTable.Columns.Add("Stato domic.")
				rptcListaCerca.RootTable.Columns(6).Width = 100
				rptcListaCerca.RootTable.Columns.Add("Denominazione")
				rptcListaCerca.RootTable.Columns(7).Width = 100
				rptcListaCerca.RootTable.Columns.Add("Città sede")
				rptcListaCerca.RootTable.Columns(8).Width = 100
				rptcListaCerca.RootTable.Columns.Add("Stato sede")
				rptcListaCerca.RootTable.Columns(9).Width = 100
				rptcListaCerca.RootTable.Columns.Add("Indirizzo sede")
				rptcListaCerca.RootTable.Columns(10).Width = 100
				rptcListaCerca.RootTable.Columns.Add("Codice IVA")
				rptcListaCerca.RootTable.Columns(11).Width = 100

				rptcListaCerca.RootTable.Columns.Add("fulltext")
				rptcListaCerca.RootTable.Columns("fulltext").Visible = False

				rptcListaCerca.ClearItems()
				' Rows are sorted by surname, then company name.
				rs.Open("SELECT * FROM [_ANA_CLI_FOR] ORDER BY COGNOME, DENOMINAZIONE", Base, 1, 1)
				Do While Not rs.EOF
					OneRow = rptcListaCerca.AddItem

					OneRow.BeginEdit()
					If Not IsDBNull(rs.Fields("ID").Value) Then
						OneRow.Cells(0).Value = CStr(rs.Fields("ID").Value)
					Else
						OneRow.Cells(0).Value = "0"
					End If
					If Not IsDBNull(rs.Fields("COGNOME").Value) Then
						OneRow.Cells(1).Value = rs.Fields("COGNOME").Value
					Else
						OneRow.Cells(1).Value = ""
					End If
					If Not IsDBNull(rs.Fields("NOME").Value) Then
						OneRow.Cells(2).Value = rs.Fields("NOME").Value
					Else
						OneRow.Cells(2).Value = ""
					End If
					If Not IsDBNull(rs.Fields("DATA_NASCITA").Value) Then
						OneRow.Cells(3).Value = rs.Fields("DATA_NASCITA").Value
					Else
						OneRow.Cells(3).Value = ""
					End If
					If Not IsDBNull(rs.Fields("COMUNE_NASCITA").Value) Then
						OneRow.Cells(4).Value = rs.Fields("COMUNE_NASCITA").Value
					Else
						OneRow.Cells(4).Value = ""
					End If
					If Not IsDBNull(rs.Fields("PROVINCIA_NASCITA").Value) Then
						OneRow.Cells(5).Value = rs.Fields("PROVINCIA_NASCITA").Value
					Else
						OneRow.Cells(5).Value = ""
					End If
					If Not IsDBNull(rs.Fields("STATO_ESTERO_DOMICILIO").Value) Then
						OneRow.Cells(6).Value = rs.Fields("STATO_ESTERO_DOMICILIO").Value
					Else
						OneRow.Cells(6).Value = ""
					End If
					If Not IsDBNull(rs.Fields("DENOMINAZIONE").Value) Then
						OneRow.Cells(7).Value = rs.Fields("DENOMINAZIONE").Value
					Else
						OneRow.Cells(7).Value = ""
					End If
					If Not IsDBNull(rs.Fields("CITTA_SEDE_LEGALE").Value) Then
						OneRow.Cells(8).Value = rs.Fields("CITTA_SEDE_LEGALE").Value
					Else
						OneRow.Cells(8).Value = ""
					End If
					If Not IsDBNull(rs.Fields("STATO_ESTERO_SEDE_LEGALE").Value) Then
						OneRow.Cells(9).Value = rs.Fields("STATO_ESTERO_SEDE_LEGALE").Value
					Else
						OneRow.Cells(9).Value = ""
					End If
					If Not IsDBNull(rs.Fields("INDIRIZZO_SEDE_LEGALE").Value) Then
						OneRow.Cells(10).Value = rs.Fields("INDIRIZZO_SEDE_LEGALE").Value
					Else
						OneRow.Cells(10).Value = ""
					End If
					If Not IsDBNull(rs.Fields("CODICE_IVA").Value) Then
						OneRow.Cells(11).Value = rs.Fields("CODICE_IVA").Value
					Else
						OneRow.Cells(11).Value = ""
					End If

					OneRow.Cells(12).Value = ""
					' Joins cells 1 to 11 and skips the hidden ID. Each value is prefixed with a
					' space, so the text starts with a space and an empty field leaves a double
					' space.
					For lCiclo = 1 To 11
						OneRow.Cells(12).Value = OneRow.Cells(12).Value & " " & OneRow.Cells(lCiclo).Value
					Next lCiclo
					rs.MoveNext()
					OneRow.EndEdit()
				Loop
				rs.Close()

		End Select
	End Sub

	''' <summary>
	''' Returns cell 0, which holds the ID or the code depending on the table, as a string and
	''' closes the dialog. An empty grid keeps the dialog open.
	''' </summary>
	Private Sub rptcLista_RowDoubleClick(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.RowActionEventArgs) Handles rptcListaCerca.RowDoubleClick
		With rptcListaCerca
			If .RowCount = 0 Then Exit Sub
			RisultatoRicerca = CStr(e.Row.Cells(0).Value)
			Me.Close()
			Me.Dispose()
		End With
	End Sub

	''' <summary>
	''' Both results are cleared on load, so closing the window any other way leaves an empty result
	''' for the caller.
	''' </summary>
	Private Sub frmRicerca_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		basModulo.RisultatoRicerca = ""
		basModulo.RisultatoRicerca1 = ""
	End Sub

	Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		With rptcListaCerca
			If .RowCount = 0 Then Exit Sub
			' If there is no selected item, SelectedItems(0) raises an error. ErrHand then exits
			' and leaves the dialog open with the result unchanged.
			On Error GoTo ErrHand
			Dim OneRow As GridEXRow
			OneRow = .SelectedItems(0).GetRow
			If OneRow Is Nothing Then Exit Sub
			' Jumps over the error label so the normal path reaches the assignment.
			GoTo Prossim
ErrHand:
			Exit Sub
Prossim:
			basModulo.RisultatoRicerca = CStr(OneRow.Cells(0).Value)
			Me.Close()
			Me.Dispose()
		End With
	End Sub

	Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		' Blanks the result so the caller can tell a cancel from a choice.
		RisultatoRicerca = ""
		Me.Close()
		Me.Dispose()
	End Sub

	Private Sub cmdNuovo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		RisultatoRicerca = ""
		Me.Close()
		Me.Dispose()
	End Sub
End Class
