Imports System.Web

Namespace ASP
    ''' <summary>
    ''' The application class that the page's ApplicationInstance property casts to. The precompiled
    ''' site maps /global.asax to it (bin/global.asax.compiled).
    ''' </summary>
    Public Class global_asax
        Inherits HttpApplication
    End Class
End Namespace
