Imports sellaTia.TypeLib

''' <summary>
''' Holds the raw records of the three files in 1-based arrays until FillTinData turns them into
''' points and triangles.
''' </summary>
Friend Class unEdDMTAtlas

    ''' <summary>
    ''' One .hrn record, 18 bytes: two bytes then four Int32. ip1 and ip2 are 1-based point numbers;
    ''' FillTinData subtracts 1.
    ''' </summary>
    Private Structure Typ_Atlas_Thr
        Dim pri As Byte
        Dim typhr As Byte
        Dim ip1 As Int32
        Dim ip2 As Int32
        Dim it1 As Int32
        Dim it2 As Int32
    End Structure

    ''' <summary>
    ''' One .trj record, 14 bytes: two bytes then three Int32 edge numbers in ih, used directly as
    ''' indexes into the edge array.
    ''' </summary>
    Private Structure Typ_Atlas_Ttr
        Dim pri As Byte
        Dim typtr As Byte
        ''' <summary>
        ''' VBFixedArray does not allocate the array; Initialize must run before ih is written.
        ''' </summary>
        <VBFixedArray(2)> Dim ih() As Int32
        Public Sub Initialize()
            ReDim ih(2)
        End Sub
    End Structure

    ''' <summary>
    ''' One .bod record, 30 bytes: two bytes, x, y and z as Double, then an Int32.
    ''' </summary>
    Private Structure Typ_Atlas_Tbo
        Dim pri As Byte
        Dim typbo As Byte
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim ukaz As Int32
    End Structure

    ''' <summary>
    ''' Element 0 of each array stays empty; records are stored from index 1, matching the 1-based
    ''' numbers in the files.
    ''' </summary>
    Private _mPoleBodu() As Typ_Atlas_Tbo = Nothing
    Private _mPoleHran() As Typ_Atlas_Thr = Nothing
    Private _mPoleTrojuhelniku() As Typ_Atlas_Ttr = Nothing

    ''' <summary>
    ''' Read files in Atlas format - BOD, HRN, TRJ
    ''' </summary>
    ''' <param name="strFileName">file name with data</param>
    ''' <returns>true - files were read</returns>
    Public Function ReadAtlasTinFilesDirectly(ByVal strFileName As String) As Boolean
        Try
            Dim FI As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
            ' Any of the three files may be chosen; the path before its extension is the common
            ' base for .bod, .hrn and .trj.
            Dim index As Integer = strFileName.LastIndexOf(FI.Extension)
            If index > -1 Then
                Dim strFilePath As String = strFileName.Substring(0, index)
                ' All three files must exist, otherwise nothing is read and False is returned.
                If My.Computer.FileSystem.FileExists(strFilePath & ".trj") _
                AndAlso My.Computer.FileSystem.FileExists(strFilePath & ".hrn") _
                AndAlso My.Computer.FileSystem.FileExists(strFilePath & ".bod") Then

                    ' AndAlso stops at the first failed read; arrays already read keep their new
                    ' data.
                    If ReadAtlasTinFile_BOD(strFilePath & ".bod") _
                    AndAlso ReadAtlasTinFile_HRN(strFilePath & ".hrn") _
                    AndAlso ReadAtlasTinFile_TRJ(strFilePath & ".trj") Then
                        Return True
                    End If
                End If

            End If
        Catch ex As Exception
            unEdDMTMain.GlobalWriteError("unEdDMTAtlas:ReadAtlasTinFilesDirectly", ex, "")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Fill data of Atlas TIN
    ''' </summary>
    ''' <param name="ListOfPoints">List of Points</param>
    ''' <param name="ListOfTriangles">List of Triangles, wchih contains vertices....</param>
    ''' <remarks>triangles contains information as vv0, vv1, vv2 - when draw it will call ListOfPoints(i).X or .Y   ....  </remarks>
    Public Sub FillTinData(ByRef ListOfPoints As List(Of unEdPoint), ByRef ListOfTriangles As List(Of sellaTiaDMTTin.cTriangle))
        Try
            ' The lists are cleared first, so a failure below leaves them empty or partly filled.
            ListOfPoints.Clear()
            ListOfTriangles.Clear()
            If Not _mPoleBodu Is Nothing Then
                Dim progress_value As Integer = 0
                Dim iMax As Integer = _mPoleBodu.Length - 1
                ' Starting at 1 skips the empty element 0; file point n becomes list index n - 1.
                For j As Integer = 1 To iMax
                    ' Example: with 4 records, j = 1 reports 25 percent.
                    progress_value = CInt(100 * j / iMax)
                    unEdDMTMain.unEdService.ProgressValue(progress_value)

                    With _mPoleBodu(j)
                        Dim p As New unEdPoint(.x, .y, .z)
                        ListOfPoints.Add(p)
                    End With
                Next
                unEdDMTMain.unEdService.EndProgress()
                ' The progress bar restarts for the triangle pass.
                unEdDMTMain.unEdService.StartProgress()

                ' Triangles are built only when both edges and triangles were read; otherwise only
                ' points are filled.
                If Not _mPoleHran Is Nothing AndAlso Not _mPoleTrojuhelniku Is Nothing Then
                    iMax = _mPoleTrojuhelniku.Length - 1
                    For j As Integer = 1 To iMax
                        progress_value = CInt(100 * j / iMax)
                        unEdDMTMain.unEdService.ProgressValue(progress_value)

                        With _mPoleTrojuhelniku(j)
                            Dim t As New sellaTiaDMTTin.cTriangle

                            ' The first edge gives two vertices; the third is the end of the
                            ' second edge not shared with the first. Example: edges (5, 8) and (8,
                            ' 12) give points 4, 7 and 11. The third edge is not needed.
                            t.vv0 = _mPoleHran(.ih(0)).ip1 - 1
                            t.vv1 = _mPoleHran(.ih(0)).ip2 - 1

                            If _mPoleHran(.ih(1)).ip2 <> _mPoleHran(.ih(0)).ip1 AndAlso _mPoleHran(.ih(1)).ip2 <> _mPoleHran(.ih(0)).ip2 Then
                                t.vv2 = _mPoleHran(.ih(1)).ip2 - 1
                            Else
                                t.vv2 = _mPoleHran(.ih(1)).ip1 - 1
                            End If

                            ListOfTriangles.Add(t)
                        End With
                    Next
                End If

            End If


        Catch ex As Exception
            unEdDMTMain.GlobalWriteError("unEdDMTAtlas:FillTinData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Read data in file .bod - points file
    ''' </summary>
    ''' <param name="strFileName">file name with data</param>
    ''' <returns>true - a file was read</returns>
    Private Function ReadAtlasTinFile_BOD(ByVal strFileName As String) As Boolean
        Try
            Dim bRead() As Byte = My.Computer.FileSystem.ReadAllBytes(strFileName)
            ' "\" divides as Integer and drops a trailing partial record; a file of fewer than 30
            ' bytes gives 0 records and False.
            Dim pocet_radek As Integer = bRead.Length \ 30
            If pocet_radek > 0 Then
                ' ReDim(n) makes n + 1 elements; 1 to n are filled.
                ReDim _mPoleBodu(pocet_radek)
                ' Each read advances position, so fields must be read in file order with no gaps.
                Dim position As Integer = 0
                Dim intPercent As Integer = 0
                For j As Integer = 1 To pocet_radek
                    intPercent = CInt(100 * j / pocet_radek)
                    unEdDMTMain.unEdService.ProgressValue(intPercent)

                    With _mPoleBodu(j)
                        .pri = GetByteFromByteArray(position, bRead)
                        .typbo = GetByteFromByteArray(position, bRead)

                        .x = GetDoubleFromByteArray(position, bRead)
                        .y = GetDoubleFromByteArray(position, bRead)
                        .z = GetDoubleFromByteArray(position, bRead)

                        .ukaz = GetIntegerFromByteArray(position, bRead)
                    End With

                Next

                Return True
            End If
        Catch ex As Exception
            unEdDMTMain.GlobalWriteError("unEdDMTAtlas:ReadAtlasTinFile_BOD", ex, "")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Read data in file .hrn - edges file
    ''' </summary>
    ''' <param name="strFileName">file name with data</param>
    ''' <returns>true - a file was read</returns>
    Private Function ReadAtlasTinFile_HRN(ByVal strFileName As String) As Boolean
        Try
            Dim bRead() As Byte = My.Computer.FileSystem.ReadAllBytes(strFileName)
            ' Same scheme with 18-byte records; fewer than 18 bytes give False.
            Dim pocet_radek As Integer = bRead.Length \ 18
            If pocet_radek > 0 Then
                ReDim _mPoleHran(pocet_radek)
                Dim position As Integer = 0
                Dim intPercent As Integer = 0
                For j As Integer = 1 To pocet_radek
                    intPercent = CInt(100 * j / pocet_radek)
                    unEdDMTMain.unEdService.ProgressValue(intPercent)

                    With _mPoleHran(j)
                        .pri = GetByteFromByteArray(position, bRead)
                        .typhr = GetByteFromByteArray(position, bRead)

                        .ip1 = GetIntegerFromByteArray(position, bRead)
                        .ip2 = GetIntegerFromByteArray(position, bRead)
                        .it1 = GetIntegerFromByteArray(position, bRead)
                        .it2 = GetIntegerFromByteArray(position, bRead)
                    End With

                Next

                Return True
            End If
        Catch ex As Exception
            unEdDMTMain.GlobalWriteError("unEdDMTAtlas:ReadAtlasTinFile_HRN", ex, "")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Read data in file .trj - triangles
    ''' </summary>
    ''' <param name="strFileName">file name with data</param>
    ''' <returns>true - a file was read</returns>
    Private Function ReadAtlasTinFile_TRJ(ByVal strFileName As String) As Boolean
        Try
            Dim bRead() As Byte = My.Computer.FileSystem.ReadAllBytes(strFileName)
            ' Same scheme with 14-byte records; fewer than 14 bytes give False.
            Dim pocet_radek As Integer = bRead.Length \ 14
            If pocet_radek > 0 Then
                ReDim _mPoleTrojuhelniku(pocet_radek)
                Dim position As Integer = 0
                Dim intPercent As Integer = 0
                For j As Integer = 1 To pocet_radek
                    intPercent = CInt(100 * j / pocet_radek)
                    unEdDMTMain.unEdService.ProgressValue(intPercent)

                    With _mPoleTrojuhelniku(j)
                        .Initialize()
                        .pri = GetByteFromByteArray(position, bRead)
                        .typtr = GetByteFromByteArray(position, bRead)

                        .ih(0) = GetIntegerFromByteArray(position, bRead)
                        .ih(1) = GetIntegerFromByteArray(position, bRead)
                        .ih(2) = GetIntegerFromByteArray(position, bRead)
                    End With

                Next

                Return True
            End If
        Catch ex As Exception
            unEdDMTMain.GlobalWriteError("unEdDMTAtlas:ReadAtlasTinFile_TRJ", ex, "")
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Get one byte from the byte array
    ''' </summary>
    ''' <param name="position">position in the array, moved past the value</param>
    ''' <param name="byte_array">source bytes</param>
    Private Function GetByteFromByteArray(ByRef position As Integer, ByVal byte_array As Byte()) As Byte
        Dim value As Byte = 0
        Try
            ' Past the end the error is logged, 0 is returned and position does not move.
            value = byte_array(position)
            position += 1
        Catch ex As Exception
            unEdDMTMain.GlobalWriteError("unEdDMTAtlas:GetByteFromByteArray", ex, "")
        End Try

        Return value
    End Function


    ''' <summary>
    ''' Get one integer value from byte array
    ''' </summary>
    ''' <param name="position">position in the array, moved past the value</param>
    ''' <param name="byte_array">source bytes</param>
    Private Function GetIntegerFromByteArray(ByRef position As Integer, ByVal byte_array As Byte()) As Integer
        ' Copies 4 bytes into unmanaged memory and reads them as Integer in the machine's byte
        ' order. On failure 0 is returned with position unchanged; Finally frees the memory in
        ' every case, also after Return.
        Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(4) 'get a memory for the value
        Dim value As Integer = 0
        Try
            System.Runtime.InteropServices.Marshal.Copy(byte_array, position, ptr, 4)

            position += 4

            value = CInt(System.Runtime.InteropServices.Marshal.PtrToStructure(ptr, GetType(Integer)))

            Return value
        Catch ex As Exception
            unEdDMTMain.GlobalWriteError("unEdDMTAtlas:GetIntegerFromByteArray", ex, "")
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Get one double value from byte array
    ''' </summary>
    ''' <param name="position">position in the array, moved past the value</param>
    ''' <param name="byte_array">source bytes</param>
    Private Function GetDoubleFromByteArray(ByRef position As Integer, ByVal byte_array As Byte()) As Double
        ' Same as GetIntegerFromByteArray, with 8 bytes read as Double.
        Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(8) 'get a memory for the value
        Dim value As Double = 0
        Try
            System.Runtime.InteropServices.Marshal.Copy(byte_array, position, ptr, 8)

            position += 8

            value = CDbl(System.Runtime.InteropServices.Marshal.PtrToStructure(ptr, GetType(Double)))

            Return value
        Catch ex As Exception
            unEdDMTMain.GlobalWriteError("unEdDMTAtlas:GetDoubleFromByteArray", ex, "")
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
        End Try

        Return value
    End Function

End Class
