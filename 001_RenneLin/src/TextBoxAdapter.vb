''' <summary>
''' Host: Mono's TextBox writes a multi-line box's text after a line break and the writer's indentation tabs, which a
''' browser keeps as the box's text. This adapter renders the box unindented.
''' </summary>
Public Class TextBoxAdapter
    Inherits System.Web.UI.Adapters.ControlAdapter

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        Dim indent = writer.Indent
        writer.Indent = 0
        MyBase.Render(writer)
        writer.Indent = indent
    End Sub
End Class

''' <summary>
''' Host: Mono builds each request's browser capabilities without the control adapters of App_Browsers; this module
''' (web.config) gives them the TextBox adapter.
''' </summary>
Public Class TextBoxAdapterModule
    Implements IHttpModule

    Public Sub Init(app As HttpApplication) Implements IHttpModule.Init
        AddHandler app.PreRequestHandlerExecute, Sub() app.Request.Browser.Adapters(GetType(TextBox)) = GetType(TextBoxAdapter)
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
