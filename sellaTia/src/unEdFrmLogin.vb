''' <summary>
''' Database login: the user name and password go into ApplicationInfo.ConnectionString, which
''' opens the project database. The main window re-applies the edit rights afterwards.
''' </summary>
Friend Class unEdFrmLogin

    Private hlp As HelpProvider

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    Private Sub unEdFrmLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me, True)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' The credentials are appended at the end, so those of an earlier login are cut off
            ' first. Braces are doubled, because the string is a format with {0} for the file.
            Dim strBase As String = ApplicationInfo.ConnectionString
            If strBase.IndexOf("User ID=") > -1 Then strBase = strBase.Substring(0, strBase.IndexOf("User ID="))
            ApplicationInfo.ConnectionString = String.Format("{0}User ID={1};Password={2};", strBase, _
                txtUser.Text.Replace("{", "{{").Replace("}", "}}"), txtPassword.Text.Replace("{", "{{").Replace("}", "}}"))
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            GlobalWriteError("unEdFrmLogin:cmdOK_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
