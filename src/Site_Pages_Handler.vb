' Serves each request by building a vPage whose constructor does all the work. It loads settings
' into Constans, maps the last URL segment to a page type with PageTypePathParser, loads the
' matching skin control, runs the page and sets caching.
Imports System.Configuration
Imports System.Web
Imports System.Web.UI

Public Class Site_Pages_Handler
    Implements System.Web.IHttpHandler
    Public Sub ProcessRequest(ByVal Context As System.Web.HttpContext) Implements IHttpHandler.ProcessRequest
        Dim p As vPage = New vPage(Context)
    End Sub
    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            ' The handler keeps no fields, so one instance can serve many requests.
            Return True
        End Get
    End Property
End Class

Public Class vPage : Inherits System.Web.UI.Page
    Public Sub New(ByVal Context As System.Web.HttpContext)
        Constans.CurrentCulture = System.Configuration.ConfigurationManager.AppSettings("CurrentCulture").ToLower()
        Constans.Skin = System.Configuration.ConfigurationManager.AppSettings("SkinID")

        Dim FN As String = Context.Request.Url.AbsolutePath
        ' Only the last path segment is parsed: "/shop/m~c-5.aspx" gives "m~c-5.aspx", which maps
        ' to Skin/products.ascx.
        If FN.IndexOf("/") > -1 Then FN = FN.Substring(FN.LastIndexOf("/") + 1)
        ' Main function to correct site correct page:
        Dim LocalPath As String = Context.Server.MapPath("default.aspx")
        If LocalPath.Length > 0 Then
            ' Keeps the folder up to and including the last separator, so skin paths can be
            ' appended directly.
            LocalPath = LocalPath.Substring(0, LocalPath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        End If
        Constans.LocalPath = LocalPath
        Dim PT As PageTypePathParser = New PageTypePathParser(FN)

        Dim path As String = Constans.Skin & "/" & PT.PageType & ".ascx"
        ' A page type with no control file under the site folder falls back to the skin's 404
        ' control.
        If IO.File.Exists(LocalPath & path) = False Then
            path = Constans.Skin & "/404.ascx"
        End If

        Dim c As Control = Me.LoadControl(path)
        Me.Controls.Add(c)
        ' The control is added before ProcessRequest, so the page lifecycle run there renders it.
        Me.ProcessRequest(Context)

        If FN.IndexOf("buy.aspx") = -1 Then
            Context.Response.Cache.SetExpires(Now.AddSeconds(CDbl(ConfigurationManager.AppSettings("OutputCacheDuration"))))
            Context.Response.Cache.SetCacheability(HttpCacheability.Public)
        End If
    End Sub
End Class
