' Wraps one GDI+ brush behind IBrush and keeps it in step with a brush type: NoBrush is a
' SolidBrush with alpha 0, SolidColor a SolidBrush, Hatched a HatchBrush. Every rebuild goes
' through CreateBrush, which disposes the old brush, builds a new one from the current type and
' the given colours, and raises BrushDataChanged. The colour properties read the live brush. When
' its class does not match the type, they first rebuild it through CreateBrushByType, so even a
' read can replace the brush and raise the event. Copy and SetBrush store a clone of another
' brush, so no Brush object is shared.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports sellaTia.TypeLib

Public Class clsBrush
    Implements IBrush
    ' implementiert unEd.TypeLib.IBrush
    Private _mType As enumBrushType
    Private _mBrush As Brush = Nothing
    ''' <summary> DataChanged - event tritt ein wenn sich der Brush ändert </summary>
    Public Event BrushDataChanged As DataChangedHandler Implements IBrush.BrushDataChanged

#Region "constructor"
    Public Sub New()
        Me.New(enumBrushType.SolidColor, Color.Blue, Color.White, HatchStyle.Cross)
    End Sub
    Public Sub New(fore_color As Color)
        Me.New(enumBrushType.SolidColor, fore_color, Color.White, HatchStyle.Cross)
    End Sub
    Public Sub New(brush_type As enumBrushType)
        Me.New(brush_type, Color.Blue, Color.White, HatchStyle.Cross)
    End Sub
    Public Sub New(brush_type As enumBrushType, fore_color As Color, backgr_color As Color, hatch_style As HatchStyle)
        ' set type
        _mType = brush_type
        ' create brush
        Call CreateBrush(fore_color, backgr_color, hatch_style)
    End Sub
#End Region

#Region "public functions"
    ''' <summary> Copy(obj As IBrush) </summary>
    Public Sub Copy(obj As sellaTia.TypeLib.IBrush) Implements sellaTia.TypeLib.IBrush.Copy
        ' The source brush is cloned, and the old brush is disposed only after the clone exists.
        ' If the source brush's class does not fit its type, only the type is taken and the
        ' current brush is kept; the colour getters then rebuild it to match.
        If obj IsNot Nothing Then
            With DirectCast(obj, IBrush)
                _mType = .Type
                If _mType = enumBrushType.NoBrush OrElse _mType = enumBrushType.SolidColor Then
                    If .GetBrush IsNot Nothing AndAlso .GetBrush.[GetType]() Is GetType(SolidBrush) Then
                        Dim nb As Brush = DirectCast(.GetBrush.Clone(), SolidBrush)
                        If _mBrush IsNot Nothing Then _mBrush.Dispose()
                        _mBrush = nb
                    End If
                ElseIf _mType = enumBrushType.Hatched Then
                    If .GetBrush IsNot Nothing AndAlso .GetBrush.[GetType]() Is GetType(HatchBrush) Then
                        Dim nb As Brush = DirectCast(.GetBrush.Clone(), HatchBrush)
                        If _mBrush IsNot Nothing Then _mBrush.Dispose()
                        _mBrush = nb
                    End If
                End If
            End With
        End If
    End Sub
#End Region

#Region "properties"
    ''' <summary> Type As enumBrushType </summary>
    Public Property Type() As sellaTia.TypeLib.enumBrushType Implements sellaTia.TypeLib.IBrush.Type
        Get
            Return _mType
        End Get
        Set(value As enumBrushType)
            ' Colours carry across the change. Solid to hatched uses the solid colour as
            ' foreground on a white background with a cross hatch. Hatched to solid keeps only
            ' the hatch background colour. Solid to no-brush and back keeps the colour, made
            ' opaque again for a solid fill.
            If _mType <> value Then
                Dim fore_color As Color = Color.Blue
                Dim backgr_color As Color = Color.White
                Dim hatch_style As HatchStyle = HatchStyle.Cross

                ' Example: switching solid red to Hatched gives a cross hatch of red on white,
                ' because the background stays white when the target is Hatched.
                If _mBrush.[GetType]() Is GetType(SolidBrush) Then
                    fore_color = DirectCast(_mBrush, SolidBrush).Color
                    If value <> enumBrushType.Hatched Then backgr_color = Color.FromArgb(255, fore_color)
                End If
                If _mBrush.[GetType]() Is GetType(HatchBrush) Then
                    fore_color = DirectCast(_mBrush, HatchBrush).ForegroundColor
                    backgr_color = DirectCast(_mBrush, HatchBrush).BackgroundColor
                    hatch_style = DirectCast(_mBrush, HatchBrush).HatchStyle
                End If
                ' The type must be set before CreateBrush, which picks the brush class from
                ' _mType.
                _mType = value
                Call CreateBrush(fore_color, backgr_color, hatch_style)
            End If
        End Set
    End Property
    ''' <summary> ForeColor As IColor </summary>
    Public Property ForeColor() As IColor Implements IBrush.ForeColor
        Get
            ' NoBrush and SolidColor have no separate foreground, so the fill colour is returned;
            ' for NoBrush that colour has alpha 0.
            If _mType = enumBrushType.NoBrush OrElse _mType = enumBrushType.SolidColor Then
                ' return ist egal,
                Return BackColor
            ElseIf _mType = enumBrushType.Hatched Then
                ' A missing or mismatched brush is rebuilt as a HatchBrush, keeping its colours,
                ' before the cast. This getter can therefore replace the brush and raise
                ' BrushDataChanged.
                If _mBrush Is Nothing OrElse _mBrush.[GetType]() IsNot GetType(HatchBrush) Then
                    ' neu erstellen
                    Call CreateBrushByType()
                End If
                Return New clsColor(DirectCast(_mBrush, HatchBrush).ForegroundColor)
            Else
                ' Any other type value is switched to Hatched and the brush is rebuilt, so reading
                ' a colour can change the type.
                _mType = enumBrushType.Hatched
                Call CreateBrushByType()
                Return New clsColor(DirectCast(_mBrush, HatchBrush).ForegroundColor)
            End If
        End Get
        Set(value As IColor)
            ' Setting the foreground has no effect unless the brush is currently hatched; solid
            ' fills are coloured through BackColor.
            If _mType = enumBrushType.Hatched AndAlso _mBrush IsNot Nothing AndAlso _mBrush.[GetType]() Is GetType(HatchBrush) Then
                With DirectCast(_mBrush, HatchBrush)
                    Call CreateBrush(value.GetColor, .BackgroundColor, .HatchStyle)
                End With
            End If
        End Set
    End Property
    Public Property HatchStyle() As HatchStyle Implements IBrush.HatchStyle
        Get
            ' Cross is returned for brushes that are not hatched, even though no hatch is in use.
            If _mType = enumBrushType.Hatched AndAlso _mBrush IsNot Nothing AndAlso _mBrush.[GetType]() Is GetType(HatchBrush) Then
                Return DirectCast(_mBrush, HatchBrush).HatchStyle
            Else
                Return HatchStyle.Cross
            End If
        End Get
        Set(value As HatchStyle)
            ' The value is applied only to a hatched brush. Otherwise it is dropped and not kept
            ' for a later switch to Hatched.
            If _mType = enumBrushType.Hatched AndAlso _mBrush IsNot Nothing AndAlso _mBrush.[GetType]() Is GetType(HatchBrush) Then
                With DirectCast(_mBrush, HatchBrush)
                    Call CreateBrush(.ForegroundColor, .BackgroundColor, value)
                End With
            End If
        End Set
    End Property
    ''' <summary> BackColor As IColor </summary>
    Public Property BackColor() As IColor Implements IBrush.BackColor
        Get
            If _mType = enumBrushType.NoBrush OrElse _mType = enumBrushType.SolidColor Then
                If _mBrush Is Nothing OrElse _mBrush.[GetType]() IsNot GetType(SolidBrush) Then
                    ' neu erstellen
                    Call CreateBrushByType()
                End If
                ' A new clsColor is returned on each call, so changing it does not touch the
                ' brush; write it back through BackColor.
                Return New clsColor(DirectCast(_mBrush, SolidBrush).Color)
            ElseIf _mType = enumBrushType.Hatched Then
                If _mBrush Is Nothing OrElse _mBrush.[GetType]() IsNot GetType(HatchBrush) Then
                    ' neu erstellen
                    Call CreateBrushByType()
                End If
                Return New clsColor(DirectCast(_mBrush, HatchBrush).BackgroundColor)
            Else
                _mType = enumBrushType.Hatched
                Call CreateBrushByType()
                Return New clsColor(DirectCast(_mBrush, HatchBrush).BackgroundColor)
            End If
        End Get
        Set(value As IColor)
            ' For solid and NoBrush types this is the fill colour, and CreateBrush reapplies alpha
            ' 0 for NoBrush. For a hatched brush, the foreground and hatch style are kept and only
            ' the background changes; for example, blue on white set to yellow gives blue on
            ' yellow.
            Dim backgr_color As Color = value.GetColor()
            Dim fore_color As Color = backgr_color
            Dim haz_style As HatchStyle = HatchStyle.Cross

            If _mType = enumBrushType.Hatched AndAlso _mBrush IsNot Nothing AndAlso _mBrush.[GetType]() Is GetType(HatchBrush) Then
                fore_color = DirectCast(_mBrush, HatchBrush).ForegroundColor
                haz_style = DirectCast(_mBrush, HatchBrush).HatchStyle
            End If
            Call CreateBrush(fore_color, backgr_color, haz_style)
        End Set
    End Property
#End Region

    ''' <summary> GetBrush As Brush </summary>
    Public Function GetBrush() As Brush Implements IBrush.GetBrush
        ' Returns the live brush, not a copy. Any later rebuild disposes it, so callers should
        ' fetch it again after a change rather than keep it.
        Return _mBrush
    End Function

#Region "private functions"
    ''' <summary> CreateBrushByType() als Sub </summary>
    Private Sub CreateBrushByType()
        ' Rebuilds the brush for the current _mType from the old brush's colours. A solid colour
        ' becomes both foreground and background, so solid green rebuilt as Hatched gives a
        ' green-on-green cross hatch.
        If _mBrush IsNot Nothing Then
            If _mBrush.[GetType]() Is GetType(SolidBrush) Then
                Call CreateBrush(DirectCast(_mBrush, SolidBrush).Color, DirectCast(_mBrush, SolidBrush).Color, HatchStyle.Cross)
            ElseIf _mBrush.[GetType]() Is GetType(HatchBrush) Then
                With DirectCast(_mBrush, HatchBrush)
                    Call CreateBrush(.ForegroundColor, .BackgroundColor, .HatchStyle)
                End With
            Else
                Call CreateBrush(Color.Blue, Color.White, HatchStyle.Cross)
            End If
        Else
            Call CreateBrush(Color.Blue, Color.White, HatchStyle.Cross)
        End If
    End Sub
    ''' <summary> CreateBrush() als Sub</summary>
    Private Sub CreateBrush(fore_color As Color, backgr_color As Color, hatch_style As HatchStyle)
        Try
            ' The old brush is disposed first. Any exception from here on is only logged through
            ' GlobalWriteError, not rethrown, and BrushDataChanged is raised only when creation
            ' succeeded.
            If _mBrush IsNot Nothing Then _mBrush.Dispose()

            If _mType = enumBrushType.NoBrush Then
                ' NoBrush keeps the RGB but forces alpha 0; for example, (255,200,0,0) becomes
                ' (0,200,0,0). SetBrush reads alpha 0 back as NoBrush.
                backgr_color = Color.FromArgb(0, backgr_color.R, backgr_color.G, backgr_color.B)
                _mBrush = New SolidBrush(backgr_color)
            ElseIf _mType = enumBrushType.SolidColor Then
                ' A solid fill takes its colour from backgr_color; fore_color matters only for the
                ' hatch.
                _mBrush = New SolidBrush(backgr_color)
            ElseIf _mType = enumBrushType.Hatched Then
                _mBrush = New HatchBrush(hatch_style, fore_color, backgr_color)
            End If
            RaiseEvent BrushDataChanged()
        Catch ex As Exception
            Call GlobalWriteError("clsBrush:CreateBrush", ex, "")
        End Try
    End Sub
    ''' <summary> SetBrush( b As Brush ) </summary>
    Friend Sub SetBrush(b As Brush)
        Try
            ' Only SolidBrush and HatchBrush are taken; any other brush class leaves both type and
            ' brush unchanged. A Nothing argument ends in the Catch and is only logged.
            If b.[GetType]() Is GetType(SolidBrush) Then
                If DirectCast(b, SolidBrush).Color.A = 0 Then
                    _mType = enumBrushType.NoBrush
                Else
                    _mType = enumBrushType.SolidColor
                End If
                ' The brush is cloned so the caller keeps ownership of b.
                Dim nb As Brush = DirectCast(b.Clone(), SolidBrush)
                If _mBrush IsNot Nothing Then _mBrush.Dispose()
                _mBrush = nb
            ElseIf b.[GetType]() Is GetType(HatchBrush) Then
                _mType = enumBrushType.Hatched
                Dim nb As Brush = DirectCast(b.Clone(), HatchBrush)
                If _mBrush IsNot Nothing Then _mBrush.Dispose()
                _mBrush = nb
            End If
        Catch ex As Exception
            Call GlobalWriteError("clsBrush:SetBrush", ex, "")
        End Try
    End Sub
#End Region
End Class
