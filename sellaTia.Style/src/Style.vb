Imports System.Drawing
Imports sellaTia.TypeLib

''' <summary>
''' The style library as the main program holds it (objStyle): creating it connects to the
''' application service and loads unEdStyle.xml; its members hand on to module unEdStyleMain.
''' </summary>
Public Class Style
    ''' <summary>
    ''' Every new instance runs both setup steps in this order, first the service connection and
    ''' then the XML style load; nothing here prevents a second instance from running them again.
    ''' </summary>
    Public Sub New()
        CreateInstanceOfUnEdService()
        LoadXMLStyleDefinitionFile()
    End Sub

    ''' <summary>
    ''' Each of the three properties reads unEdStyleMain on every access, so callers see whatever
    ''' the module holds at that moment, keyed by String name.
    ''' </summary>
    Public ReadOnly Property StyleMarks As Dictionary(Of String, clsUnEdStyleMark)
        Get
            Return unEdStyleMain.StyleMarks
        End Get
    End Property
    Public ReadOnly Property StyleLines As Dictionary(Of String, clsUnEdStyleLine)
        Get
            Return unEdStyleMain.StyleLines
        End Get
    End Property
    Public ReadOnly Property StyleMultilines As Dictionary(Of String, clsUnEdStyleMultiline)
        Get
            Return unEdStyleMain.StyleMultilines
        End Get
    End Property

    ''' <summary>
    ''' The load and save methods pass the caller's XML node or document straight through and return
    ''' the module's result unchanged.
    ''' </summary>
    Public Function LoadElementPEN(root As Xml.XmlNode) As clsPen
        Return unEdStyleMain.LoadElementPEN(root)
    End Function
    Public Function LoadElementBRUSH(root As Xml.XmlNode) As clsBrush
        Return unEdStyleMain.LoadElementBRUSH(root)
    End Function
    Public Function SaveElementPEN(xmlDoc As Xml.XmlDocument, tmpPEN As IPen) As Xml.XmlElement
        Return unEdStyleMain.SaveElementPEN(xmlDoc, tmpPEN)
    End Function
    Public Function SaveElementBRUSH(xmlDoc As Xml.XmlDocument, tmpBRUSH As IBrush) As Xml.XmlElement
        Return unEdStyleMain.SaveElementBRUSH(xmlDoc, tmpBRUSH)
    End Function

    ''' <summary>
    ''' All arguments are handed on in the same order, including the defaults when omitted: angle
    ''' 0.0, mark_shift 0, thema_style Nothing and is_thema False. thema_style is ByRef here and
    ''' passed as a variable, so the module gets the caller's reference itself.
    ''' </summary>
    Public Sub DrawUnEdStyleMarkOnDC(hDc As Graphics, mark_name As String, X As Int32, y As Int32, size As Single, canvasScaleRate As Double, canvasCurrentScale As Single, NoPixelsInMM As Double, Optional angle As Double = 0.0, Optional mark_shift As Integer = 0, Optional ByRef thema_style As IGraphicObjectStyle = Nothing, Optional is_thema As Boolean = False)
        unEdStyleMain.DrawUnEdStyleMarkOnDC(hDc, mark_name, X, y, size, canvasScaleRate, canvasCurrentScale, NoPixelsInMM, angle, mark_shift, thema_style, is_thema)
    End Sub
    ''' <summary>
    ''' Forwards unchanged to the module; mark_size is 0 when omitted, and thema_style, declared
    ''' ByRef, is passed on as a variable.
    ''' </summary>
    Public Sub DrawUnEdStyleLineOnDC(hDc As Graphics, line_name As String, arrPoints As Point(), canvasScaleRate As Double, canvasCurrentScale As Single, NoPixelsInMM As Double, style As IGraphicObjectEdgeStyle, graphic_object_type As enumGraphicObjectType, Optional mark_size As Single = 0, Optional ByRef thema_style As IGraphicObjectEdgeStyle = Nothing)
        unEdStyleMain.DrawUnEdStyleLineOnDC(hDc, line_name, arrPoints, canvasScaleRate, canvasCurrentScale, NoPixelsInMM, style, graphic_object_type, mark_size, thema_style)
    End Sub
    ''' <summary>
    ''' Same pattern as the line method, but calls the module's multiline drawing with
    ''' multiline_name.
    ''' </summary>
    Public Sub DrawUnEdStyleMultiLineOnDC(hDc As Graphics, multiline_name As String, arrPoints As Point(), canvasScaleRate As Double, canvasCurrentScale As Single, NoPixelsInMM As Double, style As IGraphicObjectEdgeStyle, graphic_object_type As enumGraphicObjectType, Optional mark_size As Single = 0, Optional ByRef thema_style As IGraphicObjectEdgeStyle = Nothing)
        unEdStyleMain.DrawUnEdStyleMultiLineOnDC(hDc, multiline_name, arrPoints, canvasScaleRate, canvasCurrentScale, NoPixelsInMM, style, graphic_object_type, mark_size, thema_style)
    End Sub

    ''' <summary>
    ''' When bIsScalable is omitted, the module receives False.
    ''' </summary>
    Public Sub UpdateUnEdStyleMarkByFeature(mark As clsUnEdStyleMark, f As IFeature, Optional bIsScalable As Boolean = False)
        unEdStyleMain.UpdateUnEdStyleMarkByFeature(mark, f, bIsScalable)
    End Sub
End Class
