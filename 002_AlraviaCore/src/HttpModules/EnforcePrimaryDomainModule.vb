' Redirects page requests that arrive on a host other than the site root's primary domain to the
' same raw URL on that domain, using a permanent 301. Init hooks BeginRequest, so the check runs
' before any page handler. Roots that do not enforce a primary domain, non-GET requests,
' admin-area URLs and local requests pass through unchanged.
Imports Alravia.Core.UI
Imports System.Web

Namespace HttpModules

    Public Class EnforcePrimaryDomainModule : Implements IHttpModule

        Public Sub Init(ByVal context As HttpApplication) Implements IHttpModule.Init
            AddHandler context.BeginRequest, AddressOf Context_BeginRequest
        End Sub

        Public Sub Dispose() Implements IHttpModule.Dispose
        End Sub

        ''' <summary>
        ''' This is where we enforce primary domains such that if the request comes in on a non-primary
        ''' domain we redirect the browser to the primary domain
        ''' </summary>
        Public Sub Context_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)

            Dim context As HttpContext = CType(sender, HttpApplication).Context

            ' Requests whose physical path does not end in .aspx, and requests with no resolved
            ' site root, are never redirected.
            If (context.Request.PhysicalPath.EndsWith(".aspx", StringComparison.OrdinalIgnoreCase) _
            And (Groove.site_root IsNot Nothing)) Then

                If (Not Groove.site_root.enforce_primary_domain) Then
                    Return
                End If

                ' The admin directory setting is stripped of slashes and tildes and uppercased, so
                ' "~/admin/" becomes "/ADMIN/". The raw URL is uppercased before matching against
                ' it.
                Dim admin_path As String = String.Format("/{0}/", CoreSettings.GetSetting( _
                        "ADMIN_Directory").ToUpper.Replace("/", String.Empty).Replace("~", String.Empty))

                ' dont sweat us for non-GET requests in the admin area
                If (Not String.Equals(context.Request.HttpMethod, "GET") Or _
                context.Request.RawUrl.ToUpper.Contains(admin_path) Or _
                context.Request.IsLocal) Then
                    Return
                End If

                Dim url As Uri = context.Request.Url
                ' Lowercasing both sides makes the host comparison case-insensitive.
                If (Not String.Equals(url.Host.ToLower, Groove.site_root.primary_domain.domain_name.ToLower)) Then

                    ' Keeps the scheme up to and including "://", so a request made over https is
                    ' redirected over https.
                    Dim protocol As String = url.ToString.Substring(0, url.ToString.IndexOf("://") + 3)
                    Dim path As String = String.Format("{0}{1}{2}", protocol, Groove.site_root.primary_domain.domain_name, context.Request.RawUrl)

                    ' The whole URL is lowercased before the trailing page name is removed, so
                    ' "/News/Default.aspx" redirects to "/news/".
                    If (path.EndsWith("default.aspx", StringComparison.OrdinalIgnoreCase)) Then
                        path = path.ToLower.Replace("default.aspx", String.Empty)
                    End If

                    context.Response.Clear()
                    context.Response.StatusCode = 301 'permanent
                    context.Response.AddHeader("location", path)
                    ' Ends the response here, so no later pipeline stage or page handler runs for
                    ' this request.
                    context.Response.End()

                End If

            End If

        End Sub

    End Class

End Namespace
