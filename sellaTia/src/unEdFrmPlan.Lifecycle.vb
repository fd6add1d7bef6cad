' Hosts one plan from the shared objPlans dictionary in a dockable form and keeps the form and
' that entry in step. Setting PlanName binds the form to the entry: it copies title, bounds and
' canvas, then fills the table list and redraws. Load lays out the controls of the left split
' panel. Shown then sets the splitter, working mode and coordinate transformation, raises mIsShown
' and runs a first resize pass. From then on, resizes and moves write the bounds back to the
' entry. A user close removes the entry unless a report layout still refers to it.
Imports System.Math
Imports sellaTia.TypeLib

Partial Friend Class unEdFrmPlan
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region "Class variables"
    '********************************************************************************************
    'Description:   class variables
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Private mPlanName As String = ""
    Private listTableNames As New List(Of unEdDeclare.structCanvasTable)
    Private listOfDisplayedTableNamesIndexes As New List(Of Integer)
    ''' <summary>
    ''' Splitter distance in pixels, applied on Shown and on every resize pass; the default of 20
    ''' lies below the 30-pixel threshold at which scSplit_SplitterMoved hides the left panel's
    ''' controls.
    ''' </summary>
    Private SplitPos As Integer = 20
    Private localListOfToolTables As New List(Of String)
    Private localListOfToolSubTypes As New List(Of Integer)

    'Window status (Optionen/ading)
    Public mDrawCheck_Show_Vectors As Boolean = True
    ''' <summary>
    ''' These public drawing option flags, like the one above, all start enabled.
    ''' </summary>
    Public mDrawCheck_Show_Rasters As Boolean = True
    Public mDrawCheck_SnapMouse As Boolean = True
    Public mDrawCheck_DrawVertexes As Boolean = True
    Public mDrawCheck_DrawAsDefault As Boolean = True
    Public mDrawCheck_DrawDirectionArrow As Boolean = True
    ''' <summary>
    ''' Gate for the Resize handler: it is false from Load until Shown sets it, so resizes during
    ''' creation skip the layout and do not overwrite the stored WindowRect.
    ''' </summary>
    Private mIsShown As Boolean = False
#End Region

#Region "Destructor/ Constructor"
    '********************************************************************************************
    'Description:   constructor
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Public Sub New()

        '
        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        '
        InitializeComponent()
        '
        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        '
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' Together with AllPaintingInWmPaint, double buffering makes the form paint from an
        ' off-screen buffer, which reduces flicker.
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)
    End Sub
#End Region

#Region "Properties"
    '********************************************************************************************
    'Description:   set/ read name of Plan
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Public Property PlanName As String
        Get
            Return mPlanName
        End Get
        Set(value As String)
            ' The name is stored even when no plan matches; the form then keeps its current title,
            ' bounds and canvas.
            mPlanName = value
            'Check if Plan is in objPlans dictionary
            If mPlanName.Length > 0 AndAlso objPlans.ContainsKey(mPlanName) Then
                'Update title of form
                Me.Text = objPlans(mPlanName).Name
                ' A width of 0 means no window rectangle has been stored yet, so the form's
                ' current bounds are recorded in the plan instead of being applied. For example, a
                ' new plan gets the form's default bounds saved.
                If objPlans(mPlanName).WindowRect.Width > 0 Then
                    'Set bounds
                    Me.Bounds = objPlans(mPlanName).WindowRect
                Else
                    objPlans(mPlanName).WindowRect = Me.Bounds
                End If
                'Set Canvas
                Me.objCanvas = objPlans(mPlanName).Canvas
                'Fill list box
                TableListRefresh()
                ' Runs only after the canvas and the table list have been assigned, so the redraw
                ' works on the newly bound plan.
                PublicRedrawAll(0, Nothing)
            End If
        End Set
    End Property

    Public Property IsShown As Boolean
        Get
            Return mIsShown
        End Get
        Set(value As Boolean)
            mIsShown = value
            ' Assigning the property runs the same steps as the Shown event: splitter position,
            ' working mode, coordinate transformation and a resize pass.
            unEdFrmPlan_Shown(Me, New System.EventArgs)
        End Set
    End Property

#End Region

#Region "Methods"
    '********************************************************************************************
    'Description:   update full form language
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Friend Sub UpdateFullFormLanguage()
        unEdLanguage.UpdateLanguageOfForm(Me, True)
        ' The plan's own name replaces whatever title the language pass has just set on the form.
        If objPlans.ContainsKey(mPlanName) Then
            Me.Text = objPlans(mPlanName).Name
        End If
        unEdLanguage.UpdateControl(Me.Name, ctxMenuAdd)
        unEdLanguage.UpdateControl(Me.Name, ctxMenuEdit)
        unEdLanguage.UpdateControl(Me.Name, ctxMenuInfo)

        ' Indexes 0 and 1 are the vectors and rasters entries added in Load, so this needs Load to
        ' have run first.
        cbCanvasTable.Items(0) = unEdLanguage.UpdateLanguageOfItem("unEdFrmPlan.vectors")
        cbCanvasTable.Items(1) = unEdLanguage.UpdateLanguageOfItem("unEdFrmPlan.rasters")
    End Sub
#End Region

#Region "Events"
#Region "Form Events"
    '********************************************************************************************
    'Description:   Form Load
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Private Sub unEdFrmPlan_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' The list and the hide picture are moved into the left split panel here, so the positions
        ' set below are relative to that panel.
        scSplit.Panel1.Controls.Add(lstList)
        scSplit.Panel1.Controls.Add(picHide)

        'Set top and left of cbCanvasTable
        cbCanvasTable.Top = 5
        cbCanvasTable.Left = 0

        ' Clearing first guarantees that index 0 is vectors and index 1 is rasters, which
        ' UpdateFullFormLanguage relies on.
        cbCanvasTable.Items.Clear()
        cbCanvasTable.Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmPlan.vectors"))
        cbCanvasTable.Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmPlan.rasters"))
        cbCanvasTable.SelectedIndex = 0

        'Set top and left of picShow
        picShow.Top = cbCanvasTable.Top + cbCanvasTable.Height + 5
        picShow.Left = 0

        'Set top of Pic hide
        picHide.Top = 8
        ' Places the hide picture 17 pixels from the panel's right edge, the same offset that
        ' scSplit_Resize keeps.
        picHide.Left = scSplit.Panel1.Width - 17

        'Set top of lstlist
        lstList.Top = picShow.Top + picShow.Height + 5
        lstList.Left = 0

        'make pic panel to panel2
        scSplit.Panel2.Controls.Add(picPic)
        ' The drawing picture fills the right panel, so its size follows the splitter.
        picPic.Dock = DockStyle.Fill

        'Set key preview "true" 
        Me.KeyPreview = True

        'Reset IsShown
        mIsShown = False

        'Allow drag of layers
        lstList.AllowDrop = True

        'Update language of form and sub forms
        UpdateFullFormLanguage()
    End Sub

    '********************************************************************************************
    'Description:   Form FormClosing
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Private Sub unEdFrmPlan_FormClosing(sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' Only a close by the user decides what happens to the plan; closes for other reasons
            ' leave objPlans untouched.
            If e.CloseReason = CloseReason.UserClosing Then
                'Close with user interaction
                If mPlanName.Length > 0 AndAlso objPlans.ContainsKey(mPlanName) Then
                    Dim removePlan As Boolean = True
                    ' Scans every report layout for a Plan layout object whose name equals this
                    ' plan in a case-sensitive ordinal compare. The first match stops both loops.
                    If objReportLayouts.Count > 0 Then
                        For Each objlayout In objReportLayouts
                            For objLayoutObjectIndex As Integer = 0 To objlayout.Value.ListOfLayoutObjects.Count - 1
                                If objlayout.Value.ListOfLayoutObjects(objLayoutObjectIndex).Type = enumLayoutObjectType.Plan AndAlso
                                   String.Equals(objlayout.Value.ListOfLayoutObjects(objLayoutObjectIndex).ObjName, mPlanName) Then
                                    removePlan = False
                                    Exit For
                                End If
                            Next
                            If removePlan = False Then
                                Exit For
                            End If
                        Next
                    End If

                    ' For example, a plan used by one layout object stays in objPlans, flagged
                    ' IsLayoutObjectOnly, while a plan used by none is removed.
                    If removePlan Then
                        'Remove item from dictionary
                        objPlans.Remove(mPlanName)
                    Else
                        'Just remove from list, but plan describes still a layout object
                        objPlans(mPlanName).IsLayoutObjectOnly = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' An error is only logged; the close is not cancelled.
            GlobalWriteError("unEdFrmPlan:unEdFrmPlan_FormClosing", ex, "", "unEd")
        End Try
    End Sub

    '********************************************************************************************
    'Description:   Form Shown
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Private Sub unEdFrmPlan_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        Try
            'Set SplitPos
            scSplit.SplitterDistance = SplitPos

            'Set working mode
            SetWorkingMode(enumWorkingMode.wmNoMode)

            'Load plan
            If mPlanName.Length > 0 AndAlso objPlans.ContainsKey(mPlanName) Then
                ' Sets the transformation from EPSG 4326, the WGS 84 geographic system, to the
                ' plan's EPSG code, and shows that code in the status strip.
                unEdGDALGeom.SetCoordinateTransformation(4326, objPlans(mPlanName).EPSG)
                epsg.Text = String.Format("epsg: {0}", objPlans(mPlanName).EPSG)
            End If

            ' The combo list starts hidden whenever the form is shown.
            cmbList.Visible = False

            ' Mono keeps the bounds of the tool strips' first layout, in which the buttons that did
            ' not fit yet were stacked for the overflow: those buttons are drawn but take no click.
            ' A new layout of the shown strips places them where they are drawn.
            ToolStripView.PerformLayout()
            ToolStripEdit.PerformLayout()
            ToolStripTool.PerformLayout()

            ' Set before the resize call so that its mIsShown gate passes and the first layout and
            ' WindowRect save happen now.
            mIsShown = True
            Call unEdFrmPlan_Resize(sender, e)
        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:unEdFrmPlan_Shown", ex, "", "unEd")
        End Try
    End Sub

    '********************************************************************************************
    'Description:   Form Activated
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Private Sub unEdFrmPlan_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        'load plan
        If mPlanName.Length > 0 AndAlso objPlans.ContainsKey(mPlanName) Then
            ' The call goes to unEdGDALGeom rather than to this form, so every activation sets it
            ' again from this plan's EPSG code.
            unEdGDALGeom.SetCoordinateTransformation(4326, objPlans(mPlanName).EPSG)
            epsg.Text = String.Format("epsg: {0}", objPlans(mPlanName).EPSG)
            ' Focuses the drawing picture and repaints it after activation.
            picPic.Focus()
            picPic.Invalidate()
        End If
    End Sub

    '********************************************************************************************
    'Description:   Form resize
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Private Sub unEdFrmPlan_Resize(sender As System.Object, e As System.EventArgs) Handles MyBase.Resize
        Try
            'Set dimensions of objects
            Dim objForm As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
            ' Layout is skipped while the main MDI form is missing or minimized, or before Shown,
            ' so those states cannot shrink the stored bounds.
            If objForm IsNot Nothing AndAlso mIsShown AndAlso objForm.WindowState <> FormWindowState.Minimized Then
                ' The split container ends 1 pixel above the status strip and is 8 pixels narrower
                ' than the form.
                scSplit.Height = stsStatus.Top - scSplit.Top - 1
                scSplit.Width = Me.Width - 8
                scSplit.SplitterDistance = SplitPos
                ' The info label takes the width left over by the other three labels. For example,
                ' status 800, scalefactor 100, epsg 80 and coor 150 give 800 - 100 - 80 - 150 - 20
                ' = 450.
                info.Width = stsStatus.Width - scalefactor.Width - epsg.Width - coor.Width - 20
                ' Mono neither lays the strip out again for the new width nor repaints it: the labels
                ' after info would be drawn and take clicks at other places.
                stsStatus.PerformLayout()
                stsStatus.Invalidate()
                PublicRedrawAll(0, Nothing)
                If mPlanName.Length > 0 AndAlso objPlans.ContainsKey(mPlanName) Then
                    ' Resize stores the new bounds in the plan, so reopening it restores them
                    ' through the PlanName setter.
                    objPlans(mPlanName).WindowRect = Me.Bounds
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:unEdFrmPlan_Resize", ex, "", "unEd")
        End Try
    End Sub

    '********************************************************************************************
    'Description:   Form Move
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Private Sub unEdFrmPlan_Move(sender As Object, e As EventArgs) Handles MyBase.Move
        Try
            Dim objForm As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
            ' Unlike Resize, this save does not wait for mIsShown; it needs only the main form, a
            ' non-empty plan name and a non-minimized main window.
            If objForm IsNot Nothing AndAlso mPlanName.Length > 0 AndAlso objForm.WindowState <> FormWindowState.Minimized AndAlso objPlans.ContainsKey(mPlanName) Then
                objPlans(mPlanName).WindowRect = Me.Bounds
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:unEdFrmPlan_Move", ex, "", "unEd")
        End Try
    End Sub

    '********************************************************************************************
    'Description:   Form key down
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Private Sub unEdFrmPlan_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            If objCanvas IsNot Nothing Then
                ' The mode is captured before the key is handled, so a mode change made by the
                ' canvas can be mirrored in the form's own working mode.
                Dim statbefore As enumWorkingMode = objCanvas.WorkingMode
                If objCanvas IsNot Nothing Then
                    ' With KeyPreview on, the form sees keys before its controls do; they are
                    ' passed to the canvas together with the drawing picture.
                    objCanvas.PreviewKeyDown(picPic, e.KeyCode)
                End If

                If statbefore <> objCanvas.WorkingMode Then
                    SetWorkingMode(objCanvas.WorkingMode)
                End If
                'Set scalefactor status
                SetScaleStatus()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:unEdFrmPlan_KeyDown", ex, "", "unEd")
        End Try
    End Sub
#End Region

#Region "Splitter container"
    '********************************************************************************************
    'Description:   split 1 resize
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Private Sub scSplit_Resize(sender As Object, e As System.EventArgs) Handles scSplit.Resize
        Try
            'Set object positions objects positions
            cbCanvasTable.Width = scSplit.Panel1.Width - 25
            picHide.Left = scSplit.Panel1.Width - 17
            picShow.Width = scSplit.Panel1.Width - 10
            lstList.Width = scSplit.Panel1.Width - 1
            ' The list stretches from its top down to 1 pixel above the panel bottom.
            lstList.Height = scSplit.Panel1.Height - lstList.Top - 1
            ' An explicit refresh repaints the three controls at their new sizes.
            cbCanvasTable.Refresh()
            picHide.Refresh()
            picShow.Refresh()
        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:scSplit_Resize", ex, "", "unEd")
        End Try
    End Sub

    '********************************************************************************************
    'Description:   split 1 Moved
    '
    'Parameters:    -
    '
    'Returns:       -
    '
    'Remarks:       -
    '********************************************************************************************
    Private Sub scSplit_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles scSplit.SplitterMoved
        Try
            'Set object positions objects positions
            scSplit_Resize(sender, New System.EventArgs)
            ' At 30 pixels or less, the combo, show picture and list are hidden while the hide
            ' picture stays. For example, a distance of 20 hides them and 31 shows them.
            Dim vis As Boolean = scSplit.SplitterDistance > 30
            cbCanvasTable.Visible = vis
            picShow.Visible = vis
            lstList.Visible = vis
        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:scSplit_SplitterMoved", ex, "", "unEd")
        End Try
    End Sub
#End Region
#End Region
End Class
