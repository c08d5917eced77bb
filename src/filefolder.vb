Imports System.IO

''' <summary>
''' Thin wrappers over FileInfo, File, Directory and My.Computer.FileSystem for name parts,
''' existence checks, copies and moves. Form1 and mdfive use isfile, isdir and copyfile.
''' </summary>
Public Module filefolder

    Public Function getfilenameext(ByVal fullpath As String) As String
        Dim fi As New FileInfo(fullpath)
        Return fi.Name
    End Function
    ''' <summary>
    ''' Cuts the extension's length off the file name. For C:\a\report.txt the name is report.txt
    ''' and the extension .txt has length 4, leaving report.
    ''' </summary>
    Public Function getfilename(ByVal fullpath As String) As String
        Dim fi As New FileInfo(fullpath)
        Dim shortpath As String = getfilenameext(fullpath)
        Return shortpath.Substring(0, shortpath.Length - fi.Extension.Length)
    End Function
    ''' <summary>
    ''' Removes dots and lowercases, so .TXT gives txt. A name without an extension gives an empty
    ''' string.
    ''' </summary>
    Public Function getfileext(ByVal fullpath As String) As String
        Dim fi As New FileInfo(fullpath)
        Return fi.Extension.Replace(".", "").ToLower
    End Function
    Public Function getfilepath(ByVal fullpath As String) As String
        Dim fi As New FileInfo(fullpath)
        Return fi.DirectoryName
    End Function
    ''' <summary>
    ''' Returns the byte count as text. FileInfo.Length throws when the file does not exist.
    ''' </summary>
    Public Function getfilesize(ByVal fullpath As String) As String
        Dim fi As New FileInfo(fullpath)
        Return fi.Length.ToString
    End Function
    Public Function getdatemodified(ByVal fullpath As String) As DateTime
        Dim fi As New FileInfo(fullpath)
        Return fi.LastWriteTime
    End Function

    ''' <summary>
    ''' Both sides are normalised the same way, so a path ending .TXT matches both ".txt" and "txt".
    ''' </summary>
    Public Function issameext(ByVal fullpath As String, ByVal extcompare As String) As Boolean
        Return getfileext(fullpath) = extcompare.Replace(".", "").ToLower
    End Function
    ''' <summary>
    ''' Compares only the final name part, ignoring case, so same-named files in different folders
    ''' count as the same.
    ''' </summary>
    Public Function issamefile(ByVal fullpath As String, ByVal filecompare As String) As Boolean
        Return getfilenameext(fullpath).ToLower = getfilenameext(filecompare).ToLower
    End Function
    Public Function isfile(ByVal fullpath As String) As Boolean
        If File.Exists(fullpath) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function isdir(ByVal fullpath As String) As Boolean
        If Directory.Exists(fullpath) Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Missing files are ignored and delete failures are swallowed, so the file may remain without
    ''' any signal.
    ''' </summary>
    Public Sub deletefile(ByVal fullpath As String)
        If isfile(fullpath) Then
            Try
                File.Delete(fullpath)
            Catch ex As Exception
                'do nothing
            End Try
        End If
    End Sub
    Public Sub movedir(ByVal sourcedir As String, ByVal destdir As String, Optional ByVal overwrite As Boolean = True)
        My.Computer.FileSystem.MoveDirectory(sourcedir, destdir, overwrite)
    End Sub
    Public Sub copydir(ByVal sourcedir As String, ByVal destdir As String, Optional ByVal overwrite As Boolean = True)
        My.Computer.FileSystem.CopyDirectory(sourcedir, destdir, overwrite)
    End Sub
    ''' <summary>
    ''' Overwrite defaults to True, which processmd5 relies on to replace an installed file.
    ''' </summary>
    Public Sub copyfile(ByVal sourcefile As String, ByVal destfile As String, Optional ByVal overwrite As Boolean = True)
        My.Computer.FileSystem.CopyFile(sourcefile, destfile, overwrite)
    End Sub
    ''' <summary>
    ''' Probes by creating and then deleting test.txt in dir. Any exception while writing returns
    ''' False; a failed delete is swallowed and still returns True.
    ''' </summary>
    Public Function iswriteable(ByVal dir As String) As Boolean
        Dim tempdfile As String = dir + "\test.txt"
        Try
            File.WriteAllText(tempdfile, "")
            deletefile(tempdfile)
            Return (True)
        Catch ex As Exception
            Return (False)
        End Try
    End Function
End Module
