Imports System.ComponentModel

''' <summary>
''' Update window. On load it checks elevation; after that two background workers run in sequence.
''' The first waits for EDSA to close. The second gets the file list and replaces each installed
''' file whose MD5 differs from the listed one.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Downloaded names are appended directly to this base, so it must end with a slash.
    ''' </summary>
    Public Const webpath As String = "http://updates.example/software/edsa/update/"
    ''' <summary>
    ''' This is the folder holding this executable. update.xml and every downloaded file are saved
    ''' here, and processmd5 copies files from here into the EDSA folder.
    ''' </summary>
    Public localpath As String = Application.StartupPath & "\"
    ''' <summary>
    ''' Resolved once when the form is constructed. It is empty when no EDSA folder was found, which
    ''' Form1_Load checks before starting any work.
    ''' </summary>
    Public defaultdir As String = getedsadir()
    Public bw As New BackgroundWorker()
    Public bwcontinue As New BackgroundWorker()
    ''' <summary>
    ''' Incremented once per XML row handed to processmd5 in replace mode.
    ''' </summary>
    Public xmlcnt As Integer = 0
    ''' <summary>
    ''' Counts listed files found absent from the startup folder. Any nonzero value makes
    ''' bwcontinuedo show an extra message and report failure.
    ''' </summary>
    Public missfilecnt As Integer = 0
    ''' <summary>
    ''' Set by processmd5 for each wrong-version or missing file. It is read once at the end of
    ''' bwcontinuedo to pick the final red or green message.
    ''' </summary>
    Public haserr As Boolean = False
    Public Sub New()
        InitializeComponent()
        ' Because of this wiring, bw finishing (bwdone) starts bwcontinue, so the EDSA-running
        ' wait comes before any file replacement.
        AddHandler bw.DoWork, AddressOf bwdo
        AddHandler bw.RunWorkerCompleted, AddressOf bwdone
        AddHandler bwcontinue.DoWork, AddressOf bwcontinuedo
        AddHandler bwcontinue.RunWorkerCompleted, AddressOf bwcontinuedone
    End Sub
    ''' <summary>
    ''' On Vista or later, when the process lacks the admin role or elevation, this shows a message
    ''' and may relaunch this executable with the runas verb, which raises the UAC prompt. A refused
    ''' prompt makes Process.Start throw, and the method then returns with this instance still open.
    ''' </summary>
    Public Sub securitycheck()
        Dim processIsElevated, processIsInAdminRole As Boolean
        processIsInAdminRole = security.IsRunAsAdmin()
        processIsElevated = security.IsProcessElevated()
        If (processIsInAdminRole = False Or processIsElevated = False) And Environment.OSVersion.Version.Major >= 6 Then
            ' check windows version for vista (major ver =6) and up 
            MsgBox("you need administrative privelages to continue")
            ' respawn elevated if user doesnt have admin mode or hasn't been elevated
            If processIsElevated = False Then
                ' Only a non-elevated process reaches the relaunch. An elevated process lacking
                ' the admin role gets the message alone.
                Dim ElevatedProcess As New ProcessStartInfo
                ElevatedProcess.UseShellExecute = True
                ElevatedProcess.WorkingDirectory = Environment.CurrentDirectory
                ElevatedProcess.FileName = Application.ExecutablePath
                ElevatedProcess.Verb = "runas"

                Try
                    Process.Start(ElevatedProcess)
                Catch
                    'do nothing.
                    Exit Sub
                End Try
                ' This instance closes only after the elevated copy has started, so only that copy
                ' goes on to update.
                Application.Exit()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True on Vista or later when either check fails. Older systems always get False, so
    ''' no elevation is sought there.
    ''' </summary>
    Public Function needsuac() As Boolean
        If Environment.OSVersion.Version.Major >= 6 Then
            If security.IsRunAsAdmin() = False Or security.IsProcessElevated() = False Then
                Return True
            End If
        End If
        Return False
    End Function
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' For debug purpose
        If filefolder.isdir("C:\Documents and Settings\jsmith\My Documents\Downloads\edsa_update_files\") Then
            ' Runs on every load whenever this folder exists, ahead of the elevation check.
            updatexml.createxml("C:\Documents and Settings\jsmith\My Documents\Downloads\edsa_update_files\")
        ElseIf filefolder.isdir("D:\!dep edsa integration\edsa_update_files\") Then
            updatexml.createxml("D:\!dep edsa integration\edsa_update_files\")
        End If

        ' When elevation is needed, no worker starts in this instance. It either relaunches
        ' elevated and exits, or, when already elevated or when the prompt is refused, stays open
        ' and idle after the message.
        If needsuac() Then
            MsgBox("you need administrative privelages to continue")
            If Not security.IsProcessElevated() Then
                Dim ElevatedProcess As New ProcessStartInfo
                ElevatedProcess.UseShellExecute = True
                ElevatedProcess.WorkingDirectory = Environment.CurrentDirectory
                ElevatedProcess.FileName = Application.ExecutablePath
                ElevatedProcess.Verb = "runas"

                Try
                    ' Cancelling the UAC prompt makes Process.Start throw, so the Catch returns
                    ' and this instance stays open without updating.
                    Process.Start(ElevatedProcess)
                Catch
                    'do nothing.
                    Exit Sub
                End Try
                Application.Exit()
            End If
        Else
            ' getedsadir returns empty when neither Program Files location has an edsa folder. The
            ' form is then resized around the longer message.
            If defaultdir = "" Then
                lblstat.Text = "EDSA is not installed or is not installed in the default location" & vbCrLf & "download the full installer or copy the files into your edsa directory"
                Invoke(New dlgt_formresize(AddressOf dlgtformresize), Me, lblstat.Width + 32, lblstat.Height + 125)
            Else
                ' RunWorkerAsync throws on a worker that is already busy, so the guard avoids a
                ' second start.
                If Not bw.IsBusy Then
                    bw.RunWorkerAsync()
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Runs on bw's worker thread, so every label and form change goes through Invoke. It polls
    ''' once a second until no process named edsa or EDSA remains, then announces the update.
    ''' </summary>
    Public Sub bwdo()

        Dim isedsarunning As Boolean = False

        ' Test if EDSA is running
        Do While proc.isrunning("edsa") Or proc.isrunning("EDSA")
            Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, "EDSA is running, please close to continue")
            Invoke(New dlgt_formresize(AddressOf dlgtformresize), Me, lblstat.Width + 32, lblstat.Height + 125)
            ' test if window is closed yet
            Threading.Thread.Sleep(1000)
            ' Records that at least one wait happened, so the next message says EDSA stopped
            ' rather than giving a plain start message.
            isedsarunning = True
        Loop
        If isedsarunning Then
            Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, "EDSA stopped. Updating...")
        Else
            Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, "Updating EDSA...")
        End If
        Invoke(New dlgt_formresize(AddressOf dlgtformresize), Me, lblstat.Width + 32, lblstat.Height + 125)

    End Sub
    ''' <summary>
    ''' Raised on the UI thread after bwdo returns. Starting bwcontinue here is what orders the file
    ''' work after the EDSA wait.
    ''' </summary>
    Public Sub bwdone()
        If Not bwcontinue.IsBusy Then
            bwcontinue.RunWorkerAsync()
        End If

    End Sub
    ''' <summary>
    ''' Picks where the file list comes from and then applies it. Offline with no update.xml, it
    ''' only reports. Online without the file, it downloads the list and its files. Online with the
    ''' file, it asks first. Offline with the file, it uses it as is. All but the first case end in
    ''' a replace pass, and then haserr and missfilecnt choose the final label.
    ''' </summary>
    Public Sub bwcontinuedo()
        ' This is the same folder downloadfile saves into, so a fresh download lands exactly at
        ' this path.
        Dim xmlpath As String = localpath & "update.xml"
        Dim res As MsgBoxResult

        If Not filefolder.isfile(xmlpath) And Not internet.isonline() Then
            Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, "Update file not complete, please download again or connect to the internet.")
        Else
            If internet.isonline() Then
                If Not filefolder.isfile(xmlpath) Then
                    xmldownload(xmlpath)
                Else
                    ' Shown from the worker thread, which blocks until the user answers. Cancel
                    ' keeps the files already in the startup folder.
                    res = MsgBox("Internet Detected: Would you like to download updated files?", MsgBoxStyle.OkCancel, "Internet Detected")
                    If res = MsgBoxResult.Ok Then
                        xmldownload(xmlpath)
                    End If
                End If
            Else
            End If

            ' Runs after any download, so the replace pass sees the newly fetched files.
            readxml(xmlpath, "R")

        End If
        Invoke(New dlgt_formresize(AddressOf dlgtformresize), Me, lblstat.Width + 32, lblstat.Height + 100)
        ' Missing files get a message box of their own on top of the haserr flag processmd5
        ' already set.
        If missfilecnt <> 0 Then
            MsgBox("Update file not complete, please download again or connect to the internet.")
            haserr = True
        End If
        If haserr Then
            Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblerror, "Failed to update.")
            Invoke(New dlgt_lblcolor(AddressOf dlgtlblcolor), lblerror, Drawing.Color.Red)
        Else
            Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblerror, "EDSA is up to date.")
            Invoke(New dlgt_lblcolor(AddressOf dlgtlblcolor), lblerror, Drawing.Color.Green)
        End If
    End Sub
    ''' <summary>
    ''' Runs on the UI thread, so labels are set directly. Only an exception escaping bwcontinuedo,
    ''' such as ReadXml failing on an unreadable file, appends its message here and marks failure.
    ''' </summary>
    Public Sub bwcontinuedone(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            lblstat.Text = lblstat.Text & vbCrLf & e.Error.Message
            lblerror.Text = "Failed to update."
            lblerror.ForeColor = Drawing.Color.Red
            dlgtformresize(Me, lblstat.Width + 32, lblstat.Height + 125)
        End If
    End Sub
    ''' <summary>
    ''' Decides each listed file with two hashes. The copy in the startup folder must match the
    ''' listed MD5, or the file is skipped as the wrong version. A matching copy is then compared
    ''' with the installed one and copied over it only when they differ. For example, if the listed
    ''' hash equals the startup hash but the installed hash differs, the file is replaced.
    ''' </summary>
    Public Sub processmd5(ByVal filename As String, ByVal updatemd5 As String)
        ' This is Nothing when the installed file is absent, which differs from any non-empty
        ' listed hash, so such a file gets copied in.
        Dim localmd5 As String = getmd5(defaultdir & filename)
        Dim curmd5 As String = getmd5(localpath & filename)
        If curmd5 <> updatemd5 Then
            ' file is the old version
            Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, lblstat.Text & vbCrLf & "Skipping " & filename & " is not the correct version")
            haserr = True
        Else
            If iscurrentfile(localmd5, updatemd5) And filefolder.isfile(localpath & filename) Then
                Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, lblstat.Text & vbCrLf & "Skipping " & filename & " is up to date")
            Else
                Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, lblstat.Text & vbCrLf & "Replacing " & filename)
                If filefolder.isfile(localpath & filename) Then
                    ' copyfile overwrites by default, replacing the installed file in place. An
                    ' exception here escapes to bwcontinuedone.
                    filefolder.copyfile(localpath & filename, defaultdir & filename)
                    Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, lblstat.Text & "... Done")
                Else
                    Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, lblstat.Text & "... Updated file missing")
                    haserr = True
                    missfilecnt += 1
                End If
            End If
        End If
        Invoke(New dlgt_formresize(AddressOf dlgtformresize), Me, lblstat.Width + 32, lblstat.Height + 100)
    End Sub
    ''' <summary>
    ''' Loads the list into a DataSet and walks every row of every table. Column 0 is a file name
    ''' and column 1 its MD5. Readtype R verifies and replaces each file; D downloads each named
    ''' file from webpath into the startup folder; any other value does nothing per row.
    ''' </summary>
    Public Sub readxml(ByVal xmlpath As String, Optional ByVal readtype As String = "R")
        Dim ds As New DataSet()
        ds.ReadXml(xmlpath)
        For Each dt As DataTable In ds.Tables
            For Each dr As DataRow In dt.Rows
                Select Case readtype
                    ' read the xml and replace files
                    Case "R"
                        processmd5(dr(0).ToString, dr(1).ToString)
                        xmlcnt += 1
                    Case "D"
                        ' read the xml then download missing files
                        Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, lblstat.Text & vbCrLf & "Downloading " & dr(0).ToString)
                        ' downloadfile shows its own errors and returns normally, so the loop
                        ' still prints Done and moves to the next name.
                        internet.downloadfile(webpath & dr(0).ToString)
                        Invoke(New dlgt_lbltxt(AddressOf dlgtlbltxt), lblstat, lblstat.Text & "... Done")
                        Invoke(New dlgt_formresize(AddressOf dlgtformresize), Me, lblstat.Width + 32, lblstat.Height + 125)
                End Select
            Next
        Next
    End Sub
    ''' <summary>
    ''' Checks the " (x86)" variant before plain Program Files and returns the first existing edsa
    ''' folder. The path keeps its trailing backslash, so callers append file names directly.
    ''' Returns empty when neither exists.
    ''' </summary>
    Public Function getedsadir() As String
        Dim sdefaultdir As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\edsa\"
        Dim sdefaultdirx86 As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & " (x86)\edsa\"

        ' Look for windows 7, vista default directory in program files(x86) then program files
        If filefolder.isdir(sdefaultdirx86) Then
            Return sdefaultdirx86
        ElseIf filefolder.isdir(sdefaultdir) Then
            Return sdefaultdir
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Fetches update.xml into the startup folder, then download mode fetches every file it lists.
    ''' xmlpath must point at that same startup-folder copy.
    ''' </summary>
    Public Sub xmldownload(ByVal xmlpath As String)
        internet.downloadfile(webpath & "update.xml")
        readxml(xmlpath, "D")
    End Sub
    ''' <summary>
    ''' Plain string equality of two hashes. True means the installed file already matches the
    ''' listed version.
    ''' </summary>
    Public Function iscurrentfile(ByVal filemd5 As String, ByVal updatemd5 As String) As Boolean
        If filemd5 = updatemd5 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
