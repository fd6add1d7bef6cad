' Locates a project's .mdb database, either from an .mdb path directly or from the ActiveDatabase
' element of a .mup project XML. It opens the database over OLE DB and gives ground levels to
' nodes that lack one. UpdateNodeTable loads all of msm_Node into a DataTable through an adapter
' whose UPDATE command comes from a command builder. It reads each node's position from the point
' bytes in SHAPE, asks sellaTiaDMTTin.GetZValue for the height there and writes the changes back
' with one Update call. The service and the TIN must be set up first; the connection opened here
' is closed in a Finally block.
Imports System.Data
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports sellaTia.TypeLib
''' <summary>
''' Fills missing manhole ground levels in the msm_Node table from the TIN currently held in
''' sellaTiaDMTTin.
''' </summary>
Module unEdDMTMikeUrban

    ''' <summary>
    ''' Only the extensions .MDB and .MUP, in any letter case, are routed; any other file, including
    ''' an .accdb one, does nothing.
    ''' </summary>
    Public Sub UpdateDataOfMikeUrbanProject(strFileName As String)
        Dim dbCon As OleDbConnection = Nothing

        Try
            Dim mdbFileName As String = String.Empty
            Select Case My.Computer.FileSystem.GetFileInfo(strFileName).Extension.ToUpper
                Case ".MDB"
                    mdbFileName = strFileName
                Case ".MUP"
                    mdbFileName = OpenMupFileReturnMdbName(strFileName)
            End Select
            If Not String.IsNullOrEmpty(mdbFileName) Then
                If My.Computer.FileSystem.FileExists(mdbFileName) Then
                    dbCon = GetOleDBConnection(mdbFileName)
                    If (Not dbCon Is Nothing) Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_adjust_manhole_table_data"))
                        unEdService.StartProgress()
                        Call UpdateNodeTable(dbCon)
                        unEdService.EndProgress()
                        unEdService.ClearStatus()
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDMTMikeUrban:UpdateDataOfMikeUrbanProject", ex)
        Finally
            If (Not dbCon Is Nothing) Then
                dbCon.Close()
                dbCon.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the project file is missing, its root is not MikeUrban_Project, it has
    ''' no ActiveDatabase child or reading fails. The lookup uses no namespace manager, so it finds
    ''' only a child without a namespace. Its text is joined to the project's folder with a
    ''' backslash, so "Model.mdb" is taken from the folder holding the .mup file.
    ''' </summary>
    Private Function OpenMupFileReturnMdbName(strFileName As String) As String
        OpenMupFileReturnMdbName = Nothing
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then

                Dim xmldoc = New XmlDocument()
                ' Let's do something simple create an XmlDocument object.
                ' This loads the xml from a file.
                xmldoc.Load(strFileName)

                Dim root = xmldoc.DocumentElement
                root = xmldoc.DocumentElement
                If (Not String.Equals(root.Name, "MikeUrban_Project")) Then
                    MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.prompt_not_mikeurban_project"), strFileName & vbCrLf), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    Dim xNode = root.SelectSingleNode("ActiveDatabase")
                    If Not xNode Is Nothing Then
                        OpenMupFileReturnMdbName = My.Computer.FileSystem.GetFileInfo(strFileName).DirectoryName & "\" & xNode.InnerText
                    Else
                        MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.prompt_no_mikeurban_database"), strFileName & vbCrLf), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDMTMikeUrban:OpenMupFileReturnMdbName", ex)
        End Try
    End Function

    ''' <summary>
    ''' A row is updated when GroundLevel is DBNull, is text that does not parse as a number in the
    ''' current culture, or parses to zero, and when its SHAPE holds a byte array that decodes to a
    ''' point; other rows are left unchanged. Changes are written only by the single Update after
    ''' the loop, so an exception during the loop is logged and nothing reaches the database.
    ''' </summary>
    Private Sub UpdateNodeTable(dbCon As OleDbConnection)
        Try
            Dim sDataTable As DataTable = Nothing
            Dim oleAdapter As OleDbDataAdapter = Nothing
            Call GetDataTableAdapter(dbCon, "SELECT * FROM msm_Node order by OBJECTID", sDataTable, oleAdapter)
            ' GetDataTableAdapter creates the table before anything can fail, so a failed query
            ' gives zero rows here and nothing is written.
            If sDataTable.Rows.Count > 0 Then
                'UPDATE DATA
                Dim dbl As Double = 0.0
                Dim paramPoint As unEdPoint
                Dim pr_row_update As Boolean = False
                Dim last_index_of_loopiter As Integer = sDataTable.Rows.Count - 1
                Dim last_percent As Integer = 0
                unEdService.ProgressValue(last_percent)
                For loopIter As Integer = 0 To last_index_of_loopiter
                    If CInt(100 * loopIter / (last_index_of_loopiter + 1)) <> last_percent Then
                        last_percent = CInt(100 * loopIter / (last_index_of_loopiter + 1))
                        unEdService.ProgressValue(last_percent)
                    End If
                    pr_row_update = False
                    If TypeOf sDataTable.Rows(loopIter).Item("GroundLevel") Is DBNull Then
                        pr_row_update = True
                    ElseIf (Not Double.TryParse(sDataTable.Rows(loopIter).Item("GroundLevel").ToString(), dbl)) Then
                        pr_row_update = True
                    ElseIf dbl = 0 Then
                        pr_row_update = True
                    End If
                    If pr_row_update AndAlso TypeOf sDataTable.Rows(loopIter).Item("SHAPE") Is Byte() Then
                        paramPoint = GetPointFromByteArray(CType(sDataTable.Rows(loopIter).Item("SHAPE"), Byte()))
                        ' Nothing means the bytes were not a point; such nodes, and any with a NaN
                        ' X, keep their old level.
                        If (Not paramPoint Is Nothing) AndAlso (Not Double.IsNaN(paramPoint.X)) Then
                            dbl = sellaTiaDMTTin.GetZValue(paramPoint.X, paramPoint.Y)
                            sDataTable.Rows(loopIter).Item("GroundLevel") = dbl
                        End If
                    End If
                Next

                '=============================================
                'UPDATE table msm_Node in mdb database
                oleAdapter.Update(sDataTable)
                sDataTable.Dispose()
                sDataTable = Nothing
                oleAdapter.Dispose()
                oleAdapter = Nothing
                '=============================================
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDMTMikeUrban:UpdateNodeTable", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the provider from the lower-cased text after the last dot: mdb uses Jet 4.0 and accdb
    ''' uses ACE 12.0. Any other extension, or a name with no dot after position 0, returns Nothing.
    ''' The caller owns the returned open connection and must close it.
    ''' </summary>
    Public Function GetOleDBConnection(strFileName As String) As OleDbConnection
        Dim x As Integer
        x = strFileName.LastIndexOf(".")
        If x > 0 Then
            Dim ext As String = strFileName.Substring(x + 1).ToLower
            Dim oleCon As New OleDbConnection()
            If (ext.Equals("mdb")) Then
                oleCon.ConnectionString = $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{strFileName}';"
            ElseIf (ext.Equals("accdb")) Then
                oleCon.ConnectionString = $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source='{strFileName}';"
            End If
            If (oleCon.ConnectionString.Length > 0) Then
                Try
                    oleCon.Open()
                Catch ex As Exception
                    GlobalWriteError("unEdDataADO:GetOleDBConnection", ex)
                End Try
                ' If the first provider cannot open the file, the other one is tried once, so an
                ' .mdb that Jet cannot open is retried with ACE. Errors from both attempts are
                ' logged, and Nothing is returned when neither opens.
                If (oleCon.State <> ConnectionState.Open) Then
                    'CHANGE CONNECTION STRING
                    Try
                        If oleCon.ConnectionString.Contains("Microsoft.Jet.OLEDB.4.0") Then
                            oleCon.ConnectionString = $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source='{strFileName}';"
                        ElseIf oleCon.ConnectionString.Contains("Microsoft.ACE.OLEDB.12.0") Then
                            oleCon.ConnectionString = $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{strFileName}';"
                        End If
                        oleCon.Open()
                    Catch ex As Exception
                        GlobalWriteError("unEdDataADO:GetOleDBConnection", ex)
                    End Try
                End If
                If (oleCon.State = ConnectionState.Open) Then
                    Return oleCon
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The table is created before the Try, so the caller always gets a table, empty if the query
    ''' failed. FillSchema before Fill gives the table the source's column types and primary key.
    ''' The builder derives the UPDATE from the SELECT, which needs the query to return a key or
    ''' unique column; if that fails, the error is logged and the adapter is left without an
    ''' UpdateCommand.
    ''' </summary>
    Private Sub GetDataTableAdapter(dbCon As OleDbConnection, sql As String, ByRef sDataTable As DataTable, ByRef oleAdapter As OleDbDataAdapter)
        sDataTable = New DataTable
        Try
            oleAdapter = New OleDbDataAdapter(New OleDbCommand(sql, dbCon))
            oleAdapter.FillSchema(sDataTable, SchemaType.Source)
            oleAdapter.Fill(sDataTable)

            Dim builder As OleDbCommandBuilder = New OleDbCommandBuilder(oleAdapter)
            builder.SetAllValues = False 'Determines what values will be used in an UPDATE. False (Default), value is unchanged not in SET clause
            oleAdapter.UpdateCommand = builder.GetUpdateCommand()

        Catch ex As Exception
            GlobalWriteError("unEdDMTMikeUrban:GetDataTableAdapter", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Expects a 4-byte geometry type at offset 0, then X at offset 4 and Y at offset 12 as 8-byte
    ''' doubles, all in the machine's byte order. Only type 1, a point, yields a result; any other
    ''' type returns Nothing. Bytes too short for the type read as 0 and so return Nothing, while a
    ''' missing X or Y reads as 0.
    ''' </summary>
    Private Function GetPointFromByteArray(byte_array() As Byte) As unEdPoint
        'https://en.wikipedia.org/wiki/Well-known_text_representation_of_geometry#Well-known_i.e._binary_representations

        Dim pr_point As New unEdPoint
        pr_point.X = Double.NaN
        Try
            Dim position As Integer = 0
            Dim geom_type As Integer = GetIntegerFromByteArray(position, byte_array)
            If geom_type = 1 Then
                pr_point.X = GetDoubleFromByteArray(position, byte_array)
                pr_point.Y = GetDoubleFromByteArray(position, byte_array)
                Return pr_point
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDMTMikeUrban:GetPointFromByteArray", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies 4 bytes from position into a temporary unmanaged buffer, reads them as a native-order
    ''' Integer and advances position by 4, so successive calls walk the array from offset 0 to 4
    ''' and on. The buffer is freed in Finally on every path. If fewer than 4 bytes remain, the copy
    ''' throws, the error is logged, 0 is returned and position does not move.
    ''' </summary>
    Private Function GetIntegerFromByteArray(ByRef position As Integer, byte_array() As Byte) As Integer
        Dim unmanagedPointer As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(4)
        Dim pr_integer As Integer = 0
        Try
            System.Runtime.InteropServices.Marshal.Copy(byte_array, position, unmanagedPointer, 4)
            position += 4
            pr_integer = CInt(Runtime.InteropServices.Marshal.PtrToStructure(unmanagedPointer, GetType(Integer)))
        Catch ex As Exception
            GlobalWriteError("unEdDMTMikeUrban:GetIntegerFromByteArray", ex)
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(unmanagedPointer)
        End Try
        Return pr_integer
    End Function

    ''' <summary>
    ''' Same pattern for 8 bytes read as a Double: position advances by 8, and when too few bytes
    ''' remain, 0.0 is returned with position unchanged.
    ''' </summary>
    Private Function GetDoubleFromByteArray(ByRef position As Integer, byte_array() As Byte) As Double
        Dim unmanagedPointer As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(8)
        Dim pr_double As Double = 0.0
        Try
            System.Runtime.InteropServices.Marshal.Copy(byte_array, position, unmanagedPointer, 8)
            position += 8
            pr_double = CDbl(Runtime.InteropServices.Marshal.PtrToStructure(unmanagedPointer, GetType(Double)))
        Catch ex As Exception
            GlobalWriteError("unEdDMTMikeUrban:GetDoubleFromByteArray", ex)
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(unmanagedPointer)
        End Try
        Return pr_double
    End Function

End Module
