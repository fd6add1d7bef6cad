''' <summary>
''' Contains functions for global any Table
''' </summary>
Module unEdDataRelation
    ''' <summary>
    ''' Lấy giá trị index
    ''' </summary>
    ''' <param name="table_name"></param>
    ''' <param name="column_name"></param>
    ''' <returns></returns>
    Public Function GetDataRelationIndex(ByVal table_name As String, ByVal column_name As String) As Integer
        ' -1 means no relation matches this table and column. It is also returned when the
        ' search throws.
        Dim iIndex As Integer = -1
        Try
            If objDataRelations.Count > 0 Then
                For i As Integer = 0 To objDataRelations.Count - 1
                    ' The comparison is ordinal and case-sensitive. If several relations share
                    ' the same table and column, the first one wins.
                    If String.Equals(objDataRelations(i).src_table, table_name) AndAlso String.Equals(objDataRelations(i).src_column, column_name) Then
                        iIndex = i
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataRelation:GetDataRelationIndex", ex, "", "unEd")
        End Try
        Return iIndex
    End Function

    ''' <summary>
    ''' Lấy giá trị hiển thị
    ''' </summary>
    ''' <param name="index">Chỉ số của quy tắc quan hệ trong <c>objDataRelations</c> cần xử lý.</param>
    ''' <param name="rel_value">Giá trị tham chiếu (khóa) dùng để tìm kiếm trong bảng quan hệ.</param>
    ''' <returns>
    ''' Trả về <c>Object</c> là giá trị của cột hiển thị (<c>show_column</c>) nếu tìm thấy duy nhất một kết quả.
    ''' Trả về <c>Nothing</c> nếu không tìm thấy kết quả hoặc tìm thấy nhiều hơn một kết quả khớp.
    ''' </returns>
    ''' <remarks>
    ''' Hàm này truy vấn bảng gốc: src_table được quy chiếu bởi index
    ''' Lookup field: rel_table
    ''' rel_column
    ''' Write field: show_column
    ''' </remarks>
    Public Function GetDataRelationValue(ByVal index As Integer, ByVal rel_value As Object) As Object
        ' This stays Nothing on every failure path, because those failures throw and are
        ' logged below. That includes a Nothing rel_value, a bad index or an unknown
        ' rel_table.
        Dim pic_value As Object = Nothing
        Try
            ' Lấy bảng nguồn để kiểm tra kiểu dữ liệu của cột rel_column
            ' objDataRelations(index).src_table is dataSources (table)
            Dim dt_data = objTables(objDataRelations(index).rel_table).DataTable
            Dim col_value As String = objDataRelations(index).rel_column ' objDataRelations.rel_column is column on dataSources lookup Value
            Dim col_show As String = objDataRelations(index).show_column ' objDataRelations.show_column is column on dataSources need to write to src_table
            Dim rel As EnumerableRowCollection(Of String) = Nothing
            ' So sánh giá trị rel_value với giá trị của cột rel_column dưới bảng rel_table
            If rel_value.GetType Is GetType(String) Then
                ' A string key that does not parse for an Integer or Long column throws
                ' FormatException, which is logged and yields Nothing.
                If dt_data.Columns(col_value).DataType Is GetType(String) Then
                    ' Kiểu giá trị string hoặc có kiểu dữ liệu là string
                    rel = From data As DataRow In dt_data Where data.Field(Of String)(col_value) = CStr(rel_value) Select data.Field(Of String)(col_show)
                ElseIf dt_data.Columns(col_value).DataType Is GetType(Integer) Then
                    ' Kiểu giá trị string hoặc có kiểu dữ liệu là integer
                    rel = From data As DataRow In dt_data Where data.Field(Of Integer)(col_value) = Integer.Parse(CStr(rel_value)) Select data.Field(Of String)(col_show)
                ElseIf dt_data.Columns(col_value).DataType Is GetType(Long) Then
                    ' Kiểu giá trị string hoặc có kiểu dữ liệu là long
                    rel = From data As DataRow In dt_data Where data.Field(Of Long)(col_value) = Long.Parse(CStr(rel_value)) Select data.Field(Of String)(col_show)
                Else
                    Dim key As Object = System.ComponentModel.TypeDescriptor.GetConverter(dt_data.Columns(col_value).DataType).ConvertFromString(CStr(rel_value))
                    rel = From data As DataRow In dt_data Where Object.Equals(data(col_value), key) Select data.Field(Of String)(col_show)
                End If
            Else
                ' CInt and CLng round non-integral numbers to even, so 2.5 matches key 2 and
                ' 3.5 matches key 4.
                If dt_data.Columns(col_value).DataType Is GetType(String) Then
                    ' Kiểu giá trị khác string hoặc có kiểu dữ liệu là string
                    rel = From data As DataRow In dt_data Where data.Field(Of String)(col_value) = CStr(rel_value) Select data.Field(Of String)(col_show)
                ElseIf dt_data.Columns(col_value).DataType Is GetType(Integer) Then
                    ' Kiểu giá trị khác string hoặc có kiểu dữ liệu là integer
                    rel = From data As DataRow In dt_data Where data.Field(Of Integer)(col_value) = CInt(rel_value) Select data.Field(Of String)(col_show)
                ElseIf dt_data.Columns(col_value).DataType Is GetType(Long) Then
                    ' Kiểu giá trị khác string hoặc có kiểu dữ liệu là long
                    rel = From data As DataRow In dt_data Where data.Field(Of Long)(col_value) = CLng(rel_value) Select data.Field(Of String)(col_show)
                Else
                    Dim key As Object = Convert.ChangeType(rel_value, dt_data.Columns(col_value).DataType)
                    rel = From data As DataRow In dt_data Where Object.Equals(data(col_value), key) Select data.Field(Of String)(col_show)
                End If
            End If
            ' The query is deferred and runs here. A DBNull in an Integer or Long key column
            ' makes Field throw during the scan. Zero or duplicate matches leave Nothing.
            If rel.Count = 1 Then
                ' Indexing the result runs the query a second time.
                pic_value = rel(0)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataRelation:GetDataRelationValue", ex, "", "unEd")
        End Try
        Return pic_value
    End Function
End Module
