Imports System.Drawing
Imports sellaTia.TypeLib

''' <summary>
''' A single named mark with its drawing definition and font colour.
''' </summary>
Public Class clsUnEdStyleMark
    Private _mName As String
    Private _mFontColor As IColor
    Private _mDefinition As clsUnEdStyleDefinition
    Private _mIsScalable As Boolean

    Sub New()
        Me._mName = ""
        Me._mFontColor = New clsColor
        ' A definition is created per mark, so Definition is not Nothing after construction.
        Me._mDefinition = New clsUnEdStyleDefinition
        ' Marks are not scalable unless this is set to True.
        Me._mIsScalable = False
    End Sub

    ''' <summary>
    ''' Represents the mrak's name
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
    ''' Represents the color of the font that will be used to paint the mark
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
    ''' Represents the definition of the mark's drawing in the matrix
    ''' </summary>
    Public Property Definition As clsUnEdStyleDefinition
        Get
            Return Me._mDefinition
        End Get
        Set(value As clsUnEdStyleDefinition)
            ' Keeps the given object by reference; two marks given the same definition share
            ' edits.
            Me._mDefinition = value
        End Set
    End Property

    ''' <summary>
    ''' Represents the property that defines if the mark is scalable
    ''' </summary>
    Public Property IsScalable As Boolean
        Get
            Return Me._mIsScalable
        End Get
        Set(value As Boolean)
            Me._mIsScalable = value
        End Set
    End Property
End Class
