Friend NotInheritable Class unEdFrmSplash

    Private hlp As HelpProvider

    Public Sub New()

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        SetHelpNavigatorAttributes(hlp, Me)

    End Sub

    Private Sub unEdFrmSplash_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim pngFileName As String

        Cursor = Cursors.WaitCursor
        ' Repaint now so the wait cursor appears before language and image loading start.
        Refresh()

        'load language
        UpdateLanguageOfForm(Me, True)

        'set form title
        Text = String.Empty

        'set product name and version
        lblProductAndVersion.Text = String.Format("{0} ({1})", ApplicationInfo.ProductName, ApplicationInfo.Version)

        'load backgroundimage of this splashscreen
        pngFileName = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "unEd_splash.png")
        ' Image.FromFile throws if the PNG is missing, and keeps the file locked while the image
        ' is in use.
        BackgroundImage = Image.FromFile(pngFileName)

    End Sub

    Private Sub unEdFrmSplash_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        'redraw so that the labels are shown
        Refresh()
        lblWaitInfo.Refresh()
        lblProductAndVersion.Refresh()
    End Sub

    Private Sub unEdFrmSplash_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        'release the background image and its file
        If BackgroundImage IsNot Nothing Then
            BackgroundImage.Dispose()
        End If
    End Sub
End Class
