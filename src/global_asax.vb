Namespace ASP

    ' The application class that the page's ApplicationInstance property names; ASP.NET generates it
    ' only when it compiles a web site from source.
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class

End Namespace
