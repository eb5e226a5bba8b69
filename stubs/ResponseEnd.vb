' Host-level workaround for Mono 6.8's Response.End (Response.Redirect, Server.Transfer), registered as a
' module in each site's web.config. Mono ends a request by aborting its thread, and a Catch that
' takes the ThreadAbortException hands it on at its end only while the Catch's frame lies no deeper
' in the stack than a mark that every caught exception and every Finally run by an exception
' raises, and only Thread.ResetAbort lowers. After a caught exception in a shallower frame (an
' error that a page's Load caught), a Redirect in a Try deeper down is kept by its Catch: the page
' goes on past the Redirect, renders, and the thread keeps the abort pending; a later request on
' that thread gets it (ResetAbort: no abort was requested), and after the site's AppDomain reloads
' (a new assembly in bin) the abort's state object is gone and Mono aborts the whole server
' (SIGABRT in Thread.GetAbortExceptionState). The module lowers the mark at the start of the
' handler and between the page's stages, ends the request there if an abort is still pending (as
' the Catch would have), and leaves no abort pending on the thread at the request's end.
Imports System.Threading
Imports System.Web
Imports System.Web.UI

Public Class ResponseEndModule
    Implements IHttpModule

    Public Sub Init(ByVal app As HttpApplication) Implements IHttpModule.Init
        AddHandler app.PreRequestHandlerExecute, AddressOf OnHandlerStart
        AddHandler app.EndRequest, AddressOf OnEndRequest
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub

    Private Shared Function AbortPending() As Boolean
        Return (Thread.CurrentThread.ThreadState And ThreadState.AbortRequested) <> 0
    End Function

    ' A self-abort caught and reset: ResetAbort is what lowers the mark.
    Private Shared Sub LowerMark()
        Try
            Thread.CurrentThread.Abort()
        Catch ex As ThreadAbortException
            Thread.ResetAbort()
        End Try
    End Sub

    Private Sub OnHandlerStart(ByVal sender As Object, ByVal e As EventArgs)
        LowerMark()
        Dim page As Page = TryCast(HttpContext.Current.Handler, Page)
        If page Is Nothing Then Return
        AddHandler page.InitComplete, AddressOf OnStage
        AddHandler page.PreLoad, AddressOf OnPreLoad
        AddHandler page.LoadComplete, AddressOf OnStage
        AddHandler page.PreRenderComplete, AddressOf OnStage
        AddHandler page.SaveStateComplete, AddressOf OnStage
    End Sub

    ' Load's handlers are all joined by now (Handles, AutoEventWireup): this one runs after them.
    Private Sub OnPreLoad(ByVal sender As Object, ByVal e As EventArgs)
        OnStage(sender, e)
        AddHandler CType(sender, Page).Load, AddressOf OnStage
    End Sub

    Private Sub OnStage(ByVal sender As Object, ByVal e As EventArgs)
        If AbortPending() Then
            Thread.ResetAbort()
            HttpContext.Current.Response.End()
        End If
        LowerMark()
    End Sub

    Private Sub OnEndRequest(ByVal sender As Object, ByVal e As EventArgs)
        If AbortPending() Then Thread.ResetAbort()
    End Sub
End Class
