' Loads 3D triangles from a shapefile into the point and triangle lists shared through
' sellaTiaDMTTin. OpenSHPFile walks every shape of a PolygonZ or PolyLineZ file and reports
' percent progress. It hands each read object to ReadTriangleFromShapeFile, which turns the
' object's first three vertices into a triangle. GetVertexIndex merges repeated vertices, so
' triangles hold indexes into ListOfPoints instead of coordinates. Each read object is freed after
' use, and exceptions are logged rather than raised.
Imports System.Runtime.InteropServices

Module sellaTiaDMTSHP
#Region "Public Functions"
	Public Sub OpenSHPFile(ByVal pszShapeFile As String)
		Try
			Dim pszAccess As String = "rb"
			Dim hSHP As IntPtr = ShapeLib.SHPOpen(pszShapeFile, pszAccess)
			Dim nShapeType As ShapeLib.ShapeType = ShapeLib.ShapeType.Point
			Dim adfMinBound(3) As Double
			Dim adfMaxBound(3) As Double
			Dim nEntities As Integer = 0
			ShapeLib.SHPGetInfo(hSHP, nEntities, nShapeType, adfMinBound, adfMaxBound)
			If nEntities > 0 Then
				' Other shape types add nothing. The decrement makes the inclusive For loop run
				' over indexes 0 to count-1.
				If nShapeType = ShapeLib.ShapeType.PolygonZ OrElse nShapeType = ShapeLib.ShapeType.PolyLineZ Then
					nEntities = nEntities - 1
					Dim nProgressvalue As Integer = 0
					unEdDMTMain.unEdService.ProgressValue(nProgressvalue)
					For iFeat As Integer = 0 To nEntities
						' Progress is sent only when the rounded percent changes. For example,
						' with 200 shapes, iFeat 100 gives 50.
						If CInt((100 * iFeat) / (nEntities + 1)) <> nProgressvalue Then
							nProgressvalue = CInt((100 * iFeat) / (nEntities + 1))
							unEdDMTMain.unEdService.ProgressValue(nProgressvalue)
						End If
						Dim hSHPO As IntPtr = ShapeLib.SHPReadObject(hSHP, iFeat)
						ReadTriangleFromShapeFile(hSHPO)
						ShapeLib.SHPDestroyObject(hSHPO)
					Next

				End If
			End If
			ShapeLib.SHPClose(hSHP)
		Catch ex As Exception
			unEdDMTMain.GlobalWriteError("sellaTiaDMTSHP:OpenSHPFile", ex, "")
		End Try
	End Sub
#End Region

#Region "Private Functions"
	Private Sub ReadTriangleFromShapeFile(ByVal hSHPO As IntPtr)
		Try
			Dim oSHPO As ShapeLib.SHPObject = DirectCast(Marshal.PtrToStructure(hSHPO, GetType(ShapeLib.SHPObject)), ShapeLib.SHPObject)
			' Shapes with fewer than three vertices add nothing. Vertices after the third are
			' copied but never used.
			If oSHPO.nVertices < 3 Then Return
			Dim nCount As Integer = oSHPO.nVertices - 1
			Dim X(nCount) As Double
			Dim Y(nCount) As Double
			Dim Z(nCount) As Double
			Marshal.Copy(oSHPO.padfX, X, 0, oSHPO.nVertices)
			Marshal.Copy(oSHPO.padfY, Y, 0, oSHPO.nVertices)
			' When the shape has no Z data, every Z stays zero.
			If oSHPO.padfZ <> IntPtr.Zero Then Marshal.Copy(oSHPO.padfZ, Z, 0, oSHPO.nVertices)
			Dim oT As New sellaTiaDMTTin.cTriangle
			oT.vv0 = GetVertexIndex(X(0), Y(0), Z(0))
			oT.vv1 = GetVertexIndex(X(1), Y(1), Z(1))
			oT.vv2 = GetVertexIndex(X(2), Y(2), Z(2))
			sellaTiaDMTTin.ListOfTriangles.Add(oT)
		Catch ex As Exception
			unEdDMTMain.GlobalWriteError("sellaTiaDMTSHP:FillGraphicObjectFromShapeFile", ex, "")
		End Try
	End Sub
	Private Function GetVertexIndex(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Integer
		Dim oP As sellaTia.TypeLib.unEdPoint = Nothing
		Dim nPointIndex As Integer = 0
		oP = New sellaTia.TypeLib.unEdPoint(x, y, z)
		' IndexOf scans the whole list, so each lookup grows with the point count. A point already
		' present by Equals keeps its earlier index; otherwise it is appended at Count-1.
		nPointIndex = sellaTiaDMTTin.ListOfPoints.IndexOf(oP)
		If nPointIndex < 0 Then
			sellaTiaDMTTin.ListOfPoints.Add(oP)
			nPointIndex = sellaTiaDMTTin.ListOfPoints.Count - 1
		End If
		Return nPointIndex
	End Function
#End Region

End Module
