''' <summary>
''' STAND-IN for ScriptManager.RegisterClientScriptBlock of System.Web.Extensions, which the page's RunScript calls.
''' Mono's returns without registering anything when the page has no ScriptManager control, where Microsoft's
''' falls back to Page.ClientScript; this one does what Microsoft's does. Declared in the global namespace, it is
''' found before the imported System.Web.UI.ScriptManager.
''' </summary>
Public NotInheritable Class ScriptManager
    Public Shared Sub RegisterClientScriptBlock(ByVal page As Page, ByVal type As Type, ByVal key As String, ByVal script As String, ByVal addScriptTags As Boolean)
        If UI.ScriptManager.GetCurrent(page) IsNot Nothing Then
            UI.ScriptManager.RegisterClientScriptBlock(page, type, key, script, addScriptTags)
        Else
            page.ClientScript.RegisterClientScriptBlock(type, key, script, addScriptTags)
        End If
    End Sub
End Class
