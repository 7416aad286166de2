' Stand-in for the two controls of the third-party web UI library that the page uses. That
' library is served by no package registry, so these are plain ASP.NET controls with only what
' the page calls.
Imports System.Web.UI

Namespace Telerik.Web.UI

    ''' <summary>
    ''' Holds the controls parsed into it and renders them where it stands.
    ''' </summary>
    Public Class RadCodeBlock
        Inherits Control
    End Class

    ''' <summary>
    ''' The page's ASP.NET AJAX script manager.
    ''' </summary>
    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

End Namespace
