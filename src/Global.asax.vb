Imports System.Web

Namespace ASP

    ' The site's application class; the page's ApplicationInstance casts to it.
    Public Class GlobalParam
        Inherits HttpApplication
    End Class

End Namespace
