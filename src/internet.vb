Imports System.Net

Module internet

    Public Function isonline() As Boolean
        If My.Computer.Network.IsAvailable Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Saves the file into the startup folder under the text after the last slash, so a URL ending
    ''' /update/update.xml becomes update.xml there. Failures show a message box and return
    ''' normally, so callers cannot tell the download failed.
    ''' </summary>
    Public Sub downloadfile(ByVal url As String)
        Dim file As String = url.Substring(url.LastIndexOf("/") + 1)
        Try
            Dim wclient As New WebClient()
            wclient.DownloadFile(url, Application.StartupPath & "\" & file)
        Catch ex As HttpListenerException
            MsgBox("Error accessing " & url & " - " & ex.Message)
        Catch ex As Exception
            MsgBox("Error accessing " & url & " - " & ex.Message)
        End Try

    End Sub
End Module
