Imports System.Drawing
Imports sellaTia.TypeLib

''' <summary>
''' A named multiline: its lines plus the marks placed along it, sharing one font colour.
''' </summary>
Public Class clsUnEdStyleMultiline
    Private _mName As String
    Private _mFontColor As IColor
    Private _mWithMark As List(Of clsUnEdStyleWithMark)
    Private _mWithLine As List(Of clsUnEdStyleWithLine)


    Sub New()
        Me._mName = ""
        ' Each new instance gets its own colour object rather than a shared one.
        Me._mFontColor = New clsColor
        ' Both lists start empty, not Nothing, so callers can Add straight away.
        Me._mWithMark = New List(Of clsUnEdStyleWithMark)
        Me._mWithLine = New List(Of clsUnEdStyleWithLine)
    End Sub

    ''' <summary>
    ''' Represents the multiline's name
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
    ''' Represents the color of the font that will be used to paint the multiline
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
    ''' Represents the list of the marks that are part of the multiline 
    ''' </summary>
    Public Property WithMark As List(Of clsUnEdStyleWithMark)
        Get
            Return Me._mWithMark
        End Get
        Set(value As List(Of clsUnEdStyleWithMark))
            Me._mWithMark = value
        End Set
    End Property

    ''' <summary>
    ''' represents the list of the lines all of them are part of the multilime
    ''' </summary>
    Public Property WithLine As List(Of clsUnEdStyleWithLine)
        Get
            Return Me._mWithLine
        End Get
        Set(value As List(Of clsUnEdStyleWithLine))
            ' The list object passed in is kept by reference; later edits to it show here.
            Me._mWithLine = value
        End Set
    End Property
End Class
