Namespace ASP

    ''' <summary>
    ''' The site's application class, which the page reaches as its ApplicationInstance.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class

End Namespace
