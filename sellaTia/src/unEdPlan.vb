' Holds the settings of one plan view: its name, window and zoom rectangles, a layout-only flag
' and an EPSG code that defaults to osrPresetEpsgCode. It also holds the unEdCanvas with its
' layers. Table additions and redraws are passed on to the canvas, and their exceptions are logged
' through unEdMain.GlobalWriteError instead of being raised. Setting ZoomRect also pushes the
' rectangle to the canvas so the two match.
Imports System.Data.OleDb


Imports sellaTia.TypeLib

Friend Class unEdPlan

#Region "Public variables"
    Private mName As String = ""                                'nazev planu
    Private mWindowRect As Rectangle                            'Obdélník okna plánu
    Private mZoomRect As Rectangle                              'okno plánu - viditelna cast
    Private mIsLayoutObjectOnly As Boolean = False
    Private mEpsg As Integer = osrPresetEpsgCode
    Private WithEvents objCanvas As New unEdCanvas              'Jednotlive vrstvy
#End Region

#Region "Public properties"

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property WindowRect() As Rectangle
        Get
            Return mWindowRect
        End Get
        Set(ByVal value As Rectangle)
            mWindowRect = value
        End Set
    End Property

    Public Property ZoomRect() As Rectangle
        Get
            Return mZoomRect
        End Get
        Set(ByVal value As Rectangle)
            mZoomRect = value
            ' Pushed only when a canvas exists, so the canvas's ZoomRect matches the plan's after
            ' each set.
            If Not IsNothing(objCanvas) Then
                objCanvas.ZoomRect = mZoomRect
            End If
        End Set
    End Property

    Public Property IsLayoutObjectOnly() As Boolean
        Get
            Return mIsLayoutObjectOnly
        End Get
        Set(ByVal value As Boolean)
            mIsLayoutObjectOnly = value
        End Set
    End Property

    Public Property EPSG() As Int32
        Get
            Return mEpsg
        End Get
        Set(ByVal value As Int32)
            mEpsg = value
        End Set
    End Property

    Public Property Canvas() As unEdCanvas
        Get
            Return objCanvas
        End Get
        Set(ByVal value As unEdCanvas)
            ' Replacing the canvas does not push the current ZoomRect to the new one.
            objCanvas = value
        End Set
    End Property

#End Region

#Region "Public methods"
    ''' <summary>
    ''' Copies the rectangles, the layout flag and the canvas contents from obj; Name and EPSG are
    ''' kept, and a Nothing obj changes nothing. The zoom rectangle goes straight to the field, so
    ''' the canvas gets its zoom only through its own Copy.
    ''' </summary>
    Public Sub Copy(obj As unEdPlan)
        If Not obj Is Nothing Then
            mWindowRect = obj.mWindowRect
            mZoomRect = obj.mZoomRect
            mIsLayoutObjectOnly = obj.mIsLayoutObjectOnly
            objCanvas.Copy(obj.objCanvas)
        End If
    End Sub

    ''' <summary>
    ''' The display options are passed unchanged to the canvas; with no canvas the call does
    ''' nothing.
    ''' </summary>
    Public Sub TableAdd(strTableName As String, _
                        Optional show As Boolean = True, _
                        Optional Snap_mouse As Boolean = False, _
                        Optional draw_vertex As Boolean = False, _
                        Optional draw_default As Boolean = False, _
                        Optional draw_direction_array As Boolean = False, _
                        Optional thematic_name As String = "")
        Try
            If Not IsNothing(objCanvas) Then
                Call objCanvas.TableAdd(strTableName, show, Snap_mouse, draw_vertex, draw_default, draw_direction_array, thematic_name)
            End If
        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdPlan:TableAdd", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Passes the arguments to the canvas Redraw in its own order (sizes, scale, graphics, print
    ''' flag); DemandedScale defaults to 0.
    ''' </summary>
    Public Sub PublicRedrawAll(hDc As Graphics, px_width As Int32, px_height As Int32, _
                               Optional DemandedScale As Int32 = 0, _
                               Optional bPrintPlot As Boolean = False)
        Try
            If Not IsNothing(objCanvas) Then
                objCanvas.Redraw(px_width,
                                 px_height,
                                 DemandedScale,
                                 hDc,
                                 bPrintPlot)
            End If
        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdPlan:PublicRedrawAll", ex, "", "unEd")
        End Try
    End Sub

#End Region

End Class
