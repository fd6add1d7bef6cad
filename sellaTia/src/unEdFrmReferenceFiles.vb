''' <summary>
''' Lets the user review file-based tables that have no features loaded, choose which ones to
''' reload, and point each one at a different file. It then imports the chosen files through the
''' import plugin. On load, the table collection is scanned into two dictionaries: one holds every
''' qualifying table, and the other holds only the first table for each distinct file path, whose
''' names fill the owner-drawn list. Drawing and mouse clicks share the open button's x position,
''' and clicks edit the shown entries in place. OK and Cancel only hide the form, so the caller can
''' read DialogResult and then call LoadReferenceTables while the edited entries are still held.
''' </summary>
Friend Class unEdFrmReferenceFiles
    Private hlp As System.Windows.Forms.HelpProvider

    Private Structure structReferenceFile
        Dim name As String
        Dim file_name As String
        Dim Selected As Boolean
    End Structure

    ''' <summary>
    ''' Entries shown in the list, keyed by table name, which is also the list item text; there is
    ''' at most one entry per distinct file path.
    ''' </summary>
    Private dict_of_tables As New Dictionary(Of String, structReferenceFile)
    ''' <summary>
    ''' Every qualifying table, keyed by name, with the file path read at fill time; used to
    ''' retarget all tables that share a shown entry's path.
    ''' </summary>
    Private full_dict_of_tables As New Dictionary(Of String, structReferenceFile)

    ''' <summary>
    ''' Set while drawing to the row's Right - 20 and read by the click handler for the open button
    ''' hit test; it stays 0 until a row has been drawn.
    ''' </summary>
    Private open_file_button_x As Integer = 0

    Sub New()
        ' Vyvolání Me.InitializeComponent() pro inicializaci komponent Windows Forms
        InitializeComponent()

        ' Runs after InitializeComponent so that the form's controls already exist.
        SetHelpNavigatorAttributes(hlp, Me)
    End Sub


    Private Sub unEdFrmReferenceFiles_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' upravime podle jazyka
        UpdateLanguageOfForm(Me, True)
        ' Rebuilds both dictionaries from scratch, so any edits from an earlier load are dropped.
        FillListOfReferenceTables()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
        ' The form is hidden rather than closed, so the dictionaries remain available for
        ' LoadReferenceTables.
        Me.Hide()
    End Sub
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click

        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()

    End Sub

    Private Sub lstList_MouseClick(sender As Object, e As MouseEventArgs) Handles lstList.MouseClick

        Try

            If lstList.Items.Count > 0 Then
                If lstList.SelectedIndex > -1 Then
                    Dim itemHeight As Integer = lstList.ItemHeight
                    ' Vertical gap above and below the 16-pixel icons, matching the offset used
                    ' when drawing; an ItemHeight of 20 gives 2.
                    Dim iconMargin As Integer = (lstList.ItemHeight - 16) / 2
                    Dim itemIndex As Integer = e.Location.Y / itemHeight
                    ' The "/" operator yields a Double that the assignment rounds, so this line
                    ' turns the result into a floor. With ItemHeight 20 and Y 35, 1.75 rounds to
                    ' 2, and since 2*20=40 exceeds 35 the row becomes 1, which makes offsetInRow
                    ' 15.
                    If itemIndex * itemHeight > e.Location.Y Then itemIndex -= 1
                    Dim offsetInRow As Integer = e.Location.Y - itemIndex * itemHeight

                    ' Accepts only clicks inside the icon band of the row that is currently
                    ' selected; with the numbers above, 2 < 15 < 18 passes.
                    If iconMargin < offsetInRow And offsetInRow < lstList.ItemHeight - iconMargin AndAlso lstList.TopIndex + itemIndex = lstList.SelectedIndex Then
                        ' The checkbox icon is drawn from Left + 5 and is 16 pixels wide.
                        If e.Location.X > 5 And e.Location.X < 21 Then
                            ' The row under the mouse is the selected row (checked above), so the
                            ' selected row is used.
                            Dim reference_file As structReferenceFile = dict_of_tables.Item(lstList.Items.Item(lstList.SelectedIndex).ToString)
                            ' The structure is a value copy, so the changed copy must be written
                            ' back to the dictionary on the next line or the toggle is lost.
                            reference_file.Selected = Not reference_file.Selected
                            dict_of_tables.Item(lstList.Items.Item(lstList.SelectedIndex).ToString) = reference_file
                            lstList.Refresh()
                        ElseIf e.Location.X > open_file_button_x And e.Location.X < open_file_button_x + 16 Then
                            Dim paths As System.Collections.Generic.List(Of String) = Nothing
                            ' Opens the dialog at the entry's current path; a cancelled dialog
                            ' returns Nothing and leaves the entry unchanged.
                            paths = ShowOpenFileDialogue(OpenFileDialogType.OpenVectorDataset, UpdateLanguageOfItem("unEdFrmReferenceFiles.find_file"), False, True, dict_of_tables.Item(lstList.Items.Item(lstList.SelectedIndex).ToString).file_name)
                            If paths IsNot Nothing Then
                                ' Only a single chosen file replaces the stored path.
                                If paths.Count = 1 Then
                                    Dim reference_file As structReferenceFile = dict_of_tables.Item(lstList.Items.Item(lstList.SelectedIndex).ToString)
                                    reference_file.file_name = paths.Item(0)
                                    dict_of_tables.Item(lstList.Items.Item(lstList.SelectedIndex).ToString) = reference_file
                                    lstList.Refresh()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmReferenceFiles:lstList_MouseUp", ex, "", "unEd")
        End Try

    End Sub

    Private Sub lstList_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lstList.DrawItem
        ' A negative index occurs when the list has no real item to draw.
        If e.Index < 0 Then Exit Sub

        Try

            e.DrawBackground()

            Dim rectangle As RectangleF = e.Bounds
            rectangle.Inflate(-1, -1)
            e.Graphics.FillRectangle(Brushes.White, rectangle)
            Dim helpPoint As Point
            ' Looks up the entry by the list text, which FillListOfReferenceTables always adds as
            ' a key of dict_of_tables.
            If dict_of_tables(lstList.Items(e.Index).ToString).Selected Then
                ' The point from dBmpPublic is the top-left of a 15x15 region in the shared bitmap
                ' hBmpPublic, and that region is copied onto the row.
                helpPoint = dBmpPublic("check1")
            Else
                helpPoint = dBmpPublic("check2")
            End If
            Dim helpRectangle As New RectangleF
            helpRectangle = RectangleF.FromLTRB(helpPoint.X, helpPoint.Y, helpPoint.X + 15, helpPoint.Y + 15)
            e.Graphics.DrawImage(hBmpPublic, e.Bounds.Left + 5, e.Bounds.Top + ((lstList.ItemHeight - 16) / 2), helpRectangle, GraphicsUnit.Pixel)

            Dim text As String = dict_of_tables(lstList.Items(e.Index).ToString).file_name
            If text.Length > 0 Then
                Dim size As SizeF = e.Graphics.MeasureString(text, Font)
                ' The text spans from just past the checkbox to 25 pixels before the right edge,
                ' leaving room for the open button; EllipsisPath shortens long paths in the
                ' middle.
                helpRectangle = RectangleF.FromLTRB(e.Bounds.Left + 25, e.Bounds.Top + 2, e.Bounds.Right - 25, e.Bounds.Top + 2 + size.Height)
                Using sf As New StringFormat
                    sf.Trimming = StringTrimming.EllipsisPath
                    e.Graphics.DrawString(text, Font, Brushes.Black, helpRectangle, sf)
                End Using
            End If

            helpPoint = dBmpPublic("open")
            helpRectangle = RectangleF.FromLTRB(helpPoint.X, helpPoint.Y, helpPoint.X + 15, helpPoint.Y + 15)
            ' Stored for the click handler; since all rows have the same width, the value from any
            ' row matches.
            open_file_button_x = e.Bounds.Right - 20
            e.Graphics.DrawImage(hBmpPublic, open_file_button_x, e.Bounds.Top + ((lstList.ItemHeight - 16) / 2), helpRectangle, GraphicsUnit.Pixel)

            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then e.DrawFocusRectangle()
        Catch ex As Exception
            GlobalWriteError("unEdFrmReferenceFiles:lstList_DrawItem", ex, "", "unEd")
        End Try

    End Sub

    Private Sub FillListOfReferenceTables()
        Try

            full_dict_of_tables.Clear()
            dict_of_tables.Clear()

            lstList.Items.Clear()

            Dim add_file As Boolean = True
            For Each item In objTables
                ' Only file-based tables that have no features yet qualify.
                If objTables.Item(item.Value.Name).DataSourceType = TypeLib.enumDataSourceType.FILE AndAlso objTables.Item(item.Value.Name).Features.Count = 0 Then
                    Dim reference_file As New structReferenceFile
                    reference_file.name = item.Value.Name
                    reference_file.file_name = item.Value.DataSourceName
                    ' Every entry starts checked.
                    reference_file.Selected = True
                    ' A repeated name throws here; the Catch logs it, and the rest of the scan is
                    ' skipped.
                    full_dict_of_tables.Add(item.Value.Name, reference_file)

                    add_file = True
                    If dict_of_tables.Count > 0 Then
                        For Each obj In dict_of_tables
                            ' The comparison is case-sensitive and ordinal, so paths that differ
                            ' only in case are listed separately.
                            If String.Equals(obj.Value.file_name, reference_file.file_name) Then
                                add_file = False
                                Exit For
                            End If
                        Next
                    End If

                    If add_file Then
                        dict_of_tables.Add(item.Value.Name, reference_file)
                        lstList.Items.Add(item.Value.Name)
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdFrmReferenceFiles:FillListOfReferenceTables", ex, "", "unEd")
        End Try
    End Sub


    Public Sub LoadReferenceTables()
        Try

            ' There is nothing to do if no table qualified or the form never loaded.
            If dict_of_tables.Count > 0 Then
                Dim im_plugin As TypeLib.IPlugin = Nothing
                For i = 0 To ListOfPlugins.Count - 1 Step 1
                    ' Without the import plugin, the method returns without changing or importing
                    ' anything.
                    If ListOfPlugins(i).AssemblyName.Equals("sellaTia.Import.dll") Then
                        im_plugin = ListOfPlugins(i)
                        Exit For
                    End If
                Next

                If im_plugin IsNot Nothing Then
                    Dim last_name As String = String.Empty
                    For Each items In dict_of_tables
                        If items.Value.Selected Then

                            ' This is the shown table's path before the edit is applied.
                            last_name = objTables.Item(items.Key).DataSourceName

                            For Each item In full_dict_of_tables
                                ' Retargets every table read from the old path, including the
                                ' shown one, so tables hidden as duplicates follow the edit.
                                If String.Equals(item.Value.file_name, last_name) Then
                                    objTables.Item(item.Key).DataSourceName = items.Value.file_name
                                End If
                            Next

                            ' Imports the edited path once per selected entry; unchecked entries
                            ' keep their old paths and are not imported.
                            im_plugin.RunFunction("IMPORT", items.Value.file_name, TypeLib.enumDataSourceType.FILE, False)
                            System.Threading.Thread.Sleep(100)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmReferenceFiles:LoadReferenceTables", ex, "", "unEd")
        End Try

    End Sub
End Class
