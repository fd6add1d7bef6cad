''' <summary>
''' The helpers that every part keeps in its own Main module, for sellaTiaWMSServer.
''' </summary>
Module sellaTiaWMSMain

    ''' <summary>
    ''' A missing node, a node without attributes and an absent attribute all give String.Empty.
    ''' </summary>
    Friend Function GetElementAttributeValue(ByVal root As Xml.XmlNode, ByVal strAttributeName As String) As String
        Try
            If root IsNot Nothing AndAlso root.Attributes.Count > 0 Then
                Dim attr As Xml.XmlAttribute = root.Attributes(strAttributeName)
                If attr IsNot Nothing Then Return attr.Value
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaWMSMain:GetElementAttributeValue", ex, "")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' For numbers, the culture's decimal separator becomes ".".
    ''' </summary>
    Friend Function GetSQLFormOfNumber(obj As Object) As String
        Dim strResult As String = String.Empty
        Try
            strResult = obj.ToString()
            If IsNumeric(obj) Then
                Dim strDecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                If strResult.Contains(strDecimalSeparator) Then strResult = strResult.Replace(strDecimalSeparator, ".")
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaWMSMain:GetSQLFormOfNumber", ex)
        End Try
        Return strResult
    End Function

    ''' <summary>
    ''' This part holds no link to the main program's service, so errors go to the trace listeners.
    ''' </summary>
    Friend Sub GlobalWriteError(ProcedureName As String, ex As Exception, Optional AddInfo As String = "")
        System.Diagnostics.Trace.TraceError("sellaTia.WMS {0}: {1} {2}", ProcedureName, ex.Message, AddInfo)
    End Sub

End Module
