Imports System.Windows.Forms
Friend NotInheritable Class unEdFrmAboutBox

  Private hlp As HelpProvider
  Public Sub New()
    MyBase.New
    ' This call is required by the Windows Form Designer.
    Me.InitializeComponent
    ' Help provider configuration
    unEdMain.SetHelpNavigatorAttributes(hlp,Me)
  End Sub

#Region "Form events"
  Private Sub unEdAboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    'update language
    Dim strSplashFileName As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "unEd_splash.png")
    ' The splash image must sit next to the executable; FromFile throws if it is missing. A copy
    ' is shown so the file is not kept locked.
    Using imgSplash As System.Drawing.Image = System.Drawing.Image.FromFile(strSplashFileName)
      Me.BackgroundImage = New System.Drawing.Bitmap(imgSplash)
    End Using

    ' The generic form translation runs first, so the title and labels that LocalUpdateLanguage
    ' sets afterwards are the values left on screen.
    unEdLanguage.UpdateLanguageOfForm(Me, True)
    LocalUpdateLanguage
  End Sub

  Private Sub unEdAboutBox_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
    ' Frees the Bitmap copy created in the Load handler.
    If Me.BackgroundImage IsNot Nothing Then Me.BackgroundImage.Dispose()
  End Sub
#End Region

#Region "Command events"
  Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
    Me.Close
  End Sub
#End Region

#Region "Password input box"
  Private Sub lblCopyright_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCopyright.Click
    ' InputBox returns an empty string when the user cancels or enters nothing, so the length
    ' check below skips both cases.
    Dim strPsw As String = InputBox(unEdLanguage.UpdateLanguageOfItem("unEdFrmAboutBox.psw"), unEdLanguage.UpdateLanguageOfItem("unEdFrmAboutBox.login"), "", -1, -1)
    If strPsw.Length > 0 Then
      ' The entry is turned into ASCII bytes and then into Base64 text, so the comparison is made
      ' in that encoded form. Characters outside ASCII become question marks before encoding.
      strPsw = System.Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(strPsw))
      If String.Equals(strPsw,"ADMIN_PASSWORD_BASE64_PLACEHOLDER") Then
        ' A match sets the shared admin flag and asks the open main window, looked up by its form
        ' name, to reapply its edit-mode restrictions.
        bAdmin = True
        DirectCast(My.Application.OpenForms.Item("unEdMDIForm"),unEdMDIForm).ApplyEditModeRestriction
      End If
    End If
  End Sub
#End Region

#Region "Updating language"
  Private Sub LocalUpdateLanguage()
    ' Any exception is logged through GlobalWriteError under this method's name instead of
    ' stopping the dialog.
    Try
      ' if user dictionary reading is successful
      If Not LanguageDictionary Is Nothing Then
        ' Update language
        Me.Text = String.Format(unEdLanguage.UpdateLanguageOfItem(Me.Name & ".Text"), ApplicationInfo.ProductName)
        Me.lblName.Text = ApplicationInfo.ProductName
        Me.lblDescription.Text = unEdLanguage.UpdateLanguageOfItem(ApplicationInfo.Description)
        Me.lblCopyright.Text = ApplicationInfo.Copyright
        Me.lblVersion.Text = ApplicationInfo.Version
        Dim strOutput As System.Text.StringBuilder = New System.Text.StringBuilder
        ' The credits start with a translated heading, followed by one block per library: a bullet
        ' title, an optional publisher line, a web address and a blank separator line.
        strOutput.AppendLine(unEdLanguage.UpdateLanguageOfItem("unEdFrmAboutBox.lib_lic"))
        strOutput.AppendLine("")
        strOutput.AppendLine("• GDAL/OGR: Geospatial Data Abstraction software Library")
        strOutput.AppendLine("  Open Source Geospatial Foundation")
        strOutput.AppendLine("  https://gdal.org")
        strOutput.AppendLine("")
        strOutput.AppendLine("• PROJ: coordinate transformation software library")
        strOutput.AppendLine("  Open Source Geospatial Foundation")
        strOutput.AppendLine("  https://proj.org")
        strOutput.AppendLine("")
        ' The MIKE SDK credit appears only for product names containing BRARAREX, in any letter
        ' case.
        If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
          strOutput.AppendLine("• MIKE SDK: software components development kit")
          strOutput.AppendLine("  MIKE Powered by DHI")
          strOutput.AppendLine("  https://www.mikepoweredbydhi.com")
          strOutput.AppendLine("")
        End If
        strOutput.AppendLine("• System.Data.SQLite: SQLite database engine")
        strOutput.AppendLine("  https://system.data.sqlite.org")
        strOutput.AppendLine("")
        strOutput.AppendLine("• SpreadsheetGear: performance spreadsheet components")
        strOutput.AppendLine("  https://www.spreadsheetgear.com")
        strOutput.AppendLine("")
        strOutput.AppendLine("• DockPanel Suite: docking library for .NET")
        strOutput.AppendLine("  http://www.dockpanelsuite.com")
        strOutput.AppendLine("")
        strOutput.AppendLine("• ZedGraph: charting library for .NET")
        strOutput.AppendLine("  https://github.com/zedgraph")
        strOutput.AppendLine("")
        strOutput.AppendLine("• Clipper: polygon & line clipping and offsetting library")
        strOutput.AppendLine("  http://www.angusj.com/delphi/clipper.php")
        strOutput.AppendLine("")
        strOutput.AppendLine("• Free Spire.Office for .NET: documents library")
        strOutput.AppendLine("  Community Edition of the Spire.Office for .NET")
        strOutput.AppendLine("  https://www.e-iceblue.com/Introduce/spire-office-for-net-free.html")
        strOutput.AppendLine("")
        strOutput.AppendLine("• LASzip.Net: reading and writing of LAS/LAZ files")
        strOutput.AppendLine("  https://github.com/shintadono/laszip.net")
        strOutput.AppendLine("")
        Me.TextBoxDescription.Text = strOutput.ToString
        strOutput = Nothing
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmAboutBox:LocalUpdateLanguage", ex, "", "unEd")
    End Try
  End Sub
#End Region

End Class
