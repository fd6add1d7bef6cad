' Loads a translation dictionary from an XML file and applies it to Windows Forms controls and
' tool strip items. LoadLanguageFile fills the shared unEdDeclare.LanguageDictionary with keys of
' the form group.element, taken from two levels of elements under a Language root.
' UpdateLanguageOfItem resolves a key, falling back to a unEd.-prefixed key and then to the key
' itself. The form, control and item methods build keys from the form name, the control name and
' the property name, and walk nested containers, menus and tool strips recursively. The dictionary
' has to be loaded before forms are updated; while it is Nothing, every lookup returns its key.
Imports System.Xml

Module unEdLanguage

  Public Sub LoadLanguageFile()
    Dim doc As XmlDocument
    Dim root As XmlNode
    Dim element As XmlNode
    Dim i As Integer

    Try

      ' The language setting is a file path. An empty path or a missing file leaves the dictionary
      ' as it was, possibly Nothing, and lookups then return their keys.
      If unEdDeclare.ApplicationInfo.Language.Length > 0 AndAlso My.Computer.FileSystem.FileExists(unEdDeclare.ApplicationInfo.Language) Then

        ' An existing dictionary is reused, so loading a second file adds to it; keys already
        ' present throw on Add and are logged one at a time.
        If unEdDeclare.LanguageDictionary Is Nothing Then
          unEdDeclare.LanguageDictionary = New Dictionary(Of String, String)
        End If

        doc = New XmlDocument
        doc.Load(unEdDeclare.ApplicationInfo.Language)

        root = doc.DocumentElement
        root = doc.DocumentElement

        ' The root must be named exactly Language. This message is a fixed English string and is
        ' not looked up in the dictionary.
        If String.Equals(root.Name, "Language") = False Then
          MessageBox.Show(String.Format("File: {0}{1}does not contain definition of unEd language dictionary!", unEdDeclare.ApplicationInfo.Language, ControlChars.NewLine), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
          Exit Sub
        End If

        If root.HasChildNodes Then

          ' Each child of the root is a group; nodes without children, such as XML comments, add
          ' nothing.
          For i = 0 To root.ChildNodes.Count - 1

            element = root.ChildNodes(i)
            LoadLanguageNodeIntoDictionary(element)

          Next i

        End If
      End If

    Catch ex As Exception

      GlobalWriteError("unEdLanguage:LoadLanguageFile", ex, "", "unEd")

    End Try

  End Sub

  ''' <summary>
  ''' Adds each child of a group node under the group's name; for example, an error element inside a
  ''' message group becomes the key message.error, which the color schema loader uses.
  ''' </summary>
  Private Sub LoadLanguageNodeIntoDictionary(ByVal root As XmlNode)
    Dim element As XmlNode
    Dim i As Integer

    Try

      If root.HasChildNodes Then

        'Load all elements in group root node
        For i = 0 To root.ChildNodes.Count - 1

          element = root.ChildNodes(i)
          LoadLanguageElementIntoDictionary(root.Name, element)

        Next i
      End If

    Catch ex As Exception

      GlobalWriteError("unEdLanguage:LoadLanguageNodeIntoDictionary", ex, "", "unEd")

    End Try
  End Sub

  Private Sub LoadLanguageElementIntoDictionary(ByVal root_name As String, ByVal elm As XmlNode)
    Dim string_name As String, string_value As String

    Try

      string_name = root_name & "." & elm.Name
      string_value = GetElementAttributeValue(elm, "value")

      ' Add throws on a duplicate key. The catch logs that key, and the group's remaining elements
      ' still load because the loop runs in the caller.
      unEdDeclare.LanguageDictionary.Add(string_name, string_value)

    Catch ex As Exception

      GlobalWriteError("unEdLanguage:LoadLanguageElementIntoDictionary", ex, root_name & "." & elm.Name, "unEd")

    End Try
  End Sub

  ''' <summary>
  ''' Resolves key_string by exact match, then with the unEd. prefix, and otherwise returns
  ''' key_string unchanged. Example: frmMain.btnOk.Text with no entry tries unEd.frmMain.btnOk.Text
  ''' and, failing that, returns frmMain.btnOk.Text. Callers compare the result with the key to
  ''' detect a missing translation.
  ''' </summary>
  Public Function UpdateLanguageOfItem(ByVal key_string As String) As String
    Dim result As String
    Dim prefixed_key As String

    If unEdDeclare.LanguageDictionary IsNot Nothing Then

      If unEdDeclare.LanguageDictionary.ContainsKey(key_string) Then
        result = unEdDeclare.LanguageDictionary(key_string)
      Else
        prefixed_key = "unEd." & key_string
        If unEdDeclare.LanguageDictionary.ContainsKey(prefixed_key) Then
          result = unEdDeclare.LanguageDictionary(prefixed_key)
        Else
          result = key_string
        End If
      End If
    Else
      result = key_string
    End If
    Return result
  End Function

  ''' <summary>
  ''' Every control on the form, however deeply nested, is keyed with the form's Name rather than
  ''' its container's, so the control names are what tell the keys apart.
  ''' </summary>
  Public Sub UpdateLanguageOfForm(ByRef frmForm As Form, Optional ByVal boolUpdateFormsText As Boolean = True)
    Dim c As Control

    Try

      If boolUpdateFormsText Then
        frmForm.Text = UpdateLanguageOfItem(frmForm.Name & ".Text")
      End If

      ' An exception from any control ends this loop and skips the remaining controls. This
      ' includes exceptions from the drop-down and split button helpers, which have no handler of
      ' their own.
      For Each c In frmForm.Controls
        UpdateControl(frmForm.Name, c)
      Next c

    Catch ex As Exception

      GlobalWriteError("unEdLanguage:UpdateLanguageOfForm", ex, "", "unEd")

    End Try
  End Sub

  ''' <summary>
  ''' Matches exact types with GetType Is, so a class derived from Button, Panel or any other listed
  ''' type is neither translated nor searched for children. A DONOTTRANSLATE tag skips the control
  ''' together with everything inside it.
  ''' </summary>
  Public Sub UpdateControl(ByVal form_name As String, ByRef c As Control)
    Dim ctrl As Control
    Dim h As Integer
    Dim dgvc As DataGridViewColumn

    'If there is DONOTTRANSLATE in control's tag, do not translate that control
    If c.Tag Is Nothing OrElse c.Tag.ToString() <> "DONOTTRANSLATE" Then
      ' These controls take the lookup result even when no entry exists, so an untranslated one
      ' shows its key as its text.
      If c.GetType Is GetType(Button) OrElse c.GetType Is GetType(Label) OrElse c.GetType Is GetType(CheckBox) OrElse c.GetType Is GetType(RadioButton) Then
        c.Text = UpdateLanguageOfItem(form_name & "." & c.Name & ".Text")
      ElseIf c.GetType Is GetType(GroupBox) OrElse c.GetType Is GetType(TabPage) Then
        c.Text = UpdateLanguageOfItem(form_name & "." & c.Name & ".Text")
        For Each ctrl In c.Controls
          UpdateControl(form_name, ctrl)
        Next ctrl
      ElseIf c.GetType Is GetType(Panel) OrElse c.GetType Is GetType(SplitContainer) OrElse c.GetType Is GetType(SplitterPanel) OrElse c.GetType Is GetType(TableLayoutPanel) Then
        ' These containers have no text of their own here; only their children are translated.
        For Each ctrl In c.Controls
          UpdateControl(form_name, ctrl)
        Next ctrl
      ElseIf c.GetType Is GetType(DataGridView) Then
        ' Only text box column headers are translated, keyed by the column's Name; other column
        ' types keep their headers.
        For Each dgvc In CType(c, DataGridView).Columns
          If dgvc.GetType Is GetType(DataGridViewTextBoxColumn) Then
            CType(dgvc, DataGridViewTextBoxColumn).HeaderText = UpdateLanguageOfItem(form_name & "." & dgvc.Name & ".HeaderText")
          End If
        Next dgvc
      ElseIf c.GetType Is GetType(TabControl) Then
        ' Tab pages are passed back into this method, where the TabPage branch translates their
        ' text and their children.
        For Each tp As TabPage In CType(c, TabControl).TabPages
          UpdateControl(form_name, tp)
        Next tp
      ElseIf c.GetType Is GetType(MenuStrip) OrElse c.GetType Is GetType(ContextMenuStrip) Then
        ' Menu strips pass on only ToolStripMenuItem entries; separators and other item types are
        ' skipped.
        For h = 0 To (CType(c, ToolStrip)).Items.Count - 1
          If CType(c, ToolStrip).Items(h).GetType Is GetType(ToolStripMenuItem) Then
            UpdateMenuItem(form_name, CType(c, ToolStrip).Items(h))
          End If
        Next h
      ElseIf c.GetType Is GetType(ToolStrip) Then
        ' A plain ToolStrip sends each item to the helper for its exact type; any other item type
        ' is left unchanged.
        For h = 0 To (CType(c, ToolStrip)).Items.Count - 1
          If CType(c, ToolStrip).Items(h).GetType Is GetType(ToolStripButton) Then
            UpdateButtonItem(form_name, CType(c, ToolStrip).Items(h))
          ElseIf CType(c, ToolStrip).Items(h).GetType Is GetType(ToolStripLabel) Then
            UpdateLabelItem(form_name, CType(c, ToolStrip).Items(h))
          ElseIf CType(c, ToolStrip).Items(h).GetType Is GetType(ToolStripMenuItem) Then
            UpdateMenuItem(form_name, CType(c, ToolStrip).Items(h))
          ElseIf CType(c, ToolStrip).Items(h).GetType Is GetType(ToolStripDropDownButton) Then
            UpdateDropDownButtonItem(form_name, CType(c, ToolStrip).Items(h))
          ElseIf CType(c, ToolStrip).Items(h).GetType Is GetType(ToolStripSplitButton) Then
            UpdateSplitButtonItem(form_name, CType(c, ToolStrip).Items(h))
          End If
        Next h
      End If
    End If
  End Sub

  ''' <summary>
  ''' Unlike buttons on forms, Text and ToolTipText change only when the dictionary has an entry, so
  ''' without one the designer values stay.
  ''' </summary>
  Public Sub UpdateButtonItem(ByVal form_name As String, ByRef tsb As ToolStripButton)
    Dim default_string_value As String
    Dim language_string_value As String

    Try

      default_string_value = String.Format("{0}.{1}.Text", form_name, tsb.Name)
      language_string_value = UpdateLanguageOfItem(default_string_value)
      If String.Equals(language_string_value, default_string_value) = False Then
        tsb.Text = language_string_value
      End If

      default_string_value = String.Format("{0}.{1}.ToolTipText", form_name, tsb.Name)
      language_string_value = UpdateLanguageOfItem(default_string_value)
      If String.Equals(language_string_value, default_string_value) = False Then
        tsb.ToolTipText = language_string_value
      End If

    Catch ex As Exception

      GlobalWriteError("unEdLanguage:UpdateButtonItem", ex, "", "unEd")

    End Try
  End Sub

  ''' <summary>
  ''' Uses the keys form.item.Text and form.item.ToolTipText, each applied only when a translation
  ''' was found.
  ''' </summary>
  Friend Sub UpdateLabelItem(ByVal form_name As String, ByRef tsb As ToolStripLabel)
    Dim default_string_value As String
    Dim language_string_value As String

    Try

      default_string_value = String.Format("{0}.{1}.Text", form_name, tsb.Name)
      language_string_value = UpdateLanguageOfItem(default_string_value)
      If String.Equals(language_string_value, default_string_value) = False Then
        tsb.Text = language_string_value
      End If

      default_string_value = String.Format("{0}.{1}.ToolTipText", form_name, tsb.Name)
      language_string_value = UpdateLanguageOfItem(default_string_value)
      If String.Equals(language_string_value, default_string_value) = False Then
        tsb.ToolTipText = language_string_value
      End If

    Catch ex As Exception

      GlobalWriteError("unEdLanguage:UpdateLabelItem", ex, "", "unEd")

    End Try
  End Sub

  ''' <summary>
  ''' A DONOTTRANSLATE tag keeps only this item's own text; its ToolStripMenuItem drop-down children
  ''' are still visited and translated. MDI window list entries are left untouched.
  ''' </summary>
  Public Sub UpdateMenuItem(ByVal form_name As String, ByRef tsi As ToolStripMenuItem)
    Dim i As Integer
    Dim default_string_value As String
    Dim language_string_value As String

    Try

      'If there is DONOTTRANSLATE in menu item's tag, do not translate that item
      If tsi.Tag Is Nothing OrElse tsi.Tag.ToString() <> "DONOTTRANSLATE" Then
        If tsi.IsMdiWindowListEntry = False Then
          default_string_value = form_name & "." & tsi.Name & ".Text"
          language_string_value = UpdateLanguageOfItem(default_string_value)
          If String.Equals(language_string_value, default_string_value) = False Then
            ' Translating the text also clears the tooltip, so a translated menu item shows no
            ' designer tooltip; no ToolTipText key is looked up for menu items.
            tsi.Text = language_string_value
            tsi.ToolTipText = String.Empty
          End If
        End If
      End If

      If tsi.HasDropDownItems Then
        For i = 0 To tsi.DropDownItems.Count - 1
          If tsi.DropDownItems(i).GetType Is GetType(ToolStripMenuItem) Then
            ' Recursion reaches menu items at any depth, and each one is keyed by the form name.
            UpdateMenuItem(form_name, tsi.DropDownItems(i))
          End If
        Next i
      End If

    Catch ex As Exception

      GlobalWriteError("unEdLanguage:UpdateMenuItem", ex, "", "unEd")

    End Try
  End Sub

  ''' <summary>
  ''' Has no exception handler, so a failure here propagates through UpdateControl to the caller's
  ''' handler.
  ''' </summary>
  Public Sub UpdateDropDownButtonItem(ByVal form_name As String, ByRef tsddb As ToolStripDropDownButton)
    Dim i As Integer
    Dim default_string_value As String
    Dim language_string_value As String

    default_string_value = String.Format("{0}.{1}.Text", form_name, tsddb.Name)
    language_string_value = UpdateLanguageOfItem(default_string_value)

    If String.Equals(language_string_value, default_string_value) = False Then
      tsddb.Text = language_string_value
    End If

    default_string_value = String.Format("{0}.{1}.ToolTipText", form_name, tsddb.Name)
    language_string_value = UpdateLanguageOfItem(default_string_value)
    If String.Equals(language_string_value, default_string_value) = False Then
      tsddb.ToolTipText = language_string_value
    End If

    ' Only ToolStripMenuItem children are passed on, and each of them handles its own nested
    ' drop-downs.
    If tsddb.DropDownItems IsNot Nothing AndAlso tsddb.DropDownItems.Count > 0 Then
      For i = 0 To tsddb.DropDownItems.Count - 1
        If tsddb.DropDownItems(i).GetType Is GetType(ToolStripMenuItem) Then
          UpdateMenuItem(form_name, tsddb.DropDownItems(i))
        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Works like UpdateDropDownButtonItem: text and tooltip change only when a translation is found,
  ''' then the menu item children are translated; it also has no exception handler.
  ''' </summary>
  Public Sub UpdateSplitButtonItem(ByVal form_name As String, ByRef tssb As ToolStripSplitButton)
    Dim i As Integer
    Dim default_string_value As String
    Dim language_string_value As String

    default_string_value = String.Format("{0}.{1}.Text", form_name, tssb.Name)
    language_string_value = UpdateLanguageOfItem(default_string_value)

    If String.Equals(language_string_value, default_string_value) = False Then
      tssb.Text = language_string_value
    End If

    default_string_value = String.Format("{0}.{1}.ToolTipText", form_name, tssb.Name)
    language_string_value = UpdateLanguageOfItem(default_string_value)
    If String.Equals(language_string_value, default_string_value) = False Then
      tssb.ToolTipText = language_string_value
    End If

    If tssb.DropDownItems IsNot Nothing AndAlso tssb.DropDownItems.Count > 0 Then
      For i = 0 To tssb.DropDownItems.Count - 1
        If tssb.DropDownItems(i).GetType Is GetType(ToolStripMenuItem) Then
          UpdateMenuItem(form_name, tssb.DropDownItems(i))
        End If
      Next
    End If

  End Sub

End Module
