Imports System.Drawing
Imports sellaTia.TypeLib

''' <summary>
''' A named group of marks sharing one font colour.
''' </summary>
Public Class clsUnEdStyleMultiMark
    Private _mName As String
    Private _mFontColor As IColor
    Private _mWithMark As List(Of clsUnEdStyleWithMark)

    Sub New()
        Me._mName = ""
        Me._mFontColor = New clsColor
        ' The list is created here, so WithMark is not Nothing unless a caller sets it so.
        Me._mWithMark = New List(Of clsUnEdStyleWithMark)
    End Sub

    ''' <summary>
    ''' Represents the multimark's name
    ''' </summary>
    Public Property Name As String
        Get
            Return Me._mName
        End Get
        Set(value As String)
            Me._mName = value
        End Set
    End Property

    ''' <summary>
    ''' Represents the color of the font that will be used to paint the multimark
    ''' </summary>
    Public Property FontColor As IColor
        Get
            Return Me._mFontColor
        End Get
        Set(value As IColor)
            Me._mFontColor = value
        End Set
    End Property

    ''' <summary>
    ''' Represents the list of independend marks 
    ''' </summary>
    Public Property WithMark As List(Of clsUnEdStyleWithMark)
        Get
            Return Me._mWithMark
        End Get
        Set(value As List(Of clsUnEdStyleWithMark))
            ' Replaces the whole list; the caller's list object is kept, not copied.
            Me._mWithMark = value
        End Set
    End Property

End Class
