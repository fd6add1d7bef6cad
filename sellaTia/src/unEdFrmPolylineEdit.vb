''' <summary>
''' A form that edits one segment of an edge feature's polyline at a time, working on a private copy
''' of the feature's graphic object. Callers set TableName first and then FeatureIndex, because the
''' FeatureIndex setter reads the table name and builds the working copy. FillDialogue lists the
''' segments, and selecting one shows its end points, its length and its turn angle. Apply runs the
''' updater for the checked radio button, copies the working object back into the stored feature,
''' redraws the main window and restores the selection.
''' </summary>
Public Class unEdFrmPolylineEdit

    '*********************************************************************************
    '*
    '*  Internal class variables
    '*
    '*********************************************************************************
    Private m_TableName As String = String.Empty        ' Name of layer which contains geometry
    ''' <summary>
    ''' Used only together with m_TableName to find the feature in objTables. -1 until FeatureIndex
    ''' is set.
    ''' </summary>
    Private m_FeatureIndex As Integer = -1              ' Index of edited line feature
    ''' <summary>
    ''' The working copy that every edit changes. The stored feature changes only when
    ''' cmdApply_Click copies this back. Nothing means there is no valid edge feature to edit.
    ''' </summary>
    Private m_EdgeGraphicObject As TypeLib.IGraphicObject = Nothing

    '*********************************************************************************
    '*
    '*  Properties
    '*
    '*********************************************************************************
    Public Property TableName() As String
        Get
            Return m_TableName
        End Get
        Set(ByVal value As String)
            m_TableName = value
            ' A new table name voids the working copy, so FeatureIndex has to be set again
            ' afterwards to reload it.
            m_EdgeGraphicObject = Nothing
        End Set
    End Property

    Public Property FeatureIndex() As Integer
        Get
            Return m_FeatureIndex
        End Get
        Set(ByVal value As Integer)
            m_FeatureIndex = value

            ' Check object parameters
            Dim ObjectExists As Boolean = False
            ' A copy is built only for a non-empty name found in objTables whose layer holds Edge
            ' features and whose indexed feature exists.
            If (m_TableName.Length > 0) AndAlso _
               (objTables.ContainsKey(m_TableName) = True) AndAlso _
               (objTables(m_TableName).FeatureType = sellaTia.TypeLib.enumFeatureType.Edge) AndAlso _
               (Not (objTables(m_TableName).Features(m_FeatureIndex) Is Nothing)) Then
                ObjectExists = True
            End If
            'Update graphic object
            If ObjectExists = True Then
                ' The copy has the same graphic type as the source and its contents copied in, so
                ' edits stay off the stored feature until Apply.
                m_EdgeGraphicObject = New clsGraphicObject(objTables(m_TableName).Features(m_FeatureIndex).GraphicObject.Type)
                m_EdgeGraphicObject.Copy(objTables(m_TableName).Features(m_FeatureIndex).GraphicObject)
            Else
                m_EdgeGraphicObject = Nothing
            End If
            'Update form dialogues
            FillDialogue()
        End Set
    End Property


    '*********************************************************************************
    '*
    '*  Form
    '*
    '*********************************************************************************
    Private Sub unEdFrmPolylineEdit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me, True)
    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ' With no working copy, Apply skips the write-back and only refreshes the list.
            If m_EdgeGraphicObject Is Nothing = False Then
                ' Update graphicObject and blank graphicobject
                If rbStartCoor.Checked = True Then UpdateStartCoor()
                ' The radio buttons pick which single group of fields is applied: start point, end
                ' point, or length and angle.
                If rbEndCoor.Checked = True Then UpdateEndCoor()
                If rbAttrib.Checked = True Then UpdateAttrib()

                Dim GraphicObj As TypeLib.IGraphicObject = objTables(m_TableName).Features(m_FeatureIndex).GraphicObject
                ' The working copy's contents are copied into the feature's own graphic object,
                ' and that object is assigned back to the feature.
                GraphicObj.Copy(m_EdgeGraphicObject)
                objTables(m_TableName).Features(m_FeatureIndex).GraphicObject = GraphicObj
                ' The main MDI window is found by its form name and told to redraw, so the edited
                ' line shows at once.
                CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll()
            End If

            ' Update dialogue
            Dim SelectedIndex As Integer = lstVertexes.SelectedIndex
            FillDialogue()
            ' FillDialogue always resets the selection to the first segment, so the segment the
            ' user was editing is selected again here.
            lstVertexes.SelectedIndex = SelectedIndex
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPolylineEdit:cmdApply_Click", ex)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lstVertexes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstVertexes.SelectedIndexChanged
        If lstVertexes.SelectedIndex > -1 Then
            Dim LineLength As Double, PreviousAzimuth As Double, NewAzimuth As Double, NewAngle As Double
            '------- Starting point coordinate
            Dim Pt As TypeLib.unEdPoint = m_EdgeGraphicObject.Vertexes(lstVertexes.SelectedIndex)
            ' "#0.0##" shows between one and three decimals, for example 12.5 or 12.346.
            txtStartX.Text = Pt.X.ToString("#0.0##")
            txtStartY.Text = Pt.Y.ToString("#0.0##")
            txtStartZ.Text = Pt.Z.ToString("#0.0##")
            Pt = Nothing

            '------- Ending point coordinate
            Pt = m_EdgeGraphicObject.Vertexes(lstVertexes.SelectedIndex + 1)
            txtEndX.Text = Pt.X.ToString("#0.0##")
            txtEndY.Text = Pt.Y.ToString("#0.0##")
            txtEndZ.Text = Pt.Z.ToString("#0.0##")
            Pt = Nothing


            '------- length/Angle
            LineLength = PointToPointDistance(m_EdgeGraphicObject.Vertexes(lstVertexes.SelectedIndex), m_EdgeGraphicObject.Vertexes(lstVertexes.SelectedIndex + 1), False)
            txtLength.Text = LineLength.ToString("#0.0##")

            ' Calculation of angle difference
            PreviousAzimuth = 0
            ' The first segment has no previous segment, so its reference azimuth is 0.
            If lstVertexes.SelectedIndex = 0 Then
                PreviousAzimuth = 0
            Else
                PreviousAzimuth = AngleOfLine(m_EdgeGraphicObject.Vertexes, lstVertexes.SelectedIndex - 1, False)
            End If
            ' Negative azimuths are moved into 0–360 so the two directions can be subtracted
            ' directly.
            If PreviousAzimuth < 0 Then PreviousAzimuth += 360

            NewAzimuth = 0
            NewAzimuth = AngleOfLine(m_EdgeGraphicObject.Vertexes, lstVertexes.SelectedIndex, False)
            If NewAzimuth < 0 Then NewAzimuth += 360

            If lstVertexes.SelectedIndex = 0 Then
                NewAngle = NewAzimuth + 180
            Else
                ' The turn angle between consecutive segments. For example, a previous azimuth of
                ' 90 and a new one of 0 give 0-90+180 = 90. A first segment with azimuth 30 gives
                ' 210.
                NewAngle = NewAzimuth - PreviousAzimuth + 180
            End If
            ' Wraps the angle into 0–360. For example, 0-350+180 = -170 becomes 190.
            If NewAngle < 0 Then NewAngle += 360
            If NewAngle > 360 Then NewAngle -= 360
            ' Rounding to one decimal matches the comparison in UpdateAttrib, so an unchanged
            ' angle does not move the vertex.
            nudAngle.Value = CDec(Math.Round(NewAngle, 1))
        End If
    End Sub

    Private Sub FillDialogue()
        If m_EdgeGraphicObject Is Nothing = False Then
            lstVertexes.Items.Clear()
            ' A polyline with n vertices has n-1 segments, so the loop stops at the second-to-last
            ' vertex. Entries are numbered from 1.
            For iPoint As Integer = 0 To m_EdgeGraphicObject.Vertexes.Count - 2
                lstVertexes.Items.Add(String.Format("{0}. {1:#0.0##},{2:#0.0##} -> {3:#0.0##},{4:#0.0##}", iPoint + 1, m_EdgeGraphicObject.Vertexes(iPoint).X, m_EdgeGraphicObject.Vertexes(iPoint).Y, m_EdgeGraphicObject.Vertexes(iPoint + 1).X, m_EdgeGraphicObject.Vertexes(iPoint + 1).Y))
            Next
            ' Selecting the first entry raises SelectedIndexChanged, which fills the coordinate,
            ' length and angle fields.
            lstVertexes.SelectedIndex = 0
        End If
    End Sub

    Private Sub UpdateStartCoor()
        If lstVertexes.SelectedIndex > -1 Then
            Dim VertexList As List(Of TypeLib.unEdPoint) = m_EdgeGraphicObject.Vertexes
            Dim Pt As TypeLib.unEdPoint = VertexList(lstVertexes.SelectedIndex)
            Dim dNumber As Double = 0
            ' A field that does not parse leaves that coordinate unchanged. Only the fields that
            ' parse are applied.
            If Double.TryParse(txtStartX.Text, dNumber) = True Then Pt.X = dNumber
            If Double.TryParse(txtStartY.Text, dNumber) = True Then Pt.Y = dNumber
            If Double.TryParse(txtStartZ.Text, dNumber) = True Then Pt.Z = dNumber
            ' The point is written back into the list and the list is assigned back to Vertexes,
            ' so the change reaches the working copy whether or not Vertexes hands out the live
            ' list.
            VertexList(lstVertexes.SelectedIndex) = Pt
            m_EdgeGraphicObject.Vertexes = VertexList
        End If
    End Sub

    Private Sub UpdateEndCoor()
        If lstVertexes.SelectedIndex > -1 Then
            Dim VertexList As List(Of TypeLib.unEdPoint) = m_EdgeGraphicObject.Vertexes
            ' The end point of segment i is vertex i+1. This is also the start of the next
            ' segment, so that segment changes too.
            Dim Pt As TypeLib.unEdPoint = VertexList(lstVertexes.SelectedIndex + 1)
            Dim dNumber As Double = 0
            If Double.TryParse(txtEndX.Text, dNumber) = True Then Pt.X = dNumber
            If Double.TryParse(txtEndY.Text, dNumber) = True Then Pt.Y = dNumber
            If Double.TryParse(txtEndZ.Text, dNumber) = True Then Pt.Z = dNumber
            VertexList(lstVertexes.SelectedIndex + 1) = Pt
            m_EdgeGraphicObject.Vertexes = VertexList
        End If
    End Sub

    Private Sub UpdateAttrib()
        If lstVertexes.SelectedIndex > -1 Then
            Dim NewEndVertex As TypeLib.unEdPoint = Nothing
            Dim VertexList As List(Of TypeLib.unEdPoint) = m_EdgeGraphicObject.Vertexes
            ' length/Angle
            Dim LineLength As Double = PointToPointDistance(VertexList(lstVertexes.SelectedIndex), VertexList(lstVertexes.SelectedIndex + 1), False)

            ' Calculation of angle difference
            Dim PrevAzimuth As Double = 0
            If lstVertexes.SelectedIndex = 0 Then
                PrevAzimuth = 0
            Else
                PrevAzimuth = AngleOfLine(VertexList, lstVertexes.SelectedIndex - 1, False)
            End If
            If PrevAzimuth < 0 Then PrevAzimuth += 360

            Dim NewAzimuth As Double = 0
            NewAzimuth = AngleOfLine(VertexList, lstVertexes.SelectedIndex, False)
            If NewAzimuth < 0 Then NewAzimuth += 360


            '----------- Line length
            Dim DialogueNumber As Double = 0
            If Double.TryParse(txtLength.Text, DialogueNumber) = True Then
                ' Compared at two decimals, so a field still showing the displayed length does not
                ' count as a change.
                If Math.Round(DialogueNumber, 2) <> Math.Round(LineLength, 2) Then
                    LineLength = DialogueNumber

                    ' The start vertex stays fixed. Only the end vertex is replaced, at the typed
                    ' length along the segment.
                    NewEndVertex = LineTrimOrExtend(VertexList(lstVertexes.SelectedIndex), _
                                                    VertexList(lstVertexes.SelectedIndex + 1), _
                                                    LineLength)
                    VertexList(lstVertexes.SelectedIndex + 1) = NewEndVertex
                End If
            End If


            '----------- Line angle
            Dim DialogueAngle As Double = 0
            If Double.TryParse(nudAngle.Value.ToString, DialogueAngle) = True Then

                Dim NewAngle As Double = 0
                If lstVertexes.SelectedIndex = 0 Then
                    NewAngle = NewAzimuth + 180
                Else
                    NewAngle = NewAzimuth - PrevAzimuth + 180
                End If
                If NewAngle < 0 Then NewAngle += 360
                If NewAngle > 360 Then NewAngle -= 360

                ' The vertex moves only if the spinner differs from the computed angle at one
                ' decimal.
                If Math.Round(DialogueAngle, 1) <> Math.Round(NewAngle, 1) Then
                    If lstVertexes.SelectedIndex = 0 Then
                        DialogueAngle = (DialogueAngle - 180) * Math.PI / 180
                    Else
                        ' Reverses the display formula: azimuth = angle + previous azimuth - 180,
                        ' converted to radians. For example, angle 90 with a previous azimuth of
                        ' 90 gives 0 radians.
                        DialogueAngle = (DialogueAngle + PrevAzimuth - 180) * Math.PI / 180
                    End If
                    NewEndVertex = New TypeLib.unEdPoint
                    ' The end is placed at start + LineLength·(cos, sin). With the example above,
                    ' a start of (0,0) and a length of 10 give an end of (10,0). LineLength
                    ' already holds any new length typed in.
                    NewEndVertex.X = VertexList(lstVertexes.SelectedIndex).X + LineLength * Math.Cos(DialogueAngle)
                    NewEndVertex.Y = VertexList(lstVertexes.SelectedIndex).Y + LineLength * Math.Sin(DialogueAngle)
                    ' Only X and Y follow the angle. The end vertex keeps its current Z.
                    NewEndVertex.Z = VertexList(lstVertexes.SelectedIndex + 1).Z
                    VertexList(lstVertexes.SelectedIndex + 1) = NewEndVertex
                End If
            End If

            ' Apply change of vertexes
            m_EdgeGraphicObject.Vertexes = VertexList
        End If
    End Sub

End Class
