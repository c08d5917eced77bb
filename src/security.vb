Imports System.Runtime.InteropServices

Imports Microsoft.Win32.SafeHandles
Imports System.DirectoryServices
Imports System.Security.Principal

Public Module security

    'lets see if we have admin rights while running as current user
    Public Function IsRunAsAdmin() As Boolean
        ' Under UAC, a non-elevated administrator's token filters out the Administrators group, so
        ' this is usually False until the process is elevated.
        Dim wId As WindowsIdentity = WindowsIdentity.GetCurrent
        Dim wPrincipal As WindowsPrincipal = New WindowsPrincipal(wId)
        Dim adminRole As WindowsBuiltInRole = WindowsBuiltInRole.Administrator
        Return wPrincipal.IsInRole(adminRole)
    End Function

    ' check if windows process is targeted to run as admin (like ctrl+right click runas)
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Private Function OpenProcessToken(ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As UInt32, ByRef TokenHandle As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' TokenInformation is a ByRef Integer, so the buffer is one 4-byte integer, which is why the
    ''' caller passes length 4.
    ''' </summary>
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Private Function GetTokenInformation(ByVal TokenHandle As IntPtr, ByVal TokenInformationClass As Integer, ByRef TokenInformation As Integer, ByVal TokenInformationLength As Integer, ByRef ReturnLength As Integer) As Boolean
    End Function
    ''' <summary>
    ''' Opens this process's token for reading, queries its elevation information and reports
    ''' whether the flag is nonzero. A failed open throws Win32Exception carrying the last Win32
    ''' error.
    ''' </summary>
    Public Function IsProcessElevated() As Boolean
        Dim processHandle As IntPtr = System.Diagnostics.Process.GetCurrentProcess.Handle
        Dim tokenHandle As IntPtr
        Dim TOKEN_READ As UInt32 = &H20008
        Dim ret As Boolean
        Dim elevated As Boolean
        ret = OpenProcessToken(processHandle, TOKEN_READ, tokenHandle)
        ' Wrapped before the result check so the Finally below closes the token through
        ' ReleaseHandle. A zero handle from a failed open counts as invalid and is not closed.
        Dim safeHandle As SafeTokenHandle = New SafeTokenHandle(tokenHandle)
        If (ret = False) Then
            Throw New System.ComponentModel.Win32Exception(System.Runtime.InteropServices.Marshal.GetLastWin32Error())
        Else
            Try
                ' TokenElevation (class 20) holds a nonzero TokenIsElevated when the token is elevated
                Dim tokenelevation, returnlength As Integer
                ' And evaluates both sides, so the result is True only when the call succeeded and
                ' the flag is nonzero.
                elevated = GetTokenInformation(tokenHandle, 20, tokenelevation, 4, returnlength) And tokenelevation <> 0
            Catch
                Throw New System.ComponentModel.Win32Exception(System.Runtime.InteropServices.Marshal.GetLastWin32Error())
            Finally
                safeHandle.Dispose()
            End Try
            Return elevated
        End If
    End Function
End Module

' required here for IsProcessElevated function
Friend Class SafeTokenHandle
    Inherits SafeHandleZeroOrMinusOneIsInvalid
    ''' <summary>
    ''' Used only by ReleaseHandle to close the token.
    ''' </summary>
    Friend Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal handle As IntPtr) As Boolean
    ''' <summary>
    ''' The parameterless form leaves the handle invalid; the interop marshaller creates SafeHandle
    ''' subclasses this way.
    ''' </summary>
    Private Sub New()
        MyBase.New(True)
    End Sub
    ''' <summary>
    ''' Passing True for ownsHandle makes disposal close the wrapped token.
    ''' </summary>
    Friend Sub New(ByVal handle As IntPtr)
        MyBase.New(True)
        MyBase.SetHandle(handle)
    End Sub
    ''' <summary>
    ''' The SafeHandle base calls this for a valid owned handle. Returning CloseHandle's result
    ''' reports whether the release succeeded.
    ''' </summary>
    Protected Overrides Function ReleaseHandle() As Boolean
        Return SafeTokenHandle.CloseHandle(MyBase.handle)
    End Function
End Class
