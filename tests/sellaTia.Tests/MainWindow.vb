''' <summary>
''' The main window of the test run: made as the start makes it and loaded (settings, language, plug-in
''' list, GDAL), not shown. The host's service and the plug-ins find the first main window of the
''' process, so the tests share one.
''' </summary>
Friend Module MainWindow

    Private Class LoadedMainForm
        Inherits unEdMDIForm
        Public Sub New()
            OnLoad(EventArgs.Empty)
            CreateHandle()
        End Sub
    End Class

    Friend Function Form() As unEdMDIForm
        If System.Windows.Forms.Application.OpenForms("unEdMDIForm") Is Nothing Then
            Dim loaded As New LoadedMainForm
        End If
        Return CType(System.Windows.Forms.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
    End Function

End Module
