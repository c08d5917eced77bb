''' <summary>
''' Checks the filefolder helpers against one three-byte file in a fresh temporary folder. It covers
''' name and extension splitting, size, modification time, name and extension comparison, copying,
''' moving, deleting and writeability.
''' </summary>
Public Class filefoldertests

    <Fact>
    Public Sub file_helpers_give_right_answers()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim f As String = Path.Combine(dir, "Data.Old.TXT")
        File.WriteAllText(f, "abc")

        Assert.Equal("Data.Old.TXT", filefolder.getfilenameext(f))
        ' The name drops only the text after the last dot.
        Assert.Equal("Data.Old", filefolder.getfilename(f))
        ' The extension comes back lowercased and without its dot.
        Assert.Equal("txt", filefolder.getfileext(f))
        Assert.Equal(dir, filefolder.getfilepath(f))
        ' Size is returned as text: "abc" is three bytes, giving "3".
        Assert.Equal("3", filefolder.getfilesize(f))
        Assert.Equal(File.GetLastWriteTime(f), filefolder.getdatemodified(f))
        ' Only file names are compared, ignoring case and folder.
        Assert.True(filefolder.issamefile(f, "/elsewhere/data.old.txt"))
        Assert.False(filefolder.issamefile(f, Path.Combine(dir, "Data.txt")))
        ' A leading dot and letter case are ignored, while an inner part such as "old" does not
        ' match.
        Assert.True(filefolder.issameext(f, ".Txt"))
        Assert.False(filefolder.issameext(f, "old"))

        filefolder.copyfile(f, Path.Combine(dir, "copy.txt"))
        ' dir has no trailing separator here, so dir & "2" is a sibling folder.
        filefolder.copydir(dir, dir & "2")
        filefolder.movedir(dir & "2", dir & "3")
        Assert.True(filefolder.isfile(Path.Combine(dir & "3", "copy.txt")))
        ' After the move the source folder no longer exists.
        Assert.False(filefolder.isdir(dir & "2"))
        filefolder.deletefile(f)
        Assert.False(filefolder.isfile(f))

        Assert.True(filefolder.iswriteable(dir))
        Assert.False(filefolder.isfile(dir & "\test.txt"))
        ' A folder that does not exist is reported as not writeable.
        Assert.False(filefolder.iswriteable(Path.Combine(dir, "missing")))
    End Sub
End Class
