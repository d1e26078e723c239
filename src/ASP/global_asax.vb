Namespace ASP

    ''' <summary>
    ''' The site's application class, named by the designer file's ApplicationInstance property.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class

End Namespace
