''' <summary>
''' A plug-in DLL. The main program creates every class that implements this, hands it the canvas
''' mouse events and redraws, and calls RunFunction by name; plug-ins call each other the same way.
''' AssemblyName is the DLL's file name.
''' </summary>
Public Interface IPlugin
    ReadOnly Property Name As String
    ReadOnly Property AssemblyName As String
    Function RunFunction(function_name As String, ParamArray parameters() As Object) As Boolean
    Function Event_MouseDown(sender As Object, e As MouseEventArgs, mode As enumWorkingMode, no_pixels_in_m As Double, coor As unEdPoint, list_of_tables As List(Of String)) As Boolean
    Function Event_MouseMove(sender As Object, e As MouseEventArgs, mode As enumWorkingMode, no_pixels_in_m As Double, coor As unEdPoint, list_of_tables As List(Of String)) As Boolean
    Function Event_MouseUp(sender As Object, e As MouseEventArgs, mode As enumWorkingMode, no_pixels_in_m As Double, coor As unEdPoint, list_of_tables As List(Of String)) As Boolean
    Function RedrawBackground(hDc As Graphics, drawRect As Rectangle, canvasZoomRect As Rectangle, canvasMarginXY As Point, canvasScaleRate As Double) As Boolean
    Function RedrawForeground(hDc As Graphics, drawRect As Rectangle, canvasZoomRect As Rectangle, canvasMarginXY As Point, canvasScaleRate As Double) As Boolean
End Interface
