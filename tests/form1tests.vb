Imports System.Net
Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' These tests share running processes, files in the form's localpath and
''' WebRequest.DefaultWebProxy, which is why the assembly turns off parallel test runs.
''' </summary>
Public Class form1tests

    Private Function tempdir() As String
        ' A trailing separator is appended because callers join names straight on, as in tempdir()
        ' & "edsa", and createxml adds "update.xml" the same way.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' a Form1 with its handle made, installed in dir
    Private Function makeform(ByVal dir As String) As Form1
        Dim frm As New Form1()
        frm.defaultdir = dir
        Dim handle As IntPtr = frm.Handle
        Return frm
    End Function

    <Fact>
    Public Sub start_without_install_folder_says_not_installed()
        Dim frm As New Form1()
        ' An empty defaultdir stands for a missing install folder.
        frm.defaultdir = ""
        frm.Show()
        Assert.Contains("EDSA is not installed or is not installed in the default location", frm.lblstat.Text)
        frm.Close()
    End Sub

    <Fact>
    Public Sub wait_goes_on_once_edsa_stops()
        Dim edsa As String = tempdir() & "edsa"
        ' The copy of sleep runs as a process named edsa, and the argument "2" keeps it alive for
        ' two seconds.
        File.Copy("/bin/sleep", edsa)
        Process.Start(New ProcessStartInfo(edsa, "2") With {.UseShellExecute = False})
        Dim frm As Form1 = makeform(tempdir())
        frm.bwdo()
        Assert.Equal("EDSA stopped. Updating...", frm.lblstat.Text)
        ' bwdo must block until that process has exited.
        Assert.False(proc.isrunning("edsa"))
    End Sub

    <Fact>
    Public Sub update_xml_read_back_replaces_skips_and_flags()
        Dim install As String = tempdir()
        Dim frm As Form1 = makeform(install)
        frm.localpath = tempdir()
        File.WriteAllText(frm.localpath & "new.dll", "new")
        File.WriteAllText(frm.localpath & "same.dll", "same")
        ' The hash is taken while wrong.dll holds "listed", and its content is changed afterwards,
        ' so the local copy no longer matches the manifest.
        File.WriteAllText(frm.localpath & "wrong.dll", "listed")
        updatexml.createxml(frm.localpath)
        ' made again, it must leave out the update.xml that is now there
        updatexml.createxml(frm.localpath)
        File.WriteAllText(frm.localpath & "wrong.dll", "other")
        ' new.dll differs from the update copy, same.dll equals it, and wrong.dll must stay
        ' untouched because its update copy fails the hash check.
        File.WriteAllText(install & "new.dll", "old")
        File.WriteAllText(install & "same.dll", "same")
        File.WriteAllText(install & "wrong.dll", "old")

        frm.readxml(frm.localpath & "update.xml", "R")

        ' All three manifest entries are counted, including the skipped ones.
        Assert.Equal(3, frm.xmlcnt)
        Assert.Contains("Replacing new.dll... Done", frm.lblstat.Text)
        Assert.Contains("Skipping same.dll is up to date", frm.lblstat.Text)
        Assert.Contains("Skipping wrong.dll is not the correct version", frm.lblstat.Text)
        Assert.Equal("new", File.ReadAllText(install & "new.dll"))
        Assert.Equal("old", File.ReadAllText(install & "wrong.dll"))
        ' The mismatched wrong.dll sets the error flag.
        Assert.True(frm.haserr)
    End Sub

    <Fact>
    Public Sub online_update_downloads_listed_files_and_applies_them()
        Dim site As String = tempdir()
        Dim updatedir As String = site & "software/edsa/update/"
        Directory.CreateDirectory(updatedir)
        ' A random name keeps this run's files apart from anything left in the form's localpath.
        Dim name As String = Guid.NewGuid().ToString("N") & ".dll"
        File.WriteAllText(updatedir & name, "new")
        updatexml.createxml(updatedir)
        Dim install As String = tempdir()
        File.WriteAllText(install & name, "old")

        ' Binding to port 0 picks a free port, which is released for the stub server to take.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/updatesite.py"))
        Dim server As Process = Process.Start(New ProcessStartInfo("python3", stubs & " " & site & " " & port) With {.UseShellExecute = False})
        Dim frm As Form1 = makeform(install)
        Try
            ' The test waits until the stub accepts connections.
            Do Until portopen(port)
                Threading.Thread.Sleep(100)
            Loop
            ' Every web request now goes through the stub, which serves files from site.
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)

            ' This runs the worker's body directly, on the test thread.
            frm.bwcontinuedo()

            Assert.Equal(File.ReadAllText(updatedir & "update.xml"), File.ReadAllText(frm.localpath & "update.xml"))
            Assert.Contains("Downloading " & name & "... Done", frm.lblstat.Text)
            Assert.Contains("Replacing " & name & "... Done", frm.lblstat.Text)
            Assert.Equal("new", File.ReadAllText(install & name))
            Assert.Equal("EDSA is up to date.", frm.lblerror.Text)
            Assert.Equal(Drawing.Color.Green, frm.lblerror.ForeColor)

            ' a corrupt update.xml stops the worker: its error must show as a failure
            File.WriteAllText(updatedir & "update.xml", "not xml")
            ' Only the corrupt manifest the stub serves is left to be read.
            filefolder.deletefile(frm.localpath & "update.xml")
            ' Going through the BackgroundWorker lets the exception reach its completion handler,
            ' and DoEvents pumps messages so that handler runs on this thread.
            frm.bwcontinue.RunWorkerAsync()
            Do While frm.bwcontinue.IsBusy
                Application.DoEvents()
            Loop
            Assert.Equal("Failed to update.", frm.lblerror.Text)
            Assert.Equal(Drawing.Color.Red, frm.lblerror.ForeColor)
        Finally
            ' The downloaded files in localpath are removed so later runs start clean.
            server.Kill()
            filefolder.deletefile(frm.localpath & "update.xml")
            filefolder.deletefile(frm.localpath & name)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once a connection succeeds; a SocketException means nothing is listening yet.
    ''' </summary>
    Private Function portopen(ByVal port As Integer) As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function
End Class
