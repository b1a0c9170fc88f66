Imports Spesometro2017.GlobalFunctions
Imports Spesometro2017.libXML2017
Imports Spesometro2017.globXML2017
Imports System.Xml.Schema

Partial Public Class frmModello
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Sets the filing type and data section on the form, then rebuilds the grid columns for that
   ''' section. cTipoModello is expected as "0", "1" or "2", and cTipoDati_A_D_BL_SE as "A", "D",
   ''' "BL" or "SE". Both are exact, case-sensitive string matches.
   ''' </summary>
   Public Sub CreaColonne(ByVal cTipoModello As String, ByVal cProtocolloTelematico As String, ByVal cProtocollo As String, ByVal cTipoDati_A_D_BL_SE As String)
      ' Both codes are kept in form fields, so they remain after this call returns.
      TipoModello = cTipoModello
      ' The section Select further down reads this field, not the parameter, so the value stored
      ' here decides which grids are rebuilt. TipoModello likewise drives the filing-type Select
      ' just below.
      TipoDati_A_D_BL_SE = cTipoDati_A_D_BL_SE
      ' Any value other than "0", "1" or "2" matches no case and writes no filing-type label.
      Select Case TipoModello
         ' An ordinary filing writes only lblTIPOINVIO_0. It neither copies the protocol strings
         ' nor disables any tab page, so both protocol labels and every page keep whatever an
         ' earlier call left in them.
         Case "0" 'INVIO ORDINARIO
            ' Only the matching label is written. Labels marked by an earlier call keep their
            ' text.
            lblTIPOINVIO_0.Text = "X"
         ' A replacement filing copies the protocols like a cancellation but skips the disabling
         ' loop, so tab pages stay as they were. After a call with "0" and then one with "1", both
         ' the ordinary and the replacement boxes show X.
         Case "1" 'INVIO SOSTITUTIVO
            lblTIPOINVIO_1.Text = "X"
            ' Replacement and cancellation filings both copy the two protocol strings. An
            ' ordinary filing leaves these labels as they are.
            lblPROTOCOLLO_SOST_ANN.Text = cProtocolloTelematico
            ' The first protocol string goes to lblPROTOCOLLO_SOST_ANN and the second to
            ' lblPROTOCOLLO. Both are copied exactly as passed, with no trimming or checking, so
            ' swapping the two arguments at a call site swaps what the labels show.
            lblPROTOCOLLO.Text = cProtocollo
         ' Cancellation does everything case "1" does, then disables tab pages by position before
         ' any section block runs.
         Case "2" 'INVIO ANNULLAMENTO
            lblTIPOINVIO_2.Text = "X"
            ' These two assignments repeat case "1" in the same order. A change to how the
            ' protocols are shown has to be made in both cases to keep replacement and
            ' cancellation in step.
            lblPROTOCOLLO_SOST_ANN.Text = cProtocolloTelematico
            lblPROTOCOLLO.Text = cProtocollo

            ' This runs before any section block. Each block later enables the tab pages it
            ' builds, by name, so those pages come back enabled even on a cancellation filing.
            ' The other pages at indexes 1 to 11 stay disabled, and index 0 is never touched.
            ' The loop expects a page at every index from 1 to 11.
            For i = 1 To 11
               ' Pages are addressed here by position, while every section block below enables
               ' pages by key, such as "UiTabPageFA". Moving pages in the tab order therefore
               ' changes which ones this loop disables. CType raises InvalidCastException if the
               ' page at one of these positions is not a UITabPage.
               CType(tabModello.TabPages.Item(i), Janus.Windows.UI.Tab.UITabPage).Enabled = False
            Next
      End Select

      ' The status bar gets the group caption before any section is chosen, so it is shown even
      ' when the section code matches no case.
      stbPanelLeft.Text = grpTipoModello.Text

      ' Each section label is reached only through this GoTo. Every block except the last ends
      ' in Exit Sub, because a label does not stop execution. Without those exits, one section
      ' would run on into the next. Any other section code leaves here after the filing-type
      ' labels are set, and no grid is rebuilt.
      Select Case TipoDati_A_D_BL_SE
         Case "A"
            ' Code "A" builds three grids, FA, SA and BL, and enables their three tab pages, then
            ' leaves through the Exit Sub at the end of that block.
            GoTo SEZIONE_A
         Case "D"
            ' Code "D" is the only path that rebuilds the FE, NE, DF, FR, NR, FN and TU grids. The
            ' SE grid built on this path gets the year 2016, while code "SE" writes 2017.
            GoTo SEZIONE_D
         Case "BL"
            ' Code "BL" rebuilds the same BL grid that code "A" builds, but it leaves the FA and
            ' SA grids in whatever state earlier calls left them.
            GoTo SEZIONE_BL
         Case "SE"
            ' Code "SE" rebuilds only the SE grid. It is the one path that enables any period
            ' input.
            GoTo SEZIONE_SE
         Case Else
            ' On this path lblANNO, the period controls, the section marks and every grid keep
            ' their current state. Only the two fields, the filing-type labels and the status bar
            ' have changed.
            Exit Sub
      End Select

' Section A fixes the year at 2016 and turns off every period control. It then builds three grids:
' FA, SA and BL.
SEZIONE_A:
      ' The year comes from no argument. Sections A, D and BL write "2016" and SE writes "2017",
      ' so after several calls the label shows the year of the last section built.
      lblANNO.Text = "2016"
      ' The period controls are disabled, not hidden. They stay locked until a later call for
      ' section SE enables optPeriodo1 and udMese.
      optPeriodo1.Enabled = False
      optPeriodo2.Enabled = False
      ' Only optPeriodo1 is unchecked here. optPeriodo2 keeps its current Checked state while
      ' disabled.
      optPeriodo1.Checked = False
      ' No path in this method enables optPeriodo2 or udTrimestre. Once disabled here, they stay
      ' disabled through every later call of this method.
      udMese.Enabled = False
      udTrimestre.Enabled = False
      ' Section marks build up the same way the filing-type marks do. A call for "D" after a call
      ' for "A" leaves both lblTIPO_DATI_A and lblTIPO_DATI_D showing X, because no block clears
      ' the other section labels.
      lblTIPO_DATI_A.Text = "X"
      ' Pages this section does not enable keep their state. After a "D" call followed by an "A"
      ' call, the eight pages section D enabled are still enabled next to FA, SA and BL.
      CType(tabModello.TabPages.Item("UiTabPageFA"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      ' Three header lines leave room for long captions, such as the imponibile totals, to
      ' wrap.
      rptcFA.RootTable.HeaderLines = 3
      ' Header alignment is set apart from cell alignment. Every header caption is centred, while
      ' cells follow the TextAlignment set per column further down, and columns with no setting
      ' keep the grid default.
      rptcFA.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      ' In bound mode the grid fills each column from the source field named in its DataMember.
      ' The DataMember strings set below must therefore match the field names of the source
      ' attached to this grid.
      rptcFA.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      ' Clearing first makes a repeated call rebuild the column set instead of adding a second
      ' copy of each column.
      rptcFA.RootTable.Columns.Clear()
      ' The text passed to Add is the key that every later Columns.Item call on this grid looks
      ' up. A change to it must be repeated in each lookup, character for character.
      rptcFA.RootTable.Columns.Add("Prog.")
      rptcFA.RootTable.Columns.Item("Prog.").Width = 50
      ' Hidden, but still bound to PROGRESSIVO below, so each row carries the value without
      ' showing it. The width only matters if the column is made visible.
      rptcFA.RootTable.Columns.Item("Prog.").Visible = False

      ' FA holds seventeen columns: the hidden Prog. and sixteen numbered ones. Each key added
      ' here is used again in its DataMember line, and the twelve numeric keys also appear in the
      ' alignment and format lines.
      rptcFA.RootTable.Columns.Add("1) Partita IVA")
      rptcFA.RootTable.Columns.Add("2) Codice fiscale")
      ' FA gives "3) Docum. Riepilog." no explicit alignment, whereas the FE and FR grids centre
      ' their column with this same caption.
      rptcFA.RootTable.Columns.Add("3) Docum. Riepilog.")
      rptcFA.RootTable.Columns.Add("4) N. Op. Attive")
      rptcFA.RootTable.Columns.Add("5) N. Op. Passive")
      rptcFA.RootTable.Columns.Add("6) Noleggio Leasing")
      ' Captions 7 to 11 cover the active side (Att.) and 12 to 16 the passive side (Pass.), with
      ' the same five totals in the same order. Their DataMember names below follow the same
      ' split, with ATTIVE_ and PASSIVE_ prefixes.
      rptcFA.RootTable.Columns.Add("7) Att. Tot.imponibile, non imp., esenti")
      rptcFA.RootTable.Columns.Add("8) Att. Tot.imposta")
      rptcFA.RootTable.Columns.Add("9) Att. Oper. con IVA non esposta")
      rptcFA.RootTable.Columns.Add("10) Att. Tot. note di variazione")
      ' The trailing period is part of the key, here and in "16)". Every lookup of these two
      ' columns below includes it, and a lookup written without it would not match the key added
      ' here.
      rptcFA.RootTable.Columns.Add("11) Att. Tot imposta note di variazione.")
      rptcFA.RootTable.Columns.Add("12) Pass. Tot.imponibile, non imp., esenti")
      rptcFA.RootTable.Columns.Add("13) Pass. Tot.imposta")
      rptcFA.RootTable.Columns.Add("14) Pass. Oper. con IVA non esposta")
      rptcFA.RootTable.Columns.Add("15) Pass. Tot. note di variazione")
      rptcFA.RootTable.Columns.Add("16) Pass. Tot imposta note di variazione.")

      rptcFA.RootTable.Columns.Item("6) Noleggio Leasing").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center

      ' Far alignment lines up the digits of counts and amounts. The leasing flag above is
      ' centred instead, like the other flag columns in this method.
      rptcFA.RootTable.Columns.Item("4) N. Op. Attive").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFA.RootTable.Columns.Item("5) N. Op. Passive").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      ' Counts 4 and 5 and the ten amounts from 7 to 16 make twelve right-aligned columns.
      rptcFA.RootTable.Columns.Item("7) Att. Tot.imponibile, non imp., esenti").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFA.RootTable.Columns.Item("8) Att. Tot.imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFA.RootTable.Columns.Item("9) Att. Oper. con IVA non esposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFA.RootTable.Columns.Item("10) Att. Tot. note di variazione").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFA.RootTable.Columns.Item("11) Att. Tot imposta note di variazione.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFA.RootTable.Columns.Item("12) Pass. Tot.imponibile, non imp., esenti").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFA.RootTable.Columns.Item("13) Pass. Tot.imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFA.RootTable.Columns.Item("14) Pass. Oper. con IVA non esposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFA.RootTable.Columns.Item("15) Pass. Tot. note di variazione").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFA.RootTable.Columns.Item("16) Pass. Tot imposta note di variazione.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far

      ' This is set on exactly the columns that get a FormatString below. Text, date and flag
      ' columns keep the grid defaults.
      rptcFA.RootTable.Columns.Item("4) N. Op. Attive").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("5) N. Op. Passive").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("7) Att. Tot.imponibile, non imp., esenti").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("8) Att. Tot.imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("9) Att. Oper. con IVA non esposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("10) Att. Tot. note di variazione").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("11) Att. Tot imposta note di variazione.").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("12) Pass. Tot.imponibile, non imp., esenti").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("13) Pass. Tot.imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("14) Pass. Oper. con IVA non esposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("15) Pass. Tot. note di variazione").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFA.RootTable.Columns.Item("16) Pass. Tot imposta note di variazione.").FormatMode = Janus.Windows.GridEX.FormatMode.Always

      ' A composite format with a custom pattern. Under .NET number formatting, 1234567 shows
      ' as 1,234,567 or 1.234.567, depending on the culture's group separator. 1234.6 rounds to
      ' 1,235, and -1500 shows as -1,500. Zero shows as an empty cell, because the pattern has
      ' no required digit place.
      rptcFA.RootTable.Columns.Item("4) N. Op. Attive").FormatString = "{0:#,###}"
      rptcFA.RootTable.Columns.Item("5) N. Op. Passive").FormatString = "{0:#,###}"
      ' Amounts use the same pattern as the counts, so no decimals appear. 1234.49 shows as 1,234,
      ' and 0.4 rounds to zero and shows as an empty cell, just like a stored zero.
      rptcFA.RootTable.Columns.Item("7) Att. Tot.imponibile, non imp., esenti").FormatString = "{0:#,###}"
      rptcFA.RootTable.Columns.Item("8) Att. Tot.imposta").FormatString = "{0:#,###}"
      rptcFA.RootTable.Columns.Item("9) Att. Oper. con IVA non esposta").FormatString = "{0:#,###}"
      rptcFA.RootTable.Columns.Item("10) Att. Tot. note di variazione").FormatString = "{0:#,###}"
      rptcFA.RootTable.Columns.Item("11) Att. Tot imposta note di variazione.").FormatString = "{0:#,###}"
      rptcFA.RootTable.Columns.Item("12) Pass. Tot.imponibile, non imp., esenti").FormatString = "{0:#,###}"
      rptcFA.RootTable.Columns.Item("13) Pass. Tot.imposta").FormatString = "{0:#,###}"
      rptcFA.RootTable.Columns.Item("14) Pass. Oper. con IVA non esposta").FormatString = "{0:#,###}"
      rptcFA.RootTable.Columns.Item("15) Pass. Tot. note di variazione").FormatString = "{0:#,###}"
      rptcFA.RootTable.Columns.Item("16) Pass. Tot imposta note di variazione.").FormatString = "{0:#,###}"

      ' Each DataMember names a field of the bound source. Prog. reads PROGRESSIVO in every
      ' grid built here.
      rptcFA.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      rptcFA.RootTable.Columns.Item("1) Partita IVA").DataMember = "PIVA"
      rptcFA.RootTable.Columns.Item("2) Codice fiscale").DataMember = "CF"
      ' FA, FE and FR all bind DOC_RIEPILOGATIVO, so their sources share this field name even
      ' though their identifier fields are named differently.
      rptcFA.RootTable.Columns.Item("3) Docum. Riepilog.").DataMember = "DOC_RIEPILOGATIVO"
      rptcFA.RootTable.Columns.Item("4) N. Op. Attive").DataMember = "N_ATTIVE"
      rptcFA.RootTable.Columns.Item("5) N. Op. Passive").DataMember = "N_PASSIVE"
      ' NOLEGGIO_LEASING is bound in FA, SA, FE, DF and FN, but the caption number differs: "6)"
      ' here, "4)" in SA and DF, "5)" in FE and "14)" in FN. Lookups copied from one grid to
      ' another need the key changed.
      rptcFA.RootTable.Columns.Item("6) Noleggio Leasing").DataMember = "NOLEGGIO_LEASING"
      ' FA uses ATTIVE_ and PASSIVE_ prefixes, while the BL grid binds A_ and P_ fields for
      ' similar captions. The two grids therefore need sources with different field names.
      rptcFA.RootTable.Columns.Item("7) Att. Tot.imponibile, non imp., esenti").DataMember = "ATTIVE_IMPONIBILE"
      rptcFA.RootTable.Columns.Item("8) Att. Tot.imposta").DataMember = "ATTIVE_IMPOSTA"
      rptcFA.RootTable.Columns.Item("9) Att. Oper. con IVA non esposta").DataMember = "ATTIVE_IVA_NO_ESPOSTA"
      ' The note-of-variation pair binds ATTIVE_NC and ATTIVE_IMPOSTA_NC. The passive pair below
      ' mirrors them as PASSIVE_NC and PASSIVE_IMPOSTA_NC.
      rptcFA.RootTable.Columns.Item("10) Att. Tot. note di variazione").DataMember = "ATTIVE_NC"
      rptcFA.RootTable.Columns.Item("11) Att. Tot imposta note di variazione.").DataMember = "ATTIVE_IMPOSTA_NC"
      rptcFA.RootTable.Columns.Item("12) Pass. Tot.imponibile, non imp., esenti").DataMember = "PASSIVE_IMPONIBILE"
      rptcFA.RootTable.Columns.Item("13) Pass. Tot.imposta").DataMember = "PASSIVE_IMPOSTA"
      rptcFA.RootTable.Columns.Item("14) Pass. Oper. con IVA non esposta").DataMember = "PASSIVE_IVA_NO_ESPOSTA"
      rptcFA.RootTable.Columns.Item("15) Pass. Tot. note di variazione").DataMember = "PASSIVE_NC"
      ' This is the last FA binding. Control then runs straight into the SA block, which belongs
      ' to the same section and needs no label or jump.
      rptcFA.RootTable.Columns.Item("16) Pass. Tot imposta note di variazione.").DataMember = "PASSIVE_IMPOSTA_NC"


      ' Section A enables and builds the SA grid right after FA, in the same pattern: hidden
      ' Prog., then right-aligned, thousands-formatted numbers.
      CType(tabModello.TabPages.Item("UiTabPageSA"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      ' SA repeats the FA setup steps in the same order. Because its columns are cleared before
      ' they are added, a second call with "A" still leaves exactly five columns.
      rptcSA.RootTable.HeaderLines = 3
      rptcSA.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcSA.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcSA.RootTable.Columns.Clear()
      rptcSA.RootTable.Columns.Add("Prog.")
      rptcSA.RootTable.Columns.Item("Prog.").Width = 50
      rptcSA.RootTable.Columns.Item("Prog.").Visible = False
      ' SA identifies each row only by a tax code column and has no Partita IVA column, unlike FA.
      rptcSA.RootTable.Columns.Add("1) Codice Fiscale del Cliente")
      rptcSA.RootTable.Columns.Add("2) N. delle operazioni")
      ' The same pattern applies here: an IMPORTO of 2500.75 shows as 2,501, and 999 shows as 999
      ' with no separator.
      rptcSA.RootTable.Columns.Add("3) Importo complessivo")
      rptcSA.RootTable.Columns.Add("4) Noleggio Leasing")

      rptcSA.RootTable.Columns.Item("4) Noleggio Leasing").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center

      ' Only the two numeric SA columns are right-aligned and formatted. The tax code keeps the
      ' default alignment, and the leasing flag is centred above.
      rptcSA.RootTable.Columns.Item("2) N. delle operazioni").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcSA.RootTable.Columns.Item("3) Importo complessivo").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far

      rptcSA.RootTable.Columns.Item("2) N. delle operazioni").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcSA.RootTable.Columns.Item("3) Importo complessivo").FormatMode = Janus.Windows.GridEX.FormatMode.Always

      rptcSA.RootTable.Columns.Item("2) N. delle operazioni").FormatString = "{0:#,###}"
      rptcSA.RootTable.Columns.Item("3) Importo complessivo").FormatString = "{0:#,###}"

      rptcSA.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      ' SA binds CF, the same field name FA uses for its tax code, while N_OPERAZIONI and IMPORTO
      ' appear here under SA's own keys.
      rptcSA.RootTable.Columns.Item("1) Codice Fiscale del Cliente").DataMember = "CF"
      rptcSA.RootTable.Columns.Item("2) N. delle operazioni").DataMember = "N_OPERAZIONI"
      rptcSA.RootTable.Columns.Item("3) Importo complessivo").DataMember = "IMPORTO"
      rptcSA.RootTable.Columns.Item("4) Noleggio Leasing").DataMember = "NOLEGGIO_LEASING"

      ' Section A also builds the BL grid. This block and the one under SEZIONE_BL add the same
      ' columns with the same keys, alignments, formats and fields, so a change to one needs
      ' the same change in the other.
      CType(tabModello.TabPages.Item("UiTabPageBL"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      rptcBL.RootTable.HeaderLines = 3
      rptcBL.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcBL.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcBL.RootTable.Columns.Clear()
      ' BL holds twenty-seven columns: the hidden Prog., twenty-five numbered columns grouped 1.x
      ' to 8.x, and the hidden ID_ANA at the end.
      rptcBL.RootTable.Columns.Add("Prog.")
      rptcBL.RootTable.Columns.Item("Prog.").Width = 50
      rptcBL.RootTable.Columns.Item("Prog.").Visible = False
      ' Group 1, from 1.1 to 1.10, holds the person fields and then the company and
      ' registered-office fields. FN and SE bind the same ten fields under keys numbered 1) to
      ' 10).
      rptcBL.RootTable.Columns.Add("1.1) Cognome")
      rptcBL.RootTable.Columns.Add("1.2) Nome")
      rptcBL.RootTable.Columns.Add("1.3) Data di nascita")
      rptcBL.RootTable.Columns.Add("1.4) Comune/Stato estero di nascita")
      rptcBL.RootTable.Columns.Add("1.5) Prov.")
      rptcBL.RootTable.Columns.Add("1.6) Cod. Stato Est.")
      rptcBL.RootTable.Columns.Add("1.7) Denominazione/Ragione sociale")
      rptcBL.RootTable.Columns.Add("1.8) Città estera della sede legale")
      rptcBL.RootTable.Columns.Add("1.9) Cod. Stato est. sede")
      rptcBL.RootTable.Columns.Add("1.10) Indirizzo estero della sede legale")
      ' Group 2 starts with the VAT identifier and then holds three flag columns, which are
      ' centred below.
      rptcBL.RootTable.Columns.Add("2.1) Codice identificativo IVA")
      rptcBL.RootTable.Columns.Add("2.2) Op. con paesi con fisc. priv.")
      rptcBL.RootTable.Columns.Add("2.3) Op. con soggetti non resid.")
      rptcBL.RootTable.Columns.Add("2.4) Acq. servizi da non resid.")
      ' Groups 3 to 5 hold active totals and groups 6 to 8 passive totals. All eleven are
      ' right-aligned and formatted below.
      rptcBL.RootTable.Columns.Add("3.1) Att. Tot.imponibile, non imp., esenti")
      rptcBL.RootTable.Columns.Add("3.2) Att. Tot.imposta")
      rptcBL.RootTable.Columns.Add("4.1) Att. Oper. no IVA cessione beni")
      rptcBL.RootTable.Columns.Add("4.2) Att. Oper. no IVA prest. servizi")
      rptcBL.RootTable.Columns.Add("5.1) Att. Tot imponibile note di variazione.")
      rptcBL.RootTable.Columns.Add("5.2) Att. Tot imposta note di variazione.")
      rptcBL.RootTable.Columns.Add("6.1) Pass. Tot.imponibile, non imp., esenti")
      rptcBL.RootTable.Columns.Add("6.2) Pass. Tot.imposta")
      rptcBL.RootTable.Columns.Add("7.1) Pass. Oper. con IVA non esposta")
      rptcBL.RootTable.Columns.Add("8.1) Pass. Tot. note di variazione")
      rptcBL.RootTable.Columns.Add("8.2) Pass. Tot imposta note di variazione.")
      ' ID_ANA is added last and hidden. It is bound below, so every row keeps that field's
      ' value without showing it.
      rptcBL.RootTable.Columns.Add("ID_ANA")
      rptcBL.RootTable.Columns.Item("ID_ANA").Visible = False

      ' Only the three flags from 2.2 to 2.4 are centred. 2.1 and all of group 1 keep the default
      ' alignment.
      rptcBL.RootTable.Columns.Item("2.2) Op. con paesi con fisc. priv.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcBL.RootTable.Columns.Item("2.3) Op. con soggetti non resid.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcBL.RootTable.Columns.Item("2.4) Acq. servizi da non resid.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      ' These are the eleven amount columns from 3.1 to 8.2. The FormatMode and FormatString lists
      ' below name the same eleven keys, and each key must match its Add text exactly.
      rptcBL.RootTable.Columns.Item("3.1) Att. Tot.imponibile, non imp., esenti").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("3.2) Att. Tot.imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("4.1) Att. Oper. no IVA cessione beni").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("4.2) Att. Oper. no IVA prest. servizi").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("5.1) Att. Tot imponibile note di variazione.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("5.2) Att. Tot imposta note di variazione.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("6.1) Pass. Tot.imponibile, non imp., esenti").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("6.2) Pass. Tot.imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("7.1) Pass. Oper. con IVA non esposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("8.1) Pass. Tot. note di variazione").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("8.2) Pass. Tot imposta note di variazione.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far

      rptcBL.RootTable.Columns.Item("3.1) Att. Tot.imponibile, non imp., esenti").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("3.2) Att. Tot.imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("4.1) Att. Oper. no IVA cessione beni").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("4.2) Att. Oper. no IVA prest. servizi").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("5.1) Att. Tot imponibile note di variazione.").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("5.2) Att. Tot imposta note di variazione.").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("6.1) Pass. Tot.imponibile, non imp., esenti").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("6.2) Pass. Tot.imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("7.1) Pass. Oper. con IVA non esposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("8.1) Pass. Tot. note di variazione").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("8.2) Pass. Tot imposta note di variazione.").FormatMode = Janus.Windows.GridEX.FormatMode.Always

      ' Traced through this pattern, an A_IMPOSTA of 22000 shows as 22,000, and a P_NC_IMPONIBILE
      ' of -350 shows as -350.
      rptcBL.RootTable.Columns.Item("3.1) Att. Tot.imponibile, non imp., esenti").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("3.2) Att. Tot.imposta").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("4.1) Att. Oper. no IVA cessione beni").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("4.2) Att. Oper. no IVA prest. servizi").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("5.1) Att. Tot imponibile note di variazione.").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("5.2) Att. Tot imposta note di variazione.").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("6.1) Pass. Tot.imponibile, non imp., esenti").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("6.2) Pass. Tot.imposta").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("7.1) Pass. Oper. con IVA non esposta").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("8.1) Pass. Tot. note di variazione").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("8.2) Pass. Tot imposta note di variazione.").FormatString = "{0:#,###}"

      rptcBL.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      rptcBL.RootTable.Columns.Item("1.1) Cognome").DataMember = "COGNOME"
      rptcBL.RootTable.Columns.Item("1.2) Nome").DataMember = "NOME"
      ' DATA_NASCITA is the only date in the BL grid. It gets no format or alignment, unlike the
      ' amounts.
      rptcBL.RootTable.Columns.Item("1.3) Data di nascita").DataMember = "DATA_NASCITA"
      rptcBL.RootTable.Columns.Item("1.4) Comune/Stato estero di nascita").DataMember = "COMUNE_NASCITA"
      rptcBL.RootTable.Columns.Item("1.5) Prov.").DataMember = "PROVINCIA_NASCITA"
      ' "1.6) Cod. Stato Est." binds STATO_ESTERO_DOMICILIO, while "1.9) Cod. Stato est. sede"
      ' binds STATO_ESTERO_SEDE_LEGALE. The two captions are close, so the exact key used in a
      ' lookup decides which field is reached.
      rptcBL.RootTable.Columns.Item("1.6) Cod. Stato Est.").DataMember = "STATO_ESTERO_DOMICILIO"
      rptcBL.RootTable.Columns.Item("1.7) Denominazione/Ragione sociale").DataMember = "DENOMINAZIONE"
      rptcBL.RootTable.Columns.Item("1.8) Città estera della sede legale").DataMember = "CITTA_SEDE_LEGALE"
      rptcBL.RootTable.Columns.Item("1.9) Cod. Stato est. sede").DataMember = "STATO_ESTERO_SEDE_LEGALE"
      rptcBL.RootTable.Columns.Item("1.10) Indirizzo estero della sede legale").DataMember = "INDIRIZZO_SEDE_LEGALE"
      ' The SE grid binds CODICE_IVA too, under the key "11) Codice ident. IVA".
      rptcBL.RootTable.Columns.Item("2.1) Codice identificativo IVA").DataMember = "CODICE_IVA"
      ' OP_BL, OP_NO_RESIDENTI and ACQ_SERVIZI_NO_RESIDENTI feed the three centred flag columns of
      ' group 2.
      rptcBL.RootTable.Columns.Item("2.2) Op. con paesi con fisc. priv.").DataMember = "OP_BL"
      rptcBL.RootTable.Columns.Item("2.3) Op. con soggetti non resid.").DataMember = "OP_NO_RESIDENTI"
      rptcBL.RootTable.Columns.Item("2.4) Acq. servizi da non resid.").DataMember = "ACQ_SERVIZI_NO_RESIDENTI"
      rptcBL.RootTable.Columns.Item("3.1) Att. Tot.imponibile, non imp., esenti").DataMember = "A_IMPONIBILE"
      rptcBL.RootTable.Columns.Item("3.2) Att. Tot.imposta").DataMember = "A_IMPOSTA"
      rptcBL.RootTable.Columns.Item("4.1) Att. Oper. no IVA cessione beni").DataMember = "A_IMPORTO_BENI"
      rptcBL.RootTable.Columns.Item("4.2) Att. Oper. no IVA prest. servizi").DataMember = "A_IMPORTO_SERVIZI"
      rptcBL.RootTable.Columns.Item("5.1) Att. Tot imponibile note di variazione.").DataMember = "A_NC_IMPONIBILE"
      rptcBL.RootTable.Columns.Item("5.2) Att. Tot imposta note di variazione.").DataMember = "A_NC_IMPOSTA"
      rptcBL.RootTable.Columns.Item("6.1) Pass. Tot.imponibile, non imp., esenti").DataMember = "P_IMPONIBILE"
      rptcBL.RootTable.Columns.Item("6.2) Pass. Tot.imposta").DataMember = "P_IMPOSTA"
      ' The passive side binds a single no-VAT field, P_IMPORTO_NO_IVA, in group 7. On the active
      ' side, group 4 binds two fields, A_IMPORTO_BENI and A_IMPORTO_SERVIZI.
      rptcBL.RootTable.Columns.Item("7.1) Pass. Oper. con IVA non esposta").DataMember = "P_IMPORTO_NO_IVA"
      rptcBL.RootTable.Columns.Item("8.1) Pass. Tot. note di variazione").DataMember = "P_NC_IMPONIBILE"
      rptcBL.RootTable.Columns.Item("8.2) Pass. Tot imposta note di variazione.").DataMember = "P_NC_IMPOSTA"
      ' In BL, ID_ANA is the only column whose key and DataMember are the same text. Prog. and
      ' every numbered column bind fields with other names.
      rptcBL.RootTable.Columns.Item("ID_ANA").DataMember = "ID_ANA"

      ' Without this exit, section A would run on into the D block. It would enable eight more
      ' tabs and mark lblTIPO_DATI_D as well.
      Exit Sub 'evito Sezione_D ...

' Section D uses the same fixed year and disabled period controls as section A. It then builds the
' FE, NE, DF, FR, NR, FN, TU and SE grids.
SEZIONE_D:
      ' Section D repeats the six year and period steps of section A word for word. A change to
      ' how the year or period is fixed for A must be copied here and into the BL section.
      lblANNO.Text = "2016"
      optPeriodo1.Enabled = False
      optPeriodo2.Enabled = False
      optPeriodo1.Checked = False
      udMese.Enabled = False
      udTrimestre.Enabled = False
      ' Only lblTIPO_DATI_D is marked here. lblTIPO_DATI_A is left as it was, so it can still show
      ' X from an earlier call for "A".
      lblTIPO_DATI_D.Text = "X"
      ' FE is the first of eight grids built on this path. Each grid's page is enabled just before
      ' its columns are built.
      CType(tabModello.TabPages.Item("UiTabPageFE"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      ' FE gets the same header, bound-mode and clear-then-add setup as the grids of section A.
      rptcFE.RootTable.HeaderLines = 3
      rptcFE.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcFE.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcFE.RootTable.Columns.Clear()
      rptcFE.RootTable.Columns.Add("Prog.")
      rptcFE.RootTable.Columns.Item("Prog.").Width = 50
      rptcFE.RootTable.Columns.Item("Prog.").Visible = False
      ' FE holds twelve columns: the hidden Prog. and eleven numbered ones, with the two dates and
      ' the document number placed before the two amounts.
      rptcFE.RootTable.Columns.Add("1) Partita IVA")
      rptcFE.RootTable.Columns.Add("2) Codice fiscale")
      rptcFE.RootTable.Columns.Add("3) Docum. Riepilog.")
      rptcFE.RootTable.Columns.Add("4) Iva non esposta in fattura")
      rptcFE.RootTable.Columns.Add("5) Noleggio Leasing")
      rptcFE.RootTable.Columns.Add("6) Auto Fattura")
      rptcFE.RootTable.Columns.Add("7) Data documento")
      rptcFE.RootTable.Columns.Add("8) Data registr.")
      rptcFE.RootTable.Columns.Add("9) N. Fatt./Doc.Riep.")
      rptcFE.RootTable.Columns.Add("10) Importo")
      rptcFE.RootTable.Columns.Add("11) Imposta")

      ' Three flag columns, 3, 4 and 6, are centred. The leasing column 5 is not in this list and
      ' keeps the default alignment, while FA, SA and DF centre their leasing columns.
      rptcFE.RootTable.Columns.Item("3) Docum. Riepilog.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcFE.RootTable.Columns.Item("4) Iva non esposta in fattura").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcFE.RootTable.Columns.Item("6) Auto Fattura").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcFE.RootTable.Columns.Item("10) Importo").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFE.RootTable.Columns.Item("11) Imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far

      rptcFE.RootTable.Columns.Item("10) Importo").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFE.RootTable.Columns.Item("11) Imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always

      ' Only the amount and tax columns get the thousands format. The dates and the document
      ' number keep the default display.
      rptcFE.RootTable.Columns.Item("10) Importo").FormatString = "{0:#,###}"
      rptcFE.RootTable.Columns.Item("11) Imposta").FormatString = "{0:#,###}"

      rptcFE.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      ' The FE grid binds PARTITA_IVA and CODICE_FISCALE, where the FA grid binds PIVA and CF.
      ' Field names cannot be carried from one grid to another without checking the source each
      ' grid is bound to.
      rptcFE.RootTable.Columns.Item("1) Partita IVA").DataMember = "PARTITA_IVA"
      rptcFE.RootTable.Columns.Item("2) Codice fiscale").DataMember = "CODICE_FISCALE"
      rptcFE.RootTable.Columns.Item("3) Docum. Riepilog.").DataMember = "DOC_RIEPILOGATIVO"
      ' FE and FR both bind IVA_NON_ESPOSTA and AUTOFATTURA, under different caption numbers in
      ' each grid.
      rptcFE.RootTable.Columns.Item("4) Iva non esposta in fattura").DataMember = "IVA_NON_ESPOSTA"
      rptcFE.RootTable.Columns.Item("5) Noleggio Leasing").DataMember = "NOLEGGIO_LEASING"
      rptcFE.RootTable.Columns.Item("6) Auto Fattura").DataMember = "AUTOFATTURA"
      ' FE, NE, FR, NR, FN, TU and SE all bind DATA_DOC and DATA_REG. None of them sets a format
      ' or alignment on these date columns.
      rptcFE.RootTable.Columns.Item("7) Data documento").DataMember = "DATA_DOC"
      rptcFE.RootTable.Columns.Item("8) Data registr.").DataMember = "DATA_REG"
      ' N_DOC backs differently captioned columns: "9) N. Fatt./Doc.Riep." here, "5) N. Nota" in
      ' NE, and "N.Fattura" in FN, TU and SE.
      rptcFE.RootTable.Columns.Item("9) N. Fatt./Doc.Riep.").DataMember = "N_DOC"
      rptcFE.RootTable.Columns.Item("10) Importo").DataMember = "IMPORTO"
      rptcFE.RootTable.Columns.Item("11) Imposta").DataMember = "IMPOSTA"

      ' NE grid: only the amount and tax columns are right-aligned and number-formatted.
      CType(tabModello.TabPages.Item("UiTabPageNE"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      rptcNE.RootTable.HeaderLines = 3
      rptcNE.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcNE.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcNE.RootTable.Columns.Clear()
      ' NE holds eight columns: the hidden Prog., the two identifiers, two dates, the note number,
      ' the amount and the tax.
      rptcNE.RootTable.Columns.Add("Prog.")
      rptcNE.RootTable.Columns.Item("Prog.").Width = 50
      rptcNE.RootTable.Columns.Item("Prog.").Visible = False
      rptcNE.RootTable.Columns.Add("1) Partita IVA")
      rptcNE.RootTable.Columns.Add("2) Codice fiscale")
      rptcNE.RootTable.Columns.Add("3) Data documento")
      rptcNE.RootTable.Columns.Add("4) Data registr.")
      rptcNE.RootTable.Columns.Add("5) N. Nota")
      rptcNE.RootTable.Columns.Add("6) Importo")
      rptcNE.RootTable.Columns.Add("7) Imposta")

      ' Here the amount and tax keys are "6)" and "7)", where FE uses "10)" and "11)". The
      ' alignment, format and binding lines must use this grid's own keys.
      rptcNE.RootTable.Columns.Item("6) Importo").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcNE.RootTable.Columns.Item("7) Imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far

      rptcNE.RootTable.Columns.Item("6) Importo").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcNE.RootTable.Columns.Item("7) Imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always

      rptcNE.RootTable.Columns.Item("6) Importo").FormatString = "{0:#,###}"
      rptcNE.RootTable.Columns.Item("7) Imposta").FormatString = "{0:#,###}"

      rptcNE.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      ' NE binds the same PARTITA_IVA and CODICE_FISCALE names as FE, not the PIVA and CF names of
      ' FA.
      rptcNE.RootTable.Columns.Item("1) Partita IVA").DataMember = "PARTITA_IVA"
      rptcNE.RootTable.Columns.Item("2) Codice fiscale").DataMember = "CODICE_FISCALE"
      rptcNE.RootTable.Columns.Item("3) Data documento").DataMember = "DATA_DOC"
      rptcNE.RootTable.Columns.Item("4) Data registr.").DataMember = "DATA_REG"
      rptcNE.RootTable.Columns.Item("5) N. Nota").DataMember = "N_DOC"
      rptcNE.RootTable.Columns.Item("6) Importo").DataMember = "IMPORTO"
      rptcNE.RootTable.Columns.Item("7) Imposta").DataMember = "IMPOSTA"


      ' DF grid: one formatted amount column, with the leasing flag centred as in SA.
      CType(tabModello.TabPages.Item("UiTabPageDF"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      rptcDF.RootTable.HeaderLines = 3
      rptcDF.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcDF.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcDF.RootTable.Columns.Clear()
      ' DF holds five columns. Unlike FE and NE, it has a single date and no tax column.
      rptcDF.RootTable.Columns.Add("Prog.")
      rptcDF.RootTable.Columns.Item("Prog.").Width = 50
      rptcDF.RootTable.Columns.Item("Prog.").Visible = False
      ' The client tax code binds CF, the same field name SA uses for its client column.
      rptcDF.RootTable.Columns.Add("1) Codice fiscale cliente")
      rptcDF.RootTable.Columns.Add("2) Data operazione")
      rptcDF.RootTable.Columns.Add("3) Importo compl.")
      rptcDF.RootTable.Columns.Add("4) Noleggio Leasing")

      rptcDF.RootTable.Columns.Item("4) Noleggio Leasing").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center

      ' The amount is the only right-aligned and formatted column in DF.
      rptcDF.RootTable.Columns.Item("3) Importo compl.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far

      rptcDF.RootTable.Columns.Item("3) Importo compl.").FormatMode = Janus.Windows.GridEX.FormatMode.Always

      ' An IMPORTO of 1000000 shows as 1,000,000 under a culture that groups with commas, and 75.2
      ' shows as 75.
      rptcDF.RootTable.Columns.Item("3) Importo compl.").FormatString = "{0:#,###}"

      rptcDF.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      rptcDF.RootTable.Columns.Item("1) Codice fiscale cliente").DataMember = "CF"
      ' DATA_OP is bound only in this grid. The other dated grids bind DATA_DOC and DATA_REG.
      rptcDF.RootTable.Columns.Item("2) Data operazione").DataMember = "DATA_OP"
      rptcDF.RootTable.Columns.Item("3) Importo compl.").DataMember = "IMPORTO"
      rptcDF.RootTable.Columns.Item("4) Noleggio Leasing").DataMember = "NOLEGGIO_LEASING"

      ' FR grid: its four flag columns are centred, and amount and tax are right-aligned and
      ' formatted.
      CType(tabModello.TabPages.Item("UiTabPageFR"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      rptcFR.RootTable.HeaderLines = 3
      rptcFR.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcFR.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcFR.RootTable.Columns.Clear()
      ' FR holds ten columns, with a Partita IVA column but no Codice fiscale column, unlike FE.
      rptcFR.RootTable.Columns.Add("Prog.")
      rptcFR.RootTable.Columns.Item("Prog.").Width = 50
      rptcFR.RootTable.Columns.Item("Prog.").Visible = False
      rptcFR.RootTable.Columns.Add("1) Partita IVA")
      rptcFR.RootTable.Columns.Add("2) Docum. Riepilog.")
      rptcFR.RootTable.Columns.Add("3) Data documento")
      rptcFR.RootTable.Columns.Add("4) Data registr.")
      rptcFR.RootTable.Columns.Add("5) Iva non esposta in fattura")
      rptcFR.RootTable.Columns.Add("6) Oper.in reverse charge")
      rptcFR.RootTable.Columns.Add("7) Auto Fattura")
      rptcFR.RootTable.Columns.Add("8) Importo")
      rptcFR.RootTable.Columns.Add("9) Imposta")

      ' FR centres four columns, 2, 5, 6 and 7, which is more than any other grid built here.
      rptcFR.RootTable.Columns.Item("2) Docum. Riepilog.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcFR.RootTable.Columns.Item("5) Iva non esposta in fattura").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcFR.RootTable.Columns.Item("6) Oper.in reverse charge").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcFR.RootTable.Columns.Item("7) Auto Fattura").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcFR.RootTable.Columns.Item("8) Importo").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFR.RootTable.Columns.Item("9) Imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far

      rptcFR.RootTable.Columns.Item("8) Importo").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFR.RootTable.Columns.Item("9) Imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always

      rptcFR.RootTable.Columns.Item("8) Importo").FormatString = "{0:#,###}"
      rptcFR.RootTable.Columns.Item("9) Imposta").FormatString = "{0:#,###}"

      rptcFR.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      rptcFR.RootTable.Columns.Item("1) Partita IVA").DataMember = "PARTITA_IVA"
      rptcFR.RootTable.Columns.Item("2) Docum. Riepilog.").DataMember = "DOC_RIEPILOGATIVO"
      rptcFR.RootTable.Columns.Item("3) Data documento").DataMember = "DATA_DOC"
      rptcFR.RootTable.Columns.Item("4) Data registr.").DataMember = "DATA_REG"
      rptcFR.RootTable.Columns.Item("5) Iva non esposta in fattura").DataMember = "IVA_NON_ESPOSTA"
      ' OP_REV_CHARGE is bound only in FR, under the key "6) Oper.in reverse charge".
      rptcFR.RootTable.Columns.Item("6) Oper.in reverse charge").DataMember = "OP_REV_CHARGE"
      rptcFR.RootTable.Columns.Item("7) Auto Fattura").DataMember = "AUTOFATTURA"
      rptcFR.RootTable.Columns.Item("8) Importo").DataMember = "IMPORTO"
      rptcFR.RootTable.Columns.Item("9) Imposta").DataMember = "IMPOSTA"


      ' NR grid: no flag columns; only amount and tax are formatted.
      CType(tabModello.TabPages.Item("UiTabPageNR"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      ' NR holds six columns: the hidden Prog., Partita IVA, two dates, amount and tax. It has no
      ' document number column.
      rptcNR.RootTable.HeaderLines = 3
      rptcNR.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcNR.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcNR.RootTable.Columns.Clear()
      rptcNR.RootTable.Columns.Add("Prog.")
      rptcNR.RootTable.Columns.Item("Prog.").Width = 50
      rptcNR.RootTable.Columns.Item("Prog.").Visible = False
      ' NR binds only PARTITA_IVA as its identifier. NE, by contrast, binds both PARTITA_IVA and
      ' CODICE_FISCALE.
      rptcNR.RootTable.Columns.Add("1) Partita IVA")
      rptcNR.RootTable.Columns.Add("2) Data documento")
      rptcNR.RootTable.Columns.Add("3) Data registr.")
      rptcNR.RootTable.Columns.Add("4) Importo")
      rptcNR.RootTable.Columns.Add("5) Imposta")

      rptcNR.RootTable.Columns.Item("4) Importo").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcNR.RootTable.Columns.Item("5) Imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far

      rptcNR.RootTable.Columns.Item("4) Importo").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcNR.RootTable.Columns.Item("5) Imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always

      ' An IMPORTO of 12345.7 shows as 12,346, and 12 shows as 12.
      rptcNR.RootTable.Columns.Item("4) Importo").FormatString = "{0:#,###}"
      rptcNR.RootTable.Columns.Item("5) Imposta").FormatString = "{0:#,###}"

      rptcNR.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      rptcNR.RootTable.Columns.Item("1) Partita IVA").DataMember = "PARTITA_IVA"
      rptcNR.RootTable.Columns.Item("2) Data documento").DataMember = "DATA_DOC"
      rptcNR.RootTable.Columns.Item("3) Data registr.").DataMember = "DATA_REG"
      rptcNR.RootTable.Columns.Item("4) Importo").DataMember = "IMPORTO"
      rptcNR.RootTable.Columns.Item("5) Imposta").DataMember = "IMPOSTA"

      ' Unlike the SA and DF grids, this grid gives its leasing column no explicit alignment,
      ' so it keeps the default.
      CType(tabModello.TabPages.Item("UiTabPageFN"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      rptcFN.RootTable.HeaderLines = 3
      rptcFN.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcFN.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcFN.RootTable.Columns.Clear()
      rptcFN.RootTable.Columns.Add("Prog.")
      rptcFN.RootTable.Columns.Item("Prog.").Width = 50
      rptcFN.RootTable.Columns.Item("Prog.").Visible = False
      ' FN holds seventeen columns. Items 1 to 10 bind the same ten person and registered-office
      ' fields as group 1 of BL, under keys numbered 1) to 10) instead of 1.1) to 1.10).
      rptcFN.RootTable.Columns.Add("1) Cognome")
      rptcFN.RootTable.Columns.Add("2) Nome")
      rptcFN.RootTable.Columns.Add("3) Data di nascita")
      rptcFN.RootTable.Columns.Add("4) Comune/Stato estero di nascita")
      rptcFN.RootTable.Columns.Add("5) Prov.")
      rptcFN.RootTable.Columns.Add("6) Cod. Stato Est.")
      rptcFN.RootTable.Columns.Add("7) Denominazione/Ragione sociale")
      rptcFN.RootTable.Columns.Add("8) Città estera della sede legale")
      rptcFN.RootTable.Columns.Add("9) Cod. Stato est. sede")
      rptcFN.RootTable.Columns.Add("10) Indirizzo estero della sede legale")
      ' Column 11 binds DATA_DOC and column 12 binds DATA_REG, matching the two dates of FE and NE
      ' under different captions.
      rptcFN.RootTable.Columns.Add("11) Data emissione doc/fatt.")
      ' This key text must be repeated exactly in the Item lookup below, spelling included.
      rptcFN.RootTable.Columns.Add("12) Data reg.fatura")
      rptcFN.RootTable.Columns.Add("13) N.Fattura")
      ' This is the only flag column in FN. It binds NOLEGGIO_LEASING like the leasing columns of
      ' FA, SA, FE and DF.
      rptcFN.RootTable.Columns.Add("14) Noleggio Leasing")
      rptcFN.RootTable.Columns.Add("15) Importo")
      rptcFN.RootTable.Columns.Add("16) Imposta")
      ' Only the last two FN columns, amount and tax, are right-aligned and formatted.
      rptcFN.RootTable.Columns.Item("15) Importo").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFN.RootTable.Columns.Item("16) Imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcFN.RootTable.Columns.Item("15) Importo").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcFN.RootTable.Columns.Item("16) Imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      ' An IMPOSTA of 440.6 shows as 441, and 0 shows as an empty cell.
      rptcFN.RootTable.Columns.Item("15) Importo").FormatString = "{0:#,###}"
      rptcFN.RootTable.Columns.Item("16) Imposta").FormatString = "{0:#,###}"
      rptcFN.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      rptcFN.RootTable.Columns.Item("1) Cognome").DataMember = "COGNOME"
      rptcFN.RootTable.Columns.Item("2) Nome").DataMember = "NOME"
      rptcFN.RootTable.Columns.Item("3) Data di nascita").DataMember = "DATA_NASCITA"
      rptcFN.RootTable.Columns.Item("4) Comune/Stato estero di nascita").DataMember = "COMUNE_NASCITA"
      rptcFN.RootTable.Columns.Item("5) Prov.").DataMember = "PROVINCIA_NASCITA"
      rptcFN.RootTable.Columns.Item("6) Cod. Stato Est.").DataMember = "STATO_ESTERO_DOMICILIO"
      rptcFN.RootTable.Columns.Item("7) Denominazione/Ragione sociale").DataMember = "DENOMINAZIONE"
      rptcFN.RootTable.Columns.Item("8) Città estera della sede legale").DataMember = "CITTA_SEDE_LEGALE"
      rptcFN.RootTable.Columns.Item("9) Cod. Stato est. sede").DataMember = "STATO_ESTERO_SEDE_LEGALE"
      rptcFN.RootTable.Columns.Item("10) Indirizzo estero della sede legale").DataMember = "INDIRIZZO_SEDE_LEGALE"
      rptcFN.RootTable.Columns.Item("11) Data emissione doc/fatt.").DataMember = "DATA_DOC"
      rptcFN.RootTable.Columns.Item("12) Data reg.fatura").DataMember = "DATA_REG"
      rptcFN.RootTable.Columns.Item("13) N.Fattura").DataMember = "N_DOC"
      rptcFN.RootTable.Columns.Item("14) Noleggio Leasing").DataMember = "NOLEGGIO_LEASING"
      rptcFN.RootTable.Columns.Item("15) Importo").DataMember = "IMPORTO"
      rptcFN.RootTable.Columns.Item("16) Imposta").DataMember = "IMPOSTA"


      ' TU binds residence fields (CITTA_ESTERO_RESIDENZA, STATO_ESTERO_RESIDENZA,
      ' INDIRIZZO_RESIDENZA). FN and SE bind registered-office fields instead.
      CType(tabModello.TabPages.Item("UiTabPageTU"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      rptcTU.RootTable.HeaderLines = 3
      rptcTU.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcTU.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcTU.RootTable.Columns.Clear()
      ' TU holds fourteen columns. Unlike FN and SE, it has no company name, registered-office or
      ' VAT code columns.
      rptcTU.RootTable.Columns.Add("Prog.")
      rptcTU.RootTable.Columns.Item("Prog.").Width = 50
      rptcTU.RootTable.Columns.Item("Prog.").Visible = False
      rptcTU.RootTable.Columns.Add("1) Cognome")
      rptcTU.RootTable.Columns.Add("2) Nome")
      rptcTU.RootTable.Columns.Add("3) Data di nascita")
      rptcTU.RootTable.Columns.Add("4) Comune/Stato estero di nascita")
      rptcTU.RootTable.Columns.Add("5) Prov.")
      rptcTU.RootTable.Columns.Add("6) Città estera della residenza")
      rptcTU.RootTable.Columns.Add("7) Cod. Stato est.")
      rptcTU.RootTable.Columns.Add("8) Indirizzo estero della residenza")
      rptcTU.RootTable.Columns.Add("9) Data emissione doc/fatt.")
      rptcTU.RootTable.Columns.Add("10) Data reg.fatura")
      rptcTU.RootTable.Columns.Add("11) N.Fattura")
      ' "12) Imponibile/Importo" still binds IMPORTO, the same field the other grids show under an
      ' "Importo" caption.
      rptcTU.RootTable.Columns.Add("12) Imponibile/Importo")
      rptcTU.RootTable.Columns.Add("13) Imposta")
      rptcTU.RootTable.Columns.Item("12) Imponibile/Importo").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcTU.RootTable.Columns.Item("13) Imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcTU.RootTable.Columns.Item("12) Imponibile/Importo").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcTU.RootTable.Columns.Item("13) Imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcTU.RootTable.Columns.Item("12) Imponibile/Importo").FormatString = "{0:#,###}"
      rptcTU.RootTable.Columns.Item("13) Imposta").FormatString = "{0:#,###}"
      rptcTU.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      rptcTU.RootTable.Columns.Item("1) Cognome").DataMember = "COGNOME"
      rptcTU.RootTable.Columns.Item("2) Nome").DataMember = "NOME"
      rptcTU.RootTable.Columns.Item("3) Data di nascita").DataMember = "DATA_NASCITA"
      rptcTU.RootTable.Columns.Item("4) Comune/Stato estero di nascita").DataMember = "COMUNE_NASCITA"
      rptcTU.RootTable.Columns.Item("5) Prov.").DataMember = "PROVINCIA_NASCITA"
      rptcTU.RootTable.Columns.Item("6) Città estera della residenza").DataMember = "CITTA_ESTERO_RESIDENZA"
      rptcTU.RootTable.Columns.Item("7) Cod. Stato est.").DataMember = "STATO_ESTERO_RESIDENZA"
      rptcTU.RootTable.Columns.Item("8) Indirizzo estero della residenza").DataMember = "INDIRIZZO_RESIDENZA"
      ' TU binds the document date, registration date and number the same way FN and SE do.
      rptcTU.RootTable.Columns.Item("9) Data emissione doc/fatt.").DataMember = "DATA_DOC"
      rptcTU.RootTable.Columns.Item("10) Data reg.fatura").DataMember = "DATA_REG"
      rptcTU.RootTable.Columns.Item("11) N.Fattura").DataMember = "N_DOC"
      rptcTU.RootTable.Columns.Item("12) Imponibile/Importo").DataMember = "IMPORTO"
      rptcTU.RootTable.Columns.Item("13) Imposta").DataMember = "IMPOSTA"


      ' Section D also builds the SE grid, with the same columns, keys, formats and fields as
      ' the block under SEZIONE_SE. Keep the two in step.
      CType(tabModello.TabPages.Item("UiTabPageSE"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      rptcSE.RootTable.HeaderLines = 3
      rptcSE.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcSE.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcSE.RootTable.Columns.Clear()
      ' The SE grid built on this path has eighteen columns: the hidden Prog., sixteen numbered
      ' ones and the hidden ID_ANA.
      rptcSE.RootTable.Columns.Add("Prog.")
      rptcSE.RootTable.Columns.Item("Prog.").Width = 50
      rptcSE.RootTable.Columns.Item("Prog.").Visible = False
      rptcSE.RootTable.Columns.Add("1) Cognome")
      rptcSE.RootTable.Columns.Add("2) Nome")
      rptcSE.RootTable.Columns.Add("3) Data di nascita")
      rptcSE.RootTable.Columns.Add("4) Comune/Stato estero di nascita")
      rptcSE.RootTable.Columns.Add("5) Prov.")
      rptcSE.RootTable.Columns.Add("6) Cod. Stato Est.")
      rptcSE.RootTable.Columns.Add("7) Denominazione/Ragione sociale")
      rptcSE.RootTable.Columns.Add("8) Città estera della sede legale")
      rptcSE.RootTable.Columns.Add("9) Cod. Stato est. sede")
      rptcSE.RootTable.Columns.Add("10) Indirizzo estero della sede legale")
      ' SE has this VAT code column, which FN lacks, and FN has a leasing column that SE lacks.
      ' Apart from that and SE's hidden ID_ANA, the two bind the same fields.
      rptcSE.RootTable.Columns.Add("11) Codice ident. IVA")
      rptcSE.RootTable.Columns.Add("12) Data emissione doc/fatt.")
      rptcSE.RootTable.Columns.Add("13) Data reg.fatura")
      rptcSE.RootTable.Columns.Add("14) N.Fattura")
      rptcSE.RootTable.Columns.Add("15) Importo")
      rptcSE.RootTable.Columns.Add("16) Imposta")
      ' Hidden and bound to ID_ANA, as in the BL grid.
      rptcSE.RootTable.Columns.Add("ID_ANA")
      rptcSE.RootTable.Columns.Item("ID_ANA").Visible = False

      rptcSE.RootTable.Columns.Item("15) Importo").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcSE.RootTable.Columns.Item("16) Imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far

      rptcSE.RootTable.Columns.Item("15) Importo").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcSE.RootTable.Columns.Item("16) Imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always

      ' An IMPORTO of 15000 shows as 15,000, and -80 shows as -80.
      rptcSE.RootTable.Columns.Item("15) Importo").FormatString = "{0:#,###}"
      rptcSE.RootTable.Columns.Item("16) Imposta").FormatString = "{0:#,###}"

      rptcSE.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      rptcSE.RootTable.Columns.Item("1) Cognome").DataMember = "COGNOME"
      rptcSE.RootTable.Columns.Item("2) Nome").DataMember = "NOME"
      rptcSE.RootTable.Columns.Item("3) Data di nascita").DataMember = "DATA_NASCITA"
      rptcSE.RootTable.Columns.Item("4) Comune/Stato estero di nascita").DataMember = "COMUNE_NASCITA"
      rptcSE.RootTable.Columns.Item("5) Prov.").DataMember = "PROVINCIA_NASCITA"
      rptcSE.RootTable.Columns.Item("6) Cod. Stato Est.").DataMember = "STATO_ESTERO_DOMICILIO"
      rptcSE.RootTable.Columns.Item("7) Denominazione/Ragione sociale").DataMember = "DENOMINAZIONE"
      rptcSE.RootTable.Columns.Item("8) Città estera della sede legale").DataMember = "CITTA_SEDE_LEGALE"
      rptcSE.RootTable.Columns.Item("9) Cod. Stato est. sede").DataMember = "STATO_ESTERO_SEDE_LEGALE"
      rptcSE.RootTable.Columns.Item("10) Indirizzo estero della sede legale").DataMember = "INDIRIZZO_SEDE_LEGALE"
      rptcSE.RootTable.Columns.Item("11) Codice ident. IVA").DataMember = "CODICE_IVA"
      rptcSE.RootTable.Columns.Item("12) Data emissione doc/fatt.").DataMember = "DATA_DOC"
      rptcSE.RootTable.Columns.Item("13) Data reg.fatura").DataMember = "DATA_REG"
      rptcSE.RootTable.Columns.Item("14) N.Fattura").DataMember = "N_DOC"
      rptcSE.RootTable.Columns.Item("15) Importo").DataMember = "IMPORTO"
      rptcSE.RootTable.Columns.Item("16) Imposta").DataMember = "IMPOSTA"
      rptcSE.RootTable.Columns.Item("ID_ANA").DataMember = "ID_ANA"

      ' Without this exit, section D would go on to rebuild the BL grid and mark lblTIPO_DATI_A
      ' and lblBL.
      Exit Sub 'evito Sezione_BL ...

' Section BL marks both lblTIPO_DATI_A and lblBL but builds only the BL grid. Its columns match
' the BL block under section A.
SEZIONE_BL:
      ' The BL section repeats the 2016 year and the period lockout of sections A and D.
      lblANNO.Text = "2016"
      optPeriodo1.Enabled = False
      optPeriodo2.Enabled = False
      optPeriodo1.Checked = False
      udMese.Enabled = False
      udTrimestre.Enabled = False
      ' BL data is marked as type A as well as with its own lblBL mark.
      lblTIPO_DATI_A.Text = "X"
      ' No other path in this method writes lblBL.
      lblBL.Text = "X"
      ' Only the BL page is enabled here. The FA and SA pages keep whatever state earlier calls
      ' left.
      CType(tabModello.TabPages.Item("UiTabPageBL"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      rptcBL.RootTable.HeaderLines = 3
      rptcBL.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcBL.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcBL.RootTable.Columns.Clear()
      rptcBL.RootTable.Columns.Add("Prog.")
      rptcBL.RootTable.Columns.Item("Prog.").Width = 50
      rptcBL.RootTable.Columns.Item("Prog.").Visible = False
      rptcBL.RootTable.Columns.Add("1.1) Cognome")
      rptcBL.RootTable.Columns.Add("1.2) Nome")
      rptcBL.RootTable.Columns.Add("1.3) Data di nascita")
      rptcBL.RootTable.Columns.Add("1.4) Comune/Stato estero di nascita")
      rptcBL.RootTable.Columns.Add("1.5) Prov.")
      rptcBL.RootTable.Columns.Add("1.6) Cod. Stato Est.")
      rptcBL.RootTable.Columns.Add("1.7) Denominazione/Ragione sociale")
      rptcBL.RootTable.Columns.Add("1.8) Città estera della sede legale")
      rptcBL.RootTable.Columns.Add("1.9) Cod. Stato est. sede")
      rptcBL.RootTable.Columns.Add("1.10) Indirizzo estero della sede legale")
      rptcBL.RootTable.Columns.Add("2.1) Codice identificativo IVA")
      rptcBL.RootTable.Columns.Add("2.2) Op. con paesi con fisc. priv.")
      rptcBL.RootTable.Columns.Add("2.3) Op. con soggetti non resid.")
      rptcBL.RootTable.Columns.Add("2.4) Acq. servizi da non resid.")
      rptcBL.RootTable.Columns.Add("3.1) Att. Tot.imponibile, non imp., esenti")
      rptcBL.RootTable.Columns.Add("3.2) Att. Tot.imposta")
      rptcBL.RootTable.Columns.Add("4.1) Att. Oper. no IVA cessione beni")
      rptcBL.RootTable.Columns.Add("4.2) Att. Oper. no IVA prest. servizi")
      rptcBL.RootTable.Columns.Add("5.1) Att. Tot imponibile note di variazione.")
      rptcBL.RootTable.Columns.Add("5.2) Att. Tot imposta note di variazione.")
      rptcBL.RootTable.Columns.Add("6.1) Pass. Tot.imponibile, non imp., esenti")
      rptcBL.RootTable.Columns.Add("6.2) Pass. Tot.imposta")
      rptcBL.RootTable.Columns.Add("7.1) Pass. Oper. con IVA non esposta")
      rptcBL.RootTable.Columns.Add("8.1) Pass. Tot. note di variazione")
      rptcBL.RootTable.Columns.Add("8.2) Pass. Tot imposta note di variazione.")
      rptcBL.RootTable.Columns.Add("ID_ANA")
      rptcBL.RootTable.Columns.Item("ID_ANA").Visible = False
      rptcBL.RootTable.Columns.Item("2.2) Op. con paesi con fisc. priv.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcBL.RootTable.Columns.Item("2.3) Op. con soggetti non resid.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcBL.RootTable.Columns.Item("2.4) Acq. servizi da non resid.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcBL.RootTable.Columns.Item("3.1) Att. Tot.imponibile, non imp., esenti").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("3.2) Att. Tot.imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("4.1) Att. Oper. no IVA cessione beni").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("4.2) Att. Oper. no IVA prest. servizi").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("5.1) Att. Tot imponibile note di variazione.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("5.2) Att. Tot imposta note di variazione.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("6.1) Pass. Tot.imponibile, non imp., esenti").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("6.2) Pass. Tot.imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("7.1) Pass. Oper. con IVA non esposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("8.1) Pass. Tot. note di variazione").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcBL.RootTable.Columns.Item("8.2) Pass. Tot imposta note di variazione.").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far

      rptcBL.RootTable.Columns.Item("3.1) Att. Tot.imponibile, non imp., esenti").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("3.2) Att. Tot.imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("4.1) Att. Oper. no IVA cessione beni").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("4.2) Att. Oper. no IVA prest. servizi").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("5.1) Att. Tot imponibile note di variazione.").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("5.2) Att. Tot imposta note di variazione.").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("6.1) Pass. Tot.imponibile, non imp., esenti").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("6.2) Pass. Tot.imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("7.1) Pass. Oper. con IVA non esposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("8.1) Pass. Tot. note di variazione").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcBL.RootTable.Columns.Item("8.2) Pass. Tot imposta note di variazione.").FormatMode = Janus.Windows.GridEX.FormatMode.Always

      rptcBL.RootTable.Columns.Item("3.1) Att. Tot.imponibile, non imp., esenti").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("3.2) Att. Tot.imposta").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("4.1) Att. Oper. no IVA cessione beni").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("4.2) Att. Oper. no IVA prest. servizi").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("5.1) Att. Tot imponibile note di variazione.").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("5.2) Att. Tot imposta note di variazione.").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("6.1) Pass. Tot.imponibile, non imp., esenti").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("6.2) Pass. Tot.imposta").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("7.1) Pass. Oper. con IVA non esposta").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("8.1) Pass. Tot. note di variazione").FormatString = "{0:#,###}"
      rptcBL.RootTable.Columns.Item("8.2) Pass. Tot imposta note di variazione.").FormatString = "{0:#,###}"

      rptcBL.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      rptcBL.RootTable.Columns.Item("1.1) Cognome").DataMember = "COGNOME"
      rptcBL.RootTable.Columns.Item("1.2) Nome").DataMember = "NOME"
      rptcBL.RootTable.Columns.Item("1.3) Data di nascita").DataMember = "DATA_NASCITA"
      rptcBL.RootTable.Columns.Item("1.4) Comune/Stato estero di nascita").DataMember = "COMUNE_NASCITA"
      rptcBL.RootTable.Columns.Item("1.5) Prov.").DataMember = "PROVINCIA_NASCITA"
      rptcBL.RootTable.Columns.Item("1.6) Cod. Stato Est.").DataMember = "STATO_ESTERO_DOMICILIO"
      rptcBL.RootTable.Columns.Item("1.7) Denominazione/Ragione sociale").DataMember = "DENOMINAZIONE"
      rptcBL.RootTable.Columns.Item("1.8) Città estera della sede legale").DataMember = "CITTA_SEDE_LEGALE"
      rptcBL.RootTable.Columns.Item("1.9) Cod. Stato est. sede").DataMember = "STATO_ESTERO_SEDE_LEGALE"
      rptcBL.RootTable.Columns.Item("1.10) Indirizzo estero della sede legale").DataMember = "INDIRIZZO_SEDE_LEGALE"
      rptcBL.RootTable.Columns.Item("2.1) Codice identificativo IVA").DataMember = "CODICE_IVA"
      rptcBL.RootTable.Columns.Item("2.2) Op. con paesi con fisc. priv.").DataMember = "OP_BL"
      rptcBL.RootTable.Columns.Item("2.3) Op. con soggetti non resid.").DataMember = "OP_NO_RESIDENTI"
      rptcBL.RootTable.Columns.Item("2.4) Acq. servizi da non resid.").DataMember = "ACQ_SERVIZI_NO_RESIDENTI"
      rptcBL.RootTable.Columns.Item("3.1) Att. Tot.imponibile, non imp., esenti").DataMember = "A_IMPONIBILE"
      rptcBL.RootTable.Columns.Item("3.2) Att. Tot.imposta").DataMember = "A_IMPOSTA"
      rptcBL.RootTable.Columns.Item("4.1) Att. Oper. no IVA cessione beni").DataMember = "A_IMPORTO_BENI"
      rptcBL.RootTable.Columns.Item("4.2) Att. Oper. no IVA prest. servizi").DataMember = "A_IMPORTO_SERVIZI"
      rptcBL.RootTable.Columns.Item("5.1) Att. Tot imponibile note di variazione.").DataMember = "A_NC_IMPONIBILE"
      rptcBL.RootTable.Columns.Item("5.2) Att. Tot imposta note di variazione.").DataMember = "A_NC_IMPOSTA"
      rptcBL.RootTable.Columns.Item("6.1) Pass. Tot.imponibile, non imp., esenti").DataMember = "P_IMPONIBILE"
      rptcBL.RootTable.Columns.Item("6.2) Pass. Tot.imposta").DataMember = "P_IMPOSTA"
      rptcBL.RootTable.Columns.Item("7.1) Pass. Oper. con IVA non esposta").DataMember = "P_IMPORTO_NO_IVA"
      rptcBL.RootTable.Columns.Item("8.1) Pass. Tot. note di variazione").DataMember = "P_NC_IMPONIBILE"
      rptcBL.RootTable.Columns.Item("8.2) Pass. Tot imposta note di variazione.").DataMember = "P_NC_IMPOSTA"
      ' ID_ANA is bound here just as in section A, so the hidden identifier is present whichever
      ' path built the BL grid.
      rptcBL.RootTable.Columns.Item("ID_ANA").DataMember = "ID_ANA"
      ' Without this exit, the BL section would go on into SEZIONE_SE. It would set the year to
      ' 2017 and enable the monthly period controls.
      Exit Sub 'evito Sezione_SE ...



' Section SE is the only one that sets the year to 2017 and leaves a period choice open. The first
' period option is enabled and selected together with the month control, while the second option
' and the quarter control stay disabled. This is the last block, so End Sub closes it without an
' Exit Sub.
SEZIONE_SE:
      ' SE data is marked as type D, alongside its own lblSE mark.
      lblTIPO_DATI_D.Text = "X"
      ' The year switches to 2017 for this section only. A later call for A, D or BL writes "2016"
      ' back.
      lblANNO.Text = "2017"
      lblSE.Text = "X"
      ' optPeriodo1 and udMese are enabled together, so the period can be picked by month.
      ' optPeriodo2 and udTrimestre stay disabled, so no quarter can be chosen through them.
      optPeriodo1.Enabled = True
      optPeriodo2.Enabled = False
      ' Sections A, D and BL set this option to False and SE sets it to True, so after any call
      ' its Checked state reflects the last section built.
      optPeriodo1.Checked = True
      udMese.Enabled = True
      udTrimestre.Enabled = False

      ' Same columns, keys and fields as the SE block built under section D.
      CType(tabModello.TabPages.Item("UiTabPageSE"), Janus.Windows.UI.Tab.UITabPage).Enabled = True
      ' Only the SE page is enabled here. The other D-section pages keep their state, even though
      ' lblTIPO_DATI_D is marked.
      rptcSE.RootTable.HeaderLines = 3
      rptcSE.RootTable.HeaderFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center
      rptcSE.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
      rptcSE.RootTable.Columns.Clear()
      ' The SE columns are cleared before they are added, so a call for "D" followed by one for
      ' "SE" ends with a single set of eighteen columns.
      rptcSE.RootTable.Columns.Add("Prog.")
      rptcSE.RootTable.Columns.Item("Prog.").Width = 50
      rptcSE.RootTable.Columns.Item("Prog.").Visible = False
      rptcSE.RootTable.Columns.Add("1) Cognome")
      rptcSE.RootTable.Columns.Add("2) Nome")
      rptcSE.RootTable.Columns.Add("3) Data di nascita")
      rptcSE.RootTable.Columns.Add("4) Comune/Stato estero di nascita")
      rptcSE.RootTable.Columns.Add("5) Prov.")
      rptcSE.RootTable.Columns.Add("6) Cod. Stato Est.")
      rptcSE.RootTable.Columns.Add("7) Denominazione/Ragione sociale")
      rptcSE.RootTable.Columns.Add("8) Città estera della sede legale")
      rptcSE.RootTable.Columns.Add("9) Cod. Stato est. sede")
      rptcSE.RootTable.Columns.Add("10) Indirizzo estero della sede legale")
      rptcSE.RootTable.Columns.Add("11) Codice ident. IVA")
      rptcSE.RootTable.Columns.Add("12) Data emissione doc/fatt.")
      rptcSE.RootTable.Columns.Add("13) Data reg.fatura")
      rptcSE.RootTable.Columns.Add("14) N.Fattura")
      rptcSE.RootTable.Columns.Add("15) Importo")
      rptcSE.RootTable.Columns.Add("16) Imposta")
      ' In both SE builds, ID_ANA is added after "16) Imposta", so it ends up last in either one.
      rptcSE.RootTable.Columns.Add("ID_ANA")
      rptcSE.RootTable.Columns.Item("ID_ANA").Visible = False

      rptcSE.RootTable.Columns.Item("15) Importo").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcSE.RootTable.Columns.Item("16) Imposta").TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
      rptcSE.RootTable.Columns.Item("15) Importo").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      rptcSE.RootTable.Columns.Item("16) Imposta").FormatMode = Janus.Windows.GridEX.FormatMode.Always
      ' Traced through this pattern, an IMPOSTA of 3300.2 shows as 3,300.
      rptcSE.RootTable.Columns.Item("15) Importo").FormatString = "{0:#,###}"
      rptcSE.RootTable.Columns.Item("16) Imposta").FormatString = "{0:#,###}"
      rptcSE.RootTable.Columns.Item("Prog.").DataMember = "PROGRESSIVO"
      rptcSE.RootTable.Columns.Item("1) Cognome").DataMember = "COGNOME"
      rptcSE.RootTable.Columns.Item("2) Nome").DataMember = "NOME"
      rptcSE.RootTable.Columns.Item("3) Data di nascita").DataMember = "DATA_NASCITA"
      rptcSE.RootTable.Columns.Item("4) Comune/Stato estero di nascita").DataMember = "COMUNE_NASCITA"
      rptcSE.RootTable.Columns.Item("5) Prov.").DataMember = "PROVINCIA_NASCITA"
      rptcSE.RootTable.Columns.Item("6) Cod. Stato Est.").DataMember = "STATO_ESTERO_DOMICILIO"
      rptcSE.RootTable.Columns.Item("7) Denominazione/Ragione sociale").DataMember = "DENOMINAZIONE"
      rptcSE.RootTable.Columns.Item("8) Città estera della sede legale").DataMember = "CITTA_SEDE_LEGALE"
      rptcSE.RootTable.Columns.Item("9) Cod. Stato est. sede").DataMember = "STATO_ESTERO_SEDE_LEGALE"
      rptcSE.RootTable.Columns.Item("10) Indirizzo estero della sede legale").DataMember = "INDIRIZZO_SEDE_LEGALE"
      rptcSE.RootTable.Columns.Item("11) Codice ident. IVA").DataMember = "CODICE_IVA"
      rptcSE.RootTable.Columns.Item("12) Data emissione doc/fatt.").DataMember = "DATA_DOC"
      rptcSE.RootTable.Columns.Item("13) Data reg.fatura").DataMember = "DATA_REG"
      rptcSE.RootTable.Columns.Item("14) N.Fattura").DataMember = "N_DOC"
      rptcSE.RootTable.Columns.Item("15) Importo").DataMember = "IMPORTO"
      rptcSE.RootTable.Columns.Item("16) Imposta").DataMember = "IMPOSTA"
      ' End Sub below is reached only from the SE path. Every other path leaves through an Exit
      ' Sub, either in the section Select or at the end of its own block.
      rptcSE.RootTable.Columns.Item("ID_ANA").DataMember = "ID_ANA"

   End Sub
End Class
