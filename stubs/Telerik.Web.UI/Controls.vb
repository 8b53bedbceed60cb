' Stand-in for the commercial Telerik.Web.UI controls, which no registry here serves:
' only the classes and members that the launch page's designer file uses, each handing
' its work on to System.Web. No AJAX behaviour of its own.

Namespace Telerik.Web.UI

    ' Renders its children as they are.
    Public Class RadCodeBlock
        Inherits Control
    End Class

    ' The page's ScriptManager.RegisterStartupScript reaches the output through it.
    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ' Takes attributes, as the designer sets them through IAttributeAccessor.
    Public Class RadAjaxManager
        Inherits WebControl
    End Class

    ' Renders its children in a div, as a Panel does.
    Public Class RadAjaxPanel
        Inherits Panel
    End Class

End Namespace
