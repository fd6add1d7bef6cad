' Holds one ARGB colour behind IColor, with each channel readable and settable as an Integer
' clamped to 0 through 255. Because Color is immutable, every channel setter rebuilds the whole
' value from the other three channels plus the new one. Invalid Win32 input is logged, not thrown.
Imports System.Drawing

Public Class clsColor
    Implements sellaTia.TypeLib.IColor
    ' implementiert unEd.TypeLib.IColor
    Private _mColor As Color
#Region "constructor"
    ''' <summary>
    ''' The parameterless and three-channel constructors use alpha 0, so the result is fully
    ''' transparent unless alpha is set.
    ''' </summary>
    Public Sub New()
        Me.New(0, 0, 0, 0)
    End Sub
    Public Sub New(r As Integer, g As Integer, b As Integer)
        Me.New(r, g, b, 0)
    End Sub
    ''' <summary>
    ''' Out-of-range channels are clamped, not rejected: New(300, -5, 128, 255) gives A=255, R=255,
    ''' G=0, B=128.
    ''' </summary>
    Public Sub New(r As Integer, g As Integer, b As Integer, a As Integer)
        If a < 0 Then
            a = 0
        End If
        If a > 255 Then
            a = 255
        End If
        If r < 0 Then
            r = 0
        End If
        If r > 255 Then
            r = 255
        End If
        If g < 0 Then
            g = 0
        End If
        If g > 255 Then
            g = 255
        End If
        If b < 0 Then
            b = 0
        End If
        If b > 255 Then
            b = 255
        End If
        MyClass._mColor = Color.FromArgb(a, r, g, b)
    End Sub
    Public Sub New(value As Color)
        MyClass.SetColor(value)
    End Sub
#End Region

    ''' <summary> Copy(obj As IColor) </summary>
    Public Sub Copy(obj As sellaTia.TypeLib.IColor) Implements sellaTia.TypeLib.IColor.Copy
        If obj IsNot Nothing Then
            With obj.GetColor
                ' The colour is rebuilt from ARGB, so a named colour such as Color.Red is stored
                ' as a plain ARGB value. A Nothing source leaves the colour unchanged.
                MyClass._mColor = Color.FromArgb(.A, .R, .G, .B)
            End With
        End If
    End Sub
    ''' <summary> Alpha As Integer </summary>
    Public Property Alpha() As Integer Implements sellaTia.TypeLib.IColor.Alpha
        Get
            Return MyClass._mColor.A
        End Get
        Set(value As Integer)
            ' Example: Alpha = 300 stores 255 and Alpha = -1 stores 0, while R, G and B are kept.
            If value < 0 Then
                value = 0
            End If
            If value > 255 Then
                value = 255
            End If
            MyClass._mColor = Color.FromArgb(value, MyClass._mColor.R, MyClass._mColor.G, MyClass._mColor.B)
        End Set
    End Property
    ''' <summary> Blue As Integer </summary>
    Public Property Blue() As Integer Implements sellaTia.TypeLib.IColor.Blue
        Get
            Return MyClass._mColor.B
        End Get
        Set(value As Integer)
            If value < 0 Then
                value = 0
            End If
            If value > 255 Then
                value = 255
            End If
            MyClass._mColor = Color.FromArgb(MyClass._mColor.A, MyClass._mColor.R, MyClass._mColor.G, value)
        End Set
    End Property
    ''' <summary> Green As Integer </summary>
    Public Property Green() As Integer Implements sellaTia.TypeLib.IColor.Green
        Get
            Return MyClass._mColor.G
        End Get
        Set(value As Integer)
            If value < 0 Then
                value = 0
            End If
            If value > 255 Then
                value = 255
            End If
            MyClass._mColor = Color.FromArgb(MyClass._mColor.A, MyClass._mColor.R, value, MyClass._mColor.B)
        End Set
    End Property
    ''' <summary> Red As Integer </summary>
    Public Property Red() As Integer Implements sellaTia.TypeLib.IColor.Red
        Get
            Return MyClass._mColor.R
        End Get
        Set(value As Integer)
            If value < 0 Then
                value = 0
            End If
            If value > 255 Then
                value = 255
            End If
            MyClass._mColor = Color.FromArgb(MyClass._mColor.A, value, MyClass._mColor.G, MyClass._mColor.B)
        End Set
    End Property

    ''' <summary> GetColor() As Color </summary>
    Public Function GetColor() As Color Implements sellaTia.TypeLib.IColor.GetColor
        ' Color is a value type, so the caller gets a copy and cannot change this object through
        ' it.
        Return MyClass._mColor
    End Function
    ''' <summary> SetColor(value As Color) </summary>
    Public Sub SetColor(value As Color) Implements sellaTia.TypeLib.IColor.SetColor
        MyClass._mColor = System.Drawing.Color.FromArgb(value.A, value.R, value.G, value.B)
    End Sub
    ''' <summary> SetColor(win32value As Integer) </summary>
    Public Sub SetColor(win32value As Integer) Implements sellaTia.TypeLib.IColor.SetColor
        Try
            ' FromWin32 reads the value as 0x00BBGGRR and returns an opaque colour; for example,
            ' &HFF gives red with alpha 255. On an exception the previous colour stays.
            MyClass._mColor = System.Drawing.ColorTranslator.FromWin32(win32value)
        Catch ex As Exception
            Call GlobalWriteError("clsColor:SetColor", ex, "")
        End Try
    End Sub
End Class
