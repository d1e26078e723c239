' Stand-in for Telerik's RadScriptManager, which no registry here serves. It adds nothing to
' ScriptManager: the page sets only ID and AsyncPostBackTimeout, and ScriptManager renders the
' Ajax scripts through ScriptResource.axd.
Namespace Telerik.Web.UI

    Public Class RadScriptManager
        Inherits System.Web.UI.ScriptManager
    End Class

End Namespace
