' Holds the plugin's shared state: display name, menu key and the draw flag. The constructor sets
' up the host service and the menu. Only an instance that finds unEdDMTMain.unEdService unset goes
' on to localise the name and build the menu. A later instance exits early and keeps the default
' "DMT" name.
Partial Public Class unEdDMT
    Implements sellaTia.TypeLib.IPlugin

    Private strPluginName As String = "DMT"
    Private strBaseName As String = "PlugIn_DMT"
    ''' <summary>
    ''' Starts False, so the model is not drawn until the menu's "_Show" item is toggled.
    ''' </summary>
    Private bDrawDMT As Boolean = False

    ''' <summary>
    ''' New instance
    ''' </summary>
    Public Sub New()
        If unEdDMTMain.unEdService Is Nothing Then
            unEdDMTMain.CreateInstanceOfUnEdService()
        Else
            ' The early exit skips localisation and the menu, so only the first instance adds the
            ' menu.
            Exit Sub
        End If

        If Not unEdDMTMain.unEdService Is Nothing Then
            strPluginName = unEdDMTMain.unEdService.GetLanguageCorrectTextOfItem("unEd.unEdMDIForm.PlugIn_DMT.Text")

            ' Only direct children of the main form are searched. The first MenuStrip found gets
            ' the items, and Exit For stops there.
            For Each ctrl As Control In unEdDMTMain.unEdService.GetMainForm.Controls
                If ctrl.GetType Is GetType(MenuStrip) Then
                    AddMenuItems(DirectCast(ctrl, MenuStrip))
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Name of plugin
    ''' </summary>
    Public ReadOnly Property Name() As String Implements sellaTia.TypeLib.IPlugin.Name
        Get
            Return strPluginName
        End Get
    End Property

    ''' <summary>
    ''' name of dll
    ''' </summary>
    Public ReadOnly Property AssemblyName() As String Implements sellaTia.TypeLib.IPlugin.AssemblyName
        Get
            Dim assName As String = System.Reflection.Assembly.GetExecutingAssembly.Location
            ' Only the file name is returned, with no directory.
            Return My.Computer.FileSystem.GetFileInfo(assName).Name
        End Get
    End Property

End Class
