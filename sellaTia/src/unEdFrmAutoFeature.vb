Imports sellaTia.TypeLib

''' <summary>
''' Works on the lines of an edge table of the connectivity rules. Geocoding connects each line's
''' first and last vertex to the features of the rule's From and To tables found there within
''' GeocodingSnapTolerance. Automatic feature creation first adds a point feature where none is
''' found, and then connects the line the same way.
''' </summary>
Friend Class unEdFrmAutoFeature

    Private hlp As HelpProvider

    Private mWhatToDo As enumMainID = enumMainID.AutoFeatureCreation
    ''' <summary>
    ''' The activity: AutoFeatureCreation or Geocoding. Set it before the form is shown.
    ''' </summary>
    Public Property WhatToDo As enumMainID
        Get
            Return mWhatToDo
        End Get
        Set(value As enumMainID)
            mWhatToDo = value
        End Set
    End Property

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    Private Sub unEdFrmAutoFeature_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me, False)
        If mWhatToDo = enumMainID.Geocoding Then
            Me.Text = UpdateLanguageOfItem("unEdFrmAutoFeature.geocoding")
        Else
            Me.Text = UpdateLanguageOfItem("unEdFrmAutoFeature.auto_feature_creation")
        End If

        ' The edge tables of the rules, each once.
        For Each rule As structConnectivityRules In objConRules
            If objTables.ContainsKey(rule.via_feature) AndAlso Not cmbTable.Items.Contains(rule.via_feature) Then cmbTable.Items.Add(rule.via_feature)
        Next
        If cmbTable.Items.Count > 0 Then cmbTable.SelectedIndex = 0
    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Dim ls As New unEdServis
        Try
            If cmbTable.SelectedIndex > -1 Then
                Dim table As clsFeatureTable = objTables(cmbTable.SelectedItem.ToString)
                ls.StatusValue(Me.Text)
                ls.StartProgress()

                Dim f As IFeature
                Dim n As Integer = table.Features.Count
                For i As Integer = 0 To n - 1
                    f = table.Features(i)
                    If f.Enabled AndAlso (f.Selected OrElse Not chkSelectedOnly.Checked) AndAlso f.GraphicObject.Vertexes.Count > 1 Then
                        If mWhatToDo = enumMainID.AutoFeatureCreation Then
                            For Each rule As structConnectivityRules In objConRules
                                If String.Equals(rule.via_feature, table.Name) Then
                                    CreatePointFeatureIfMissing(rule.from_feature, rule.from_feature_type, f.GraphicObject.Vertexes(0))
                                    CreatePointFeatureIfMissing(rule.to_feature, rule.to_feature_type, f.GraphicObject.Vertexes(f.GraphicObject.Vertexes.Count - 1))
                                End If
                            Next
                        End If
                        DirectCast(f, clsFeature).UpdateListOfConnectedFeatures_ByConnectivityRules(True, True)
                    End If
                    ls.ProgressValue(CInt(100 * (i + 1) / n))
                Next

                CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmAutoFeature:cmdApply_Click", ex, "", "unEd")
        Finally
            ls.EndProgress()
            ls.ClearStatus()
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Adds a point feature at pt to a point table that has no feature within the geocoding snap
    ''' tolerance there. A rule sub-type of -999999 means any, and the feature keeps the default.
    ''' </summary>
    Private Sub CreatePointFeatureIfMissing(ByVal table_name As String, ByVal sub_type As Integer, ByVal pt As unEdPoint)
        If objTables.ContainsKey(table_name) AndAlso objTables(table_name).FeatureType = enumFeatureType.Point Then
            If objTables(table_name).GetObjectIDWithPointInGeocodingSnapTolerance(pt).Length = 0 Then
                ConRule_MakeSureIsPossibleToInsert(table_name)
                Dim f As IFeature = New clsFeature(New clsGraphicObject(enumFeatureType.Point, New List(Of unEdPoint) From {New unEdPoint(pt)}))
                objTables(table_name).FeatureAdd(f)
                If f IsNot Nothing AndAlso sub_type <> -999999 Then f.SubType = sub_type
            End If
        End If
    End Sub

End Class
