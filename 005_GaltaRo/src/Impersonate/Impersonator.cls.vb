Imports System.Runtime.InteropServices
Namespace Impersonate
Public Class Impersonator
    Implements IDisposable

    ' Members
    Private impersonationContext As System.Security.Principal.WindowsImpersonationContext

    ' Security permission demand
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, UnmanagedCode:=True)>
    Public Sub Dispose()
        ' This Dispose and the IDisposable implementation Dispose1 both end impersonation through
        ' UndoImpersonation, so calling both undoes it only once.
        UndoImpersonation()
    End Sub

    ' Get access token for user and impersonate using this token.
    Public Sub New(ByVal userName As String, ByVal domainName As String, ByVal password As String)
        impersonationContext = Nothing
        ' Impersonation starts here and stays active on the current thread until Dispose. If any
        ' step fails the constructor throws, leaving no object to dispose.
        ImpersonateValidUser(userName, domainName, password)
    End Sub

#Region "Constants and p/invokes"
#Region "Logon type"
    Private Const LOGON32_LOGON_INTERACTIVE As Integer = 2
#End Region
#Region "Logon provider"
    Private Const LOGON32_PROVIDER_DEFAULT As Integer = 0
#End Region
#Region "Win32 API Call LogonUser"
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Private Shared Function LogonUser(ByVal lpszUserName As String, _
                                         ByVal lpszDomain As String, _
                                         ByVal lpszPassword As String, _
                                         ByVal dwLogonType As Integer, _
                                         ByVal dwLogonProvider As Integer, _
                                         ByRef phToken As IntPtr) As Integer
    End Function
#End Region
#Region "Win32 API Call DuplicateToken"
    <DllImport("advapi32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function DuplicateToken(ByVal hToken As IntPtr, _
                                                            ByVal impersonationLevel As Integer, _
                                                            ByRef hNewToken As IntPtr) As Integer
    End Function
#End Region
#Region "Win32 API Call RevertToSelf"
    <DllImport("advapi32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function RevertToSelf() As Boolean
    End Function
#End Region
#Region "Win32 API Call CloseHandle"
    <DllImport("kernel32.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function CloseHandle(ByVal handle As IntPtr) As Boolean
    End Function
#End Region
#End Region

#Region "Private methods."
    ' Logs on the user and impersonates using a duplicate of the token.
    Private Sub ImpersonateValidUser(ByVal userName As String, ByVal domain As String, ByVal password As String)
        Dim tempWindowsIdentity As System.Security.Principal.WindowsIdentity = Nothing
        Dim token As IntPtr = IntPtr.Zero
        Dim tokenDuplicate As IntPtr = IntPtr.Zero

        Try
            ' RevertToSelf first drops any impersonation already on the thread, so LogonUser and
            ' the token work run under the process identity.
            If (RevertToSelf()) Then
                ' Each Win32 call returns nonzero on success. On failure, a Win32Exception is
                ' built from GetLastWin32Error, which holds the error because the declarations set
                ' SetLastError.
                If (LogonUser(userName, domain, password, LOGON32_LOGON_INTERACTIVE, LOGON32_PROVIDER_DEFAULT, token) <> 0) Then
                    ' The logon token is duplicated at the level given by the second argument, and
                    ' a WindowsIdentity over the duplicate supplies the Impersonate call.
                    If (DuplicateToken(token, 2, tokenDuplicate) <> 0) Then
                        tempWindowsIdentity = New System.Security.Principal.WindowsIdentity(tokenDuplicate)
                        impersonationContext = tempWindowsIdentity.Impersonate()
                    Else
                        Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
                    End If
                Else
                    Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
                End If
            Else
                Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
            End If
        Finally
            ' Finally runs on success and after every throw above, so the identity is disposed and
            ' both token handles are closed whichever step failed. A zero handle means that step
            ' was never reached.
            If tempWindowsIdentity IsNot Nothing Then
                tempWindowsIdentity.Dispose()
            End If
            If token <> IntPtr.Zero Then
                CloseHandle(token)
            End If
            If tokenDuplicate <> IntPtr.Zero Then
                CloseHandle(tokenDuplicate)
            End If
        End Try
    End Sub

    ' Stops impersonation.
    Private Sub UndoImpersonation()
        If impersonationContext IsNot Nothing Then
            impersonationContext.Undo()
            ' Clearing the field makes later calls a no-op, so Undo runs at most once per
            ' instance.
            impersonationContext = Nothing
        End If
    End Sub

#End Region


    Public Sub Dispose1() Implements IDisposable.Dispose
        UndoImpersonation()
    End Sub
End Class
End Namespace
