' Maps friendly .aspx URLs that have no file on disk to default.aspx with the matching node's id,
' keeping the original query string. On BeginRequest the path is uppercased and made relative to
' the application, then looked up as a node's rewritten virtual path under the current root. When
' no node matches, the path is left alone and the request goes on to the missing file. A failed
' rewrite is logged only when logging is enabled.
Imports Alravia.Base
Imports Alravia.Core.BLL
Imports Alravia.Core.UI
Imports System.Web

Namespace HttpModules

    Public Class UrlRewrite : Implements IHttpModule

        Public Sub Dispose() Implements IHttpModule.Dispose
        End Sub

        Public Sub Init(ByVal context As HttpApplication) Implements IHttpModule.Init
            AddHandler context.BeginRequest, AddressOf Context_BeginRequest
        End Sub

        Public Sub Context_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)

            Dim context As HttpContext = CType(sender, HttpApplication).Context
            Dim admin_path As String = String.Format("/{0}/", CoreSettings.GetSetting( _
                        "ADMIN_Directory").ToUpper.Replace("/", String.Empty).Replace("~", String.Empty))
            ' The path is uppercased before the application path is cut off, so an application at
            ' "/site" turns "/site/News.aspx" into "/NEWS.ASPX".
            Dim path_info As String = context.Request.Path.ToUpper
            Dim appPath As String = context.Request.ApplicationPath
            If Not appPath = "/" Then path_info = path_info.Substring(appPath.Length)
            Dim requestPath As String = String.Format("{0}{1}", appPath, path_info)
            ' Any real file at the rebuilt path is served as is and is never rewritten.
            Dim pathExists As Boolean = System.IO.File.Exists(context.Server.MapPath(requestPath))

            ' Contains, not EndsWith, so ".ASPX" anywhere in the path qualifies. Paths under the
            ' admin directory are excluded.
            If (path_info.Contains(".ASPX") And Not path_info.StartsWith(admin_path) And Not pathExists) Then

                Dim r As Root = Root.GetCurrentRoot()
                ' An unknown host has no root and is left to the 404 of the missing file.
                If r Is Nothing Then Return
                ' The lookup is given the uppercased, application-relative path.
                Dim n As Node = Node.GetNodeByVirtualPathRewritten(r.root_id, path_info)

                Try
                    If (n IsNot Nothing) Then
                        ' For node 42 and a request query of "a=1", the target becomes
                        ' "~/default.aspx?node=42&a=1". Passing False leaves the client base path
                        ' as it was.
                        context.RewritePath(String.Format("~/default.aspx?node={0}{1}", n.node_id.ToString, GetQueryString(context)), False)
                    End If
                Catch ex As Exception
                    If (Globals.Settings.EnableLogging) Then
                        Dim cp As String = String.Format("/default.aspx?node={0}{1}", n.node_id.ToString, GetQueryString(context))
                        EventLogger.Write(String.Concat(path_info, " -> ", cp, " (", ex.Message, ")"), "UrlRewrite", True)
                    End If
                End Try
            End If

        End Sub

        ''' <summary>
        ''' An empty query string yields an empty string; otherwise "&amp;" is placed in front so it
        ''' can follow the node parameter.
        ''' </summary>
        Private Shared Function GetQueryString(ByVal context As HttpContext) As String
            Dim s As String = context.Request.QueryString.ToString

            If Not String.IsNullOrEmpty(s) Then
                Return String.Format("&{0}", s)
            Else
                Return String.Empty
            End If

        End Function

    End Class

End Namespace
