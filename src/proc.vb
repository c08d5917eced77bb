Imports System.Management
Imports System.Management.ManagementClass
Imports System.Management.ManagementObjectCollection
Imports System.Security.Principal
Public Module proc

    ''' <summary>
    ''' Names are matched without the .exe extension. Returns True if at least one such process
    ''' exists.
    ''' </summary>
    Public Function isrunning(ByVal procname As String) As Boolean
        If Process.GetProcessesByName(procname).Count > 0 Then
            Return (True)
        End If
        Return (False)
    End Function
End Module
