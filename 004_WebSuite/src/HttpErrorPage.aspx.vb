' Declares an ASP.NET page class with no members of its own, so it inherits all behaviour from
' Page.
Imports System.Web.UI

Public Class HttpErrorPage
    Inherits System.Web.UI.Page

End Class
