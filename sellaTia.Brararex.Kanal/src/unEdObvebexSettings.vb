''' <summary>
''' A settings dialog that copies shared application and rational-method settings into its controls
''' when the form loads, and writes them back when Apply is pressed. The list box on the left
''' chooses one of three pages, and each choice moves the matching panel into a fixed content area
''' while every other plain panel is pushed past the right edge of the form. Loading also fetches
''' the report template list. The trimmed file names are kept in a field so that Apply can turn the
''' chosen combo index back into a file name. Apply saves both settings groups and asks for a redraw
''' without closing, while Cancel closes with a Cancel result.
''' </summary>
Public Class unEdObvebexSettings

       ' Nápověda
       Dim hlp As HelpProvider

       ' Globální grafické konstanty
       Private Const GB_X As Integer = 168
       ''' <summary>
       ''' Together with GB_X these define the content rectangle, in form client coordinates, where
       ''' the active page panel is placed; GB_X and GB_WIDTH also line the title label up with it.
       ''' </summary>
       Private Const GB_Y As Integer = 40
       Private Const GB_WIDTH As Integer = 340
       Private Const GB_HEIGHT As Integer = 270

       ' Modelová tabulka
       Dim ListOfDataReportFileNames As List(Of String) = Nothing

       ''' <summary>
       ''' The form's static texts are translated first, then PrepareDialogueForDisplaying fills the
       ''' lists and copies the current setting values into the controls.
       ''' </summary>
       Private Sub unEdFrmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

           ' Překlad obsahu nabídky
           sellaTiaObvebexMain.UpdateLanguageOfForm(Me)

           ' Příprava dialogu pro zobrazení
           PrepareDialogueForDisplaying()

       End Sub

       ''' <summary>
       ''' Brings the first page back into view whenever the form appears.
       ''' </summary>
       Private Sub unEdFrmSettings_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

           ' Nastavení defaultní položky pro zobrazení
           lbList.SelectedIndex = 0

       End Sub

       ''' <summary>
       ''' Writes straight into the shared settings and persists them, and the dialog stays open.
       ''' </summary>
       Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click

           ' Metoda výpočtu
           sellaTiaObvebexMain.HydraulicCalculationAuthor = cbHydraulicCalculationAuthor.SelectedIndex

           ' Racionální metoda - charakteristiky odvodňovaného území
           sellaTiaObvebexRationalMethod.RationalMethodCatchmentName = txtRationalMethodCatchmentName.Text
           ' The property is passed ByRef, so a failed parse leaves it at 0 before the default
           ' replaces it; for example, "abc" gives 5000.
           If Integer.TryParse(txtRationalMethodCatchmentInhabitants.Text, sellaTiaObvebexRationalMethod.RationalMethodCatchmentInhabitants) = False Then
               ' Defaultní hodnota
               sellaTiaObvebexRationalMethod.RationalMethodCatchmentInhabitants = 5000
           End If
           ' Inverse of the loading step: index 0, 1, 2 gives 0.001, 0.002, 0.003, and no
           ' selection (-1) gives 0.
           sellaTiaObvebexRationalMethod.RationalMethodCatchmentStorage = (cbRationalMethodCatchmentStorage.SelectedIndex + 1) / 1000
           ' Parsing follows the current culture's decimal separator, so "0,4" and "0.4" are not
           ' read the same everywhere; on failure the value becomes 0.35.
           If Single.TryParse(txtRationalMethodCatchmentRunoffCoefficient.Text, sellaTiaObvebexRationalMethod.RationalMethodCatchmentRunoffCoefficient) = False Then
               ' Defaultní hodnota
               sellaTiaObvebexRationalMethod.RationalMethodCatchmentRunoffCoefficient = 0.35F
           End If

           ' Akcelerace načítání editačních dialogů
           sellaTiaObvebexMain.AccelerateDialogueLoad = cbAccelerateDialogueLoad.Checked

           ' Výškový rozdíl tlakové dráhy nad stokovým systémem
           sellaTiaObvebexMain.FlowThroughSystemBottomLevelDifference = nudFlowThroughSystemBottomLevelDifference.Value

           ' Tabulka charakteristik
           If cbTableOfCharactericticsDataReport.SelectedIndex > -1 Then
               ' The combo items and ListOfDataReportFileNames were filled by the same loop, so an
               ' index selects the matching file name; with no selection the previous setting is
               ' kept.
               sellaTiaObvebexMain.TableOfCharactericticsDataReport = ListOfDataReportFileNames(cbTableOfCharactericticsDataReport.SelectedIndex)
           End If

           ' Draw of crossing points
           sellaTiaObvebexMain.bDrawCrossingPoints = cbDrawCrossingPoints.Checked

           ' Verze pro podélný profil
           sellaTiaObvebexMain.LongProfVersion = cbLongProfVersion.SelectedIndex + 5
           ' LongProfVersion, set just above, stores the combo index plus 5, so "5.x" saves 5 and
           ' "6.x" saves 6.
           sellaTiaObvebexMain.LongProfFont = txtLongProfFont.Text
           sellaTiaObvebexMain.LongProfTitle = txtLongProfTitle.Text

           ' Both settings groups are persisted before the redraw, so the view is rebuilt from the
           ' new values, for example the crossing-point flag.
           sellaTiaObvebexMain.SaveApplicationSettings()
           sellaTiaObvebexRationalMethod.SaveRationalMethodSettings()

           ' Update of visualisation
           sellaTiaObvebexMain.sellaTiaService.Redraw()

       End Sub

       Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

           ' Values already written by an earlier Apply are not rolled back.
           Me.DialogResult = DialogResult.Cancel
           Me.Close()

       End Sub

       Private Sub lbList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbList.SelectedIndexChanged

           ' A selection of -1 happens when the list is cleared; the title is then blanked and the
           ' visible panel is left as it is.
           If lbList.SelectedIndex > -1 Then

               ' Titulek zvolené položky
               lblTitle.Text = lbList.Items.Item(lbList.SelectedIndex).ToString

               ' Zobrazení správného panelu podle volby a skrytí nepoužívaných
               Select Case lbList.SelectedIndex
                   Case 0 ' Nastavení stokových výpočtů
                       DisapearAllPanels(pComputation)
                   Case 1 ' Nastavení pro podélné profily
                       DisapearAllPanels(pLongProf)
                   Case 2 ' Různé nastavení
                       DisapearAllPanels(pMiscellaneous)
               End Select

           Else

               ' Žádný titulek
               lblTitle.Text = String.Empty

           End If

       End Sub

       ''' <summary>
       ''' Owner drawing of the page list: alternating row colours and centred text shortened with
       ''' an ellipsis.
       ''' </summary>
       Private Sub lbList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lbList.DrawItem
           Dim rect As RectangleF
           Dim strText As String

           If e.Index >= 0 Then

               ' Vyčištění pozadí komponenty
               e.DrawBackground()

               ' Ohraničení položky, pokud je to třeba
               If (((e.State And DrawItemState.Focus) = DrawItemState.Focus) OrElse ((e.State And DrawItemState.Selected) = DrawItemState.Selected)) Then
                   e.DrawFocusRectangle()
               End If

               ' Plocha panelu ListBoxu openděnýá -1 z každé strany
               rect = e.Bounds
               ' Shrinking by one pixel keeps the row fill from painting over the focus rectangle
               ' drawn just before.
               rect.Inflate(-1, -1)

               ' Barva pozadí u sudého a lichého řádku
               If e.Index Mod 2 <> 0 Then
                   ' Odd rows are white and even rows light gray, so the first row (index 0) is
                   ' gray.
                   e.Graphics.FillRectangle(Brushes.White, rect)
               Else
                   e.Graphics.FillRectangle(Brushes.LightGray, rect)
               End If

               'Vlastní text v položce komboboxu
               strText = lbList.Items.Item(e.Index).ToString
               If strText.Length > 0 Then
                   ' The text box is inset 5 px left and right, 2 px at the top and 5 px at the
                   ' bottom.
                   rect = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Bottom - 5)
                   Using sf As New StringFormat
                       sf.Alignment = StringAlignment.Center
                       sf.LineAlignment = StringAlignment.Center
                       sf.Trimming = StringTrimming.EllipsisCharacter		' Pokud se text nevleze, dává ...
                       e.Graphics.DrawString(strText, Me.Font, Brushes.Black, rect, sf)
                   End Using
               End If

           End If

       End Sub

       ''' <summary>
       ''' Sets a fixed form size and fills every control. Setting lbList.SelectedIndex to 0 here
       ''' raises SelectedIndexChanged, which places the first panel before the form is shown.
       ''' </summary>
       Private Sub PrepareDialogueForDisplaying()
           Dim colItems As Windows.Forms.ComboBox.ObjectCollection
           Dim i As Integer

           Me.Width = 535
           Me.Height = 395

           ' Aktuální velikost plochy pro ovládací prvky

           lblTitle.Left = GB_X
           lblTitle.Width = GB_WIDTH

           ' Naplnění položek v listboxu
           With lbList.Items
               .Clear()
               .Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("settings_computations"))
               .Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("settings_long_profile"))
               .Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("settings_miscellaneous"))
           End With
           lbList.SelectedIndex = 0

           ' Nastavení racionální metody pro stokové výpočty
           If sellaTiaObvebexRationalMethod.boolRationalMethodSettingsLoaded = False Then sellaTiaObvebexRationalMethod.LoadRationalMethodSettings()

           ' Metoda výpočtu - drsnost
           colItems = cbHydraulicCalculationAuthor.Items
           colItems.Clear()
           colItems.Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("settings_colebrook_white"))
           colItems.Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("settings_manning"))
           ' The combo order must match the stored value: 0 is Colebrook-White and 1 is Manning.
           cbHydraulicCalculationAuthor.SelectedIndex = sellaTiaObvebexMain.HydraulicCalculationAuthor

           ' Racionální metoda
           txtRationalMethodCatchmentName.Text = sellaTiaObvebexRationalMethod.RationalMethodCatchmentName
           txtRationalMethodCatchmentInhabitants.Text = sellaTiaObvebexRationalMethod.RationalMethodCatchmentInhabitants.ToString
           colItems = cbRationalMethodCatchmentStorage.Items
           colItems.Clear()
           colItems.Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("settings_impervious"))
           colItems.Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("settings_semi_pervious"))
           colItems.Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("settings_pervious"))
           ' Inverse of Apply's mapping: 0.002 × 1000 − 1 gives index 1, and the fractional result
           ' is converted to the integer index with rounding.
           cbRationalMethodCatchmentStorage.SelectedIndex = (sellaTiaObvebexRationalMethod.RationalMethodCatchmentStorage * 1000) - 1
           txtRationalMethodCatchmentRunoffCoefficient.Text = sellaTiaObvebexRationalMethod.RationalMethodCatchmentRunoffCoefficient.ToString

           ' Akcelerace dialogů
           cbAccelerateDialogueLoad.Checked = sellaTiaObvebexMain.AccelerateDialogueLoad

           ' Výškový rozdíl proudové dráhy nad stokovým systémem
           nudFlowThroughSystemBottomLevelDifference.Value = sellaTiaObvebexMain.FlowThroughSystemBottomLevelDifference

           ' Nastavení textových šablon tabulek charakteristik
           Dim ListOfDataReportDescription As List(Of String) = Nothing
           ' Both lists are filled through ByRef parameters and are used in parallel, index by
           ' index.
           sellaTiaObvebexMain.CommonData.GetListOfDataReportPatterns(ListOfDataReportFileNames, ListOfDataReportDescription)
           colItems = cbTableOfCharactericticsDataReport.Items
           colItems.Clear()
           For i = 0 To ListOfDataReportDescription.Count - 1
               colItems.Add(ListOfDataReportDescription(i))
               ' Keeps only the text after the last backslash, so "a\b\c.txt" becomes "c.txt";
               ' with no backslash, LastIndexOf gives -1, the start becomes 0 and the whole string
               ' is kept.
               ListOfDataReportFileNames(i) = ListOfDataReportFileNames(i).Substring(ListOfDataReportFileNames(i).LastIndexOf("\") + 1)
               ' The comparison is ordinal and case-sensitive. If no name matches, nothing is
               ' selected and Apply keeps the stored template.
               If String.Equals(ListOfDataReportFileNames(i), sellaTiaObvebexMain.TableOfCharactericticsDataReport) Then cbTableOfCharactericticsDataReport.SelectedIndex = i
           Next
           colItems = Nothing

           ' Draw of crossing points
           cbDrawCrossingPoints.Checked = sellaTiaObvebexMain.bDrawCrossingPoints

           ' Verze pro podélný profil a font
           colItems = cbLongProfVersion.Items
           colItems.Clear()
           colItems.Add("5.x")
           colItems.Add("6.x")
           ' A stored version of 6 selects index 1, "6.x".
           cbLongProfVersion.SelectedIndex = sellaTiaObvebexMain.LongProfVersion - 5
           txtLongProfFont.Text = sellaTiaObvebexMain.LongProfFont
           txtLongProfTitle.Text = sellaTiaObvebexMain.LongProfTitle

       End Sub

       ''' <summary>
       ''' Panels are hidden by moving them off to the right rather than by clearing Visible, and
       ''' only panels that are direct children of the form are moved.
       ''' </summary>
       Private Sub DisapearAllPanels(ByVal active_panel As Panel)
           Dim i As Panel

           ' Skrytí všech použitých panelů ve formuláři (vlevo)
           For Each i In Me.Controls.OfType(Of System.Windows.Forms.Panel)
               ' The exact type check skips controls of classes derived from Panel, which stay
               ' where they are.
               If i.GetType Is GetType(Panel) Then i.Left = Me.Width + 100
           Next

           ' Umístění a zobrazení použitého panelu
           If Not active_panel Is Nothing Then
               ' Vzhled panelu
               active_panel.BorderStyle = BorderStyle.None
               ' Passing Nothing leaves every plain panel off screen.
               active_panel.Left = GB_X
               active_panel.Top = GB_Y
               active_panel.Width = GB_WIDTH
               active_panel.Height = GB_HEIGHT
               ' Pokus o umístění panelu
               active_panel.Focus()
           End If

       End Sub

   End Class
