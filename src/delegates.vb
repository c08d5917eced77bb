''' <summary>
''' Declares delegate types and matching setters. Worker-thread code passes these to Control.Invoke
''' so that label text, label colour and form size change on the UI thread.
''' </summary>
Module delegates
    Public Delegate Sub dlgt_loop()
    Public Delegate Sub dlgt_lbltxt(lbl As Label, txt As String)
    Public Delegate Sub dlgt_lblcolor(lbl As Label, fgcolor As Color)
    Public Delegate Sub dlgt_readxml(xmlpath As String, readtype As String)
    Public Delegate Sub dlgt_formresize(frm As Form, x As Integer, y As Integer)
    Public Sub dlgtlbltxt(lbl As Label, txt As String)
        lbl.Text = txt
    End Sub
    Public Sub dlgtlblcolor(lbl As Label, fgcolor As Color)
        lbl.ForeColor = fgcolor
    End Sub
    Public Sub dlgtformresize(frm As Form, x As Integer, y As Integer)
        frm.Width = x
        frm.Height = y
    End Sub
End Module
