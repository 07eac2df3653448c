' Gives admin pages a master page and a theme taken from core settings, then swaps the theme's
' header output for the HTML in that theme's CSS manifest. OnPreInit fills MasterPageFile only
' when nothing set it earlier, and sets Theme only when ADMIN_Theme is non-empty. Render acts on
' that Theme value, so the theme chosen in PreInit decides what header HTML is written.
Namespace UI
    Public Class BaseAdminPage
        Inherits Base.UI.BasePage

        Protected Overrides Sub OnPreInit(ByVal e As System.EventArgs)
            MyBase.OnPreInit(e)
            If String.IsNullOrEmpty(Me.MasterPageFile) Then
                Me.MasterPageFile = String.Format("{0}{1}", Groove.path_admin_masters, CoreSettings.GetSetting("ADMIN_MasterPage"))
            End If
            'default admin theme
            If (String.IsNullOrEmpty(CoreSettings.GetSetting("ADMIN_Theme")) = False) Then
                Me.Theme = CoreSettings.GetSetting("ADMIN_Theme")
            End If


        End Sub

        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

            'If page theme is set - remove theme css file
            If (Not Me.Theme Is Nothing) Then
                RemoveAppThemeGeneratedHtmlLinks()
                'The following defaults to the application theme header html
                Dim manifest As BLL.ThemeCSSManifest = BLL.ThemeCSSManifest.GetThemeCSSManifest(Me.Theme)
                Dim html As String = manifest.GetHeaderHtml
                If String.IsNullOrEmpty(html) = False Then
                    ' The manifest HTML is added before MyBase.Render runs, so it is written as
                    ' part of this response's head.
                    Me.Page.Header.Controls.Add(New System.Web.UI.LiteralControl(html))
                End If
                manifest = Nothing
            End If

            MyBase.Render(writer)
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            MyBase.OnLoad(e)
        End Sub

    End Class
End Namespace
