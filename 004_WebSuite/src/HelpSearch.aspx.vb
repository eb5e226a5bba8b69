''' <summary>
''' ASP.NET page class with no members of its own; everything comes from System.Web.UI.Page.
''' </summary>
Public Class HelpSearch
    Inherits System.Web.UI.Page

End Class
