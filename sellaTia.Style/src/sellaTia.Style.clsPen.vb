' Wraps one GDI+ Pen behind IPen and exposes its dash style, width, caps, join, colour, dash
' pattern and compound array as properties that read and write the live pen directly. CreatePen
' builds the initial pen with round caps and joins, and Copy swaps in a clone of another pen. The
' list-valued properties translate between the pen's arrays and List(Of Single), using an empty
' list where the pen has nothing to report.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports sellaTia.TypeLib
Imports System.Linq

Public Class clsPen
    Implements IPen
    ' implementiert unEd.TypeLib.IPen
    Private _mPen As Pen = Nothing
#Region "constructor"
    Public Sub New()
        ' Defaults are solid, width 1 and blue, with round start, end and dash caps and a round
        ' join.
        Me.New(DashStyle.Solid, 1.0F)
    End Sub

    Public Sub New(dash_style As DashStyle, width As Single)
        Me.New(dash_style, width, System.Drawing.Color.Blue)
    End Sub

    Public Sub New(dash_style As DashStyle, width As Single, pen_color As Color)
        ' create pen
        Call Me.CreatePen(pen_color, width, dash_style, LineCap.Round, LineJoin.Round, New List(Of Single)(), New List(Of Single)())
    End Sub
#End Region

    ''' <summary> Copy( obj As IPen  ) </summary>
    Public Sub Copy(obj As sellaTia.TypeLib.IPen) Implements sellaTia.TypeLib.IPen.Copy
        If obj IsNot Nothing Then
            With DirectCast(obj, IPen)
                Dim oldPen As Pen = MyClass._mPen
                ' The source pen is cloned so the two objects never share a Pen, and the old pen
                ' is disposed only after the clone succeeded.
                MyClass._mPen = DirectCast(.GetPen().Clone(), Pen)
                If oldPen IsNot Nothing Then oldPen.Dispose()
            End With
        End If

    End Sub

#Region "properties"
    ''' <summary> DashStyle As DashStyle </summary>
    Public Property DashStyle() As DashStyle Implements sellaTia.TypeLib.IPen.DashStyle
        Get
            Return MyClass._mPen.DashStyle
        End Get
        Set(value As DashStyle)
            MyClass._mPen.DashStyle = value
        End Set
    End Property
    ''' <summary> Width As Single </summary>
    Public Property Width() As [Single] Implements sellaTia.TypeLib.IPen.Width
        Get
            Return MyClass._mPen.Width
        End Get
        Set(value As [Single])
            MyClass._mPen.Width = value
        End Set
    End Property
    ''' <summary> LineCap As LineCap </summary>
    Public Property LineCap() As LineCap Implements sellaTia.TypeLib.IPen.LineCap
        Get
            ' This class sets start and end caps together, so StartCap stands for both; the setter
            ' keeps the current dash cap.
            Return MyClass._mPen.StartCap
        End Get
        Set(value As LineCap)
            MyClass._mPen.SetLineCap(value, value, MyClass._mPen.DashCap)
        End Set
    End Property
    ''' <summary> LineJoin As LineJoin </summary>
    Public Property LineJoin() As LineJoin Implements sellaTia.TypeLib.IPen.LineJoin
        Get
            Return MyClass._mPen.LineJoin
        End Get
        Set(value As LineJoin)
            MyClass._mPen.LineJoin = value
        End Set
    End Property
    ''' <summary> Color As IColor </summary>
    Public Property Color() As IColor Implements sellaTia.TypeLib.IPen.Color
        Get
            ' Returns a new clsColor snapshot; changing it does not change the pen until it is
            ' assigned back through this property.
            Return New clsColor(MyClass._mPen.Color)
        End Get
        Set(value As IColor)
            MyClass._mPen.Color = value.GetColor()
        End Set
    End Property
    ''' <summary> DashPattern As List(Of Single) </summary>
    Public Property DashPattern() As List(Of [Single]) Implements sellaTia.TypeLib.IPen.DashPattern
        Get
            ' Built-in dash styles report an empty list, not their implicit pattern; only a Custom
            ' style with a pattern returns its values.
            If MyClass._mPen.DashStyle = DashStyle.Custom Then
                If MyClass._mPen.DashPattern.Length > 0 Then
                    Return MyClass._mPen.DashPattern.ToList() ' umwandeln Array -> List
                End If
            End If
            Return New List(Of Single)()
        End Get
        Set(value As List(Of [Single]))
            ' Assigning Pen.DashPattern switches the pen's DashStyle to Custom, so both
            ' branches leave the style Custom. A non-empty list is taken whatever the style
            ' was; an empty one gives the pattern {1}. A Nothing list throws.
            If value.Count > 0 Then MyClass._mPen.DashStyle = DashStyle.Custom
            If MyClass._mPen.DashStyle = DashStyle.Custom Then
                If value.Count > 0 Then
                    MyClass._mPen.DashPattern = value.ToArray() ' umwandeln List -> Array
                    Exit Property
                End If
            End If
            MyClass._mPen.DashPattern = New [Single]() {1}
        End Set
    End Property
    ''' <summary> CompoundArray As List(Of Single) </summary>
    Public Property CompoundArray() As List(Of [Single]) Implements sellaTia.TypeLib.IPen.CompoundArray
        Get
            Dim sgl As [Single]() = MyClass._mPen.CompoundArray
            ' An empty array maps to an empty list. The list is a copy, so editing it leaves the
            ' pen unchanged.
            If sgl.Length > 0 Then
                Return sgl.ToList
            End If
            Return New List(Of Single)()
        End Get
        Set(value As List(Of [Single]))
            ' An empty list is ignored, and the previous compound array stays.
            If value.Count > 0 Then
                MyClass._mPen.CompoundArray = value.ToArray
            End If
        End Set
    End Property
#End Region

    ''' <summary> GetPen As Pen </summary>
    Public Function GetPen() As Pen Implements IPen.GetPen
        ' Returns the live pen. Property setters change it in place, but Copy replaces it and
        ' disposes the old one.
        Return MyClass._mPen
    End Function

#Region "private functions"
    ''' <summary> CreatePen() als sub </summary>
    Private Sub CreatePen(pen_color As Color, width As Single, dash_style As DashStyle, line_cap As LineCap, line_join As LineJoin, dash_pattern As List(Of Single), compound_array As List(Of Single))
        If MyClass._mPen IsNot Nothing Then
            MyClass._mPen.Dispose()
        End If

        MyClass._mPen = New Pen(pen_color, width)
        With MyClass._mPen
            .DashStyle = dash_style
            MyClass._mPen.SetLineCap(line_cap, line_cap, DashCap.Round)
            .LineJoin = line_join
            .MiterLimit = 0.0F

            ' The dash pattern is applied only for the Custom style, and the list is ignored for
            ' other styles. The constructors pass empty lists, so both arrays stay at the pen's
            ' defaults.
            If dash_style = DashStyle.Custom Then
                If dash_pattern.Count > 0 Then
                    .DashPattern = dash_pattern.ToArray
                End If
            End If

            If compound_array.Count > 0 Then
                .CompoundArray = compound_array.ToArray()
            End If
        End With
    End Sub
#End Region
End Class
