Imports System.IO

Module updatexml

    Public Sub createxml(ByVal dir As String)
        Dim ds As New DataSet("files")
        Dim dt As DataTable = ds.Tables.Add("file")
        dt.Columns.Add("name")
        dt.Columns.Add("md5")
        For Each fullpath As String In Directory.GetFiles(dir)
            ' The manifest itself is left out, so running this again in the same folder never
            ' lists update.xml among the files.
            If Not filefolder.issamefile(fullpath, "update.xml") Then
                dt.Rows.Add(filefolder.getfilenameext(fullpath), getmd5(fullpath))
            End If
        Next
        ' No separator is added, so dir must already end with one.
        ds.WriteXml(dir & "update.xml")
    End Sub
End Module
