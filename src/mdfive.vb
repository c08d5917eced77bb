Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Module mdfive

    ''' <summary>
    ''' Hashes the whole file and renders the 16 hash bytes as 32 uppercase hex characters, two per
    ''' byte; byte 10 gives 0A. Finally closes the stream even when hashing throws. Returns Nothing
    ''' when the path is not a file.
    ''' </summary>
    Public Function getmd5(ByVal filepath As String) As String
        Dim fstream As FileStream
        Dim shash As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
        If filefolder.isfile(filepath) Then
            'open the file to be hashed 
            fstream = New FileStream(filepath, FileMode.Open, FileAccess.Read)
            Try
                'compute the hash 
                shash.ComputeHash(fstream)
            Finally
                'close and dispose the file 
                fstream.Close()
                fstream.Dispose()
            End Try
            Dim hash() As Byte = shash.Hash
            Dim hashstr As New StringBuilder

            For Each b As Byte In hash
                hashstr.Append(String.Format("{0:X2}", b))
            Next
            Return hashstr.ToString
        Else
            Return (Nothing)
        End If
    End Function

End Module
