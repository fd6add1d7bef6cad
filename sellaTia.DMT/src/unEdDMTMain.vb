' Implements the host's IPlugin entry points. RunFunction answers queries about the model held in
' sellaTiaDMTTin.ListOfPoints and ListOfTriangles. The three mouse handlers do nothing.
' RedrawBackground draws the model only while bDrawDMT is set, and only when the model overlaps
' the current zoom rectangle. RedrawForeground draws nothing.
Imports sellaTia.TypeLib

Partial Public Class unEdDMT
    Implements sellaTia.TypeLib.IPlugin

    ''' <summary>
    ''' Run function
    ''' </summary>
    ''' <param name="function_name">name of function</param>
    ''' <param name="parameters">parameters of function</param>
    ''' <returns>true - no error, function was runed</returns>
    Public Function RunFunction(ByVal function_name As String, ByVal ParamArray parameters() As Object) As Boolean Implements sellaTia.TypeLib.IPlugin.RunFunction

        Select Case function_name
            ' True only when both the point list and the triangle list are non-empty.
            Case "is_dmt"
                'returns logical true/false
                If Not sellaTiaDMTTin.ListOfPoints Is Nothing AndAlso sellaTiaDMTTin.ListOfPoints.Count > 0 _
                    AndAlso Not sellaTiaDMTTin.ListOfTriangles Is Nothing AndAlso sellaTiaDMTTin.ListOfTriangles.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Case "get_terrain_breaks"
                ' Needs a loaded model and exactly three parameters. Otherwise the case does
                ' nothing.
                If Not sellaTiaDMTTin.ListOfPoints Is Nothing AndAlso sellaTiaDMTTin.ListOfPoints.Count > 0 _
                    AndAlso Not sellaTiaDMTTin.ListOfTriangles Is Nothing AndAlso sellaTiaDMTTin.ListOfTriangles.Count > 0 _
                    AndAlso parameters.Length = 3 Then

                    ' DirectCast throws InvalidCastException on a wrong parameter type. No Try
                    ' here catches it, so the exception reaches the caller.
                    Dim P0 As unEdPoint = DirectCast(parameters(0), unEdPoint)
                    Dim Ps As unEdPoint = DirectCast(parameters(1), unEdPoint)
                    Dim ListOfTerainBreaks As List(Of unEdPoint) = DirectCast(parameters(2), List(Of unEdPoint))
                    ' The third parameter is the caller's own list, passed straight to
                    ' GetLineIntersectionsWithTriangles, so any output reaches the caller through
                    ' it.
                    sellaTiaDMTTin.GetLineIntersectionsWithTriangles(P0, Ps, ListOfTerainBreaks)
                End If

            Case Else
                ' Any unknown function name returns False.
                Return False
        End Select
    End Function

    Public Function Event_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal mode As enumWorkingMode, ByVal no_pixels_in_m As Double, ByVal coor As unEdPoint, ByVal list_of_tables As List(Of String)) As Boolean Implements sellaTia.TypeLib.IPlugin.Event_MouseDown
        ' Mouse input is ignored; all three handlers return False.
        Return False
    End Function

    Public Function Event_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal mode As enumWorkingMode, ByVal no_pixels_in_m As Double, ByVal coor As unEdPoint, ByVal list_of_tables As List(Of String)) As Boolean Implements sellaTia.TypeLib.IPlugin.Event_MouseMove
        Return False
    End Function

    Public Function Event_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal mode As enumWorkingMode, ByVal no_pixels_in_m As Double, ByVal coor As unEdPoint, ByVal list_of_tables As List(Of String)) As Boolean Implements sellaTia.TypeLib.IPlugin.Event_MouseUp
        Return False
    End Function

    ''' <summary>
    ''' Redraw canvas background
    ''' </summary>
    Public Function RedrawBackground(ByVal hDc As System.Drawing.Graphics, ByVal drawRect As Rectangle, ByVal canvasZoomRect As Rectangle, ByVal canvasMarginXY As System.Drawing.Point, ByVal canvasScaleRate As Double) As Boolean Implements sellaTia.TypeLib.IPlugin.RedrawBackground
        ' The flag is switched by the menu's "_Show" item.
        If bDrawDMT = False Then Return False
        Try
            ' The bounding-box check avoids projecting every point when the model lies wholly off
            ' screen.
            If DMTIntersectsCanvasZoomRectangle(canvasZoomRect) Then
                Me.RedrawDMT(hDc, drawRect, canvasZoomRect, canvasMarginXY, canvasScaleRate)
            End If

            ' Returns False whether or not anything was drawn.
            Return False
        Catch ex As Exception
            ' Exceptions from RedrawDMT, such as a triangle index outside the point list, are
            ' logged here rather than passed to the host.
            unEdDMTMain.GlobalWriteError("unEdDMT:RedrawBackground", ex, "")
        End Try
        Return False
    End Function

    Public Function RedrawForeground(ByVal hDc As System.Drawing.Graphics, ByVal drawRect As Rectangle, ByVal canvasZoomRect As Rectangle, ByVal canvasMarginXY As System.Drawing.Point, ByVal canvasScaleRate As Double) As Boolean Implements sellaTia.TypeLib.IPlugin.RedrawForeground
        ' Nothing is drawn in the foreground.
        Return False
    End Function
End Class
