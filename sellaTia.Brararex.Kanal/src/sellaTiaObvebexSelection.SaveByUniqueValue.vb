' Writes one file per distinct value of a chosen column in the table picked in the combo box. The
' combo index maps to a data table name and a matching feature table name. Up to ten distinct
' values are read from the table's default view. Each value becomes a filter on enabled rows, and
' the service's matching object IDs go to SaveSelection_XML or SaveSelection_MUS, depending on the
' template's extension. The file name is the template name plus the value, with invalid file-name
' characters turned into underscores.
Partial Friend Class sellaTiaObvebexSelection
    Inherits System.Windows.Forms.Form

    Private Sub SaveSelectionByUniqueValue(ByVal strFileNameTemplate As String)
        Try
            Dim strTableName As String = String.Empty
            Dim strFeatureTableName As String = String.Empty
            ' Any index other than 0 to 2 leaves strTableName empty, so nothing is written.
            Select Case cbSaveSelectionByUniqueValue_Tables.SelectedIndex
                Case 0
                    strTableName = "k_uzel"
                    strFeatureTableName = "msm_Node"
                Case 1
                    strTableName = "k_usek"
                    strFeatureTableName = "msm_Link"
                Case 2
                    strTableName = "povodi"
                    strFeatureTableName = "ms_Catchment"
            End Select
            If (strTableName.Length > 0) Then
                Dim strColumnName As String = cbSaveSelectionByUniqueValue_Columns.SelectedItem.ToString
                ' ToTable(True, column) keeps only distinct values of that column, so any filter
                ' on the default view also limits them.
                Dim dtUniqueValue As DataTable = sellaTiaObvebexMain.sellaTiaService.Table(strTableName).DataTable.DefaultView.ToTable(True, strColumnName)
                If (dtUniqueValue.Rows.Count > 0) Then
                    ' More than ten distinct values shows an error and writes no file at all.
                    If (dtUniqueValue.Rows.Count > 10) Then
                        System.Windows.Forms.MessageBox.Show("DISTINCT > 10", "ERROR", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    Dim fiFile As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strFileNameTemplate)
                    ' Drops the extension and adds an underscore, so "C:\out\sel.xml" becomes
                    ' "C:\out\sel_", and the value 5 later gives "C:\out\sel_5.xml".
                    strFileNameTemplate = System.IO.Path.Combine(fiFile.DirectoryName, String.Concat(fiFile.Name.Substring(0, fiFile.Name.Length - fiFile.Extension.Length), "_"))
                    Dim strExpressFormat As String = String.Empty
                    If sellaTiaObvebexMain.sellaTiaService.Table(strTableName).DataTable.Columns(strColumnName).DataType Is GetType(String) Then
                        strExpressFormat = String.Concat("ENABLED=True and ", strColumnName, "='{0}'")
                    Else
                        strExpressFormat = String.Concat("ENABLED=True and ", strColumnName, "={0}")
                    End If
                    Dim oIDs As List(Of String) = Nothing
                    For iRow As Integer = 0 To dtUniqueValue.Rows.Count - 1 Step 1
                        ' Invariant culture keeps number formatting consistent inside the
                        ' expression, and doubled apostrophes escape quotes within string
                        ' literals.
                        Dim strFilter As String = String.Format(strExpressFormat, Convert.ToString(dtUniqueValue.Rows(iRow).Item(0), System.Globalization.CultureInfo.InvariantCulture).Replace("'", "''"))
                        ' A null in a non-string column would give "col=", so IS NULL is used
                        ' instead.
                        If dtUniqueValue.Rows(iRow).IsNull(0) AndAlso Not strExpressFormat.EndsWith("'") Then
                            strFilter = String.Concat("ENABLED=True and ", strColumnName, " IS NULL")
                        End If
                        oIDs = sellaTiaObvebexMain.sellaTiaService.Table(strTableName).SelectObjectIDs(strFilter)
                        ' A value with no enabled rows produces no file.
                        If Not oIDs Is Nothing AndAlso oIDs.Count > 0 Then
                            Dim strFile As String = String.Concat(strFileNameTemplate, ToFileNamePart(dtUniqueValue.Rows(iRow).Item(0).ToString), fiFile.Extension)
                            If String.Equals(fiFile.Extension.ToUpper, ".XML") Then
                                SaveSelection_XML(strFile, strTableName, oIDs)
                            ElseIf String.Equals(fiFile.Extension.ToUpper, ".MUS") Then
                                SaveSelection_MUS(strFile, strFeatureTableName, oIDs)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' An exception stops the loop, and files already written are left in place.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaDataXML:SaveSelectionByUniqueValue", ex, "")
        End Try
    End Sub

    Private Function ToFileNamePart(ByVal strValue As String) As String
        For Each c As Char In System.IO.Path.GetInvalidFileNameChars()
            strValue = strValue.Replace(c, "_"c)
        Next
        Return strValue
    End Function

End Class
