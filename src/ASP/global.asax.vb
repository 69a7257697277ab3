Namespace ASP

    ''' <summary>
    ''' The application class. The precompiled site registers it for ~/global.asax, so every
    ''' request's HttpContext.ApplicationInstance is one of these.
    ''' </summary>
    Public Class global_asax
        Inherits HttpApplication
    End Class

End Namespace
