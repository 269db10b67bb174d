Namespace ASP
''' <summary>
''' Adds no members, so the application runs with HttpApplication's default behaviour.
''' </summary>
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class global_asax
    Inherits System.Web.HttpApplication
End Class
End Namespace
