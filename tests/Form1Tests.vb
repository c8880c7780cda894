Imports VBLoadMail

Public Class Form1Tests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets a fresh temporary mailbox tree,
    ''' and ENGINE_MAILBOXES points at it before any form is created.
    ''' </summary>
    Private ReadOnly Root As String = Mailboxes.Make()

    Private Function ShownForm() As Form1
        Dim form As New Form1()
        form.Show()
        Return form
    End Function

    ''' <summary>The tree's texts, each folder's children in brackets after it.</summary>
    Private Shared Function Tree(nodes As TreeNodeCollection) As String
        ' Works recursively, so a folder Inbox with one child Work and a sibling Sent comes out as
        ' "Inbox (2) [Work (1)], Sent".
        Return String.Join(", ", nodes.Cast(Of TreeNode)().Select(Function(n) n.Text & If(n.Nodes.Count > 0, " [" & Tree(n.Nodes) & "]", "")))
    End Function

    ''' <summary>
    ''' Clicks "Select mail message file to load..." and, in its dialog, opens file, or cancels when file is
    ''' Nothing; answers a message box with OK and tells whether one was shown.
    ''' </summary>
    Private Shared Function LoadFile(form As Form1, file As String) As Boolean
        Dim message As Boolean
        ' The button click below does not return while a modal window is open, so this UI timer's
        ' Tick runs inside that window's message loop and answers it.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                ' Any visible open form other than the main one counts as the window to answer.
                Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot form AndAlso f.Visible)
                If dialog Is Nothing Then Return
                Dim controls = AllControls(dialog)
                ' An editable combo box marks the file dialog; a window without one is treated as
                ' a message box, which sets the result flag.
                Dim name As ComboBox = controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                If name Is Nothing Then message = True Else If file IsNot Nothing Then name.Text = file
                ' Picks OK for a message box, Cancel when no file is given, and Open otherwise;
                ' First throws if no button has that text.
                controls.OfType(Of Button)().First(Function(b) b.Text = If(name Is Nothing, "OK", If(file Is Nothing, "Cancel", "Open"))).PerformClick()
            End Sub
        ' Started before the click because the click blocks, and it keeps running, so a message
        ' box after the dialog is answered too.
        timer.Start()
        form.Button1.PerformClick()
        timer.Dispose()
        Return message
    End Function

    Private Shared Function AllControls(parent As Control) As List(Of Control)
        ' Depth-first, with each control listed before its descendants.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c))).ToList()
    End Function

    <Fact>
    Sub StartListsMsoeThenMailboxes()
        Using form As Form1 = ShownForm()
            ' The MSOE entry is expected first, followed by the full path of the fixture's second
            ' mailbox.
            Assert.Equal({"MSOE", Path.Combine(Root, "Other")}, form.ListBox1.Items.Cast(Of String)())
            Assert.Equal(0, form.ListBox1.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Sub OpenShowsFolderTree()
        Using form As Form1 = ShownForm()
            form.Button2.PerformClick()
            ' A second click must still give one copy of the tree, so reopening replaces the nodes
            ' rather than adding to them.
            form.Button2.PerformClick()
            Assert.Equal("Inbox (2) [Work (1)], Sent", Tree(form.TreeView1.Nodes))
            form.ListBox1.SelectedIndex = 1
            form.Button2.PerformClick()
            Assert.Equal("", Tree(form.TreeView1.Nodes))
        End Using
    End Sub

    <Fact>
    Sub LoadAddsMessageToSelectedFolder()
        Dim message As String = Path.Combine(Root, "new.eml")
        Mailboxes.Write(Root, "new.eml", "From: Dee <dee@example.org>", "To: Ann <ann@example.org>", "New")
        Using form As Form1 = ShownForm()
            form.Button2.PerformClick()
            form.TreeView1.SelectedNode = Nothing
            LoadFile(form, message)
            ' With no node selected, the load changes no counts.
            Assert.Equal("Inbox (2) [Work (1)], Sent", Tree(form.TreeView1.Nodes))
            form.TreeView1.SelectedNode = form.TreeView1.Nodes(0).Nodes(0)
            Assert.False(LoadFile(form, Nothing))
            Assert.Equal("Inbox (2) [Work (1)], Sent", Tree(form.TreeView1.Nodes))
            Assert.False(LoadFile(form, message))
            ' Only Work goes from 1 to 2 while Inbox stays at 2, so a count covers a folder's own
            ' messages and not its subfolders.
            Assert.Equal("Inbox (2) [Work (2)], Sent", Tree(form.TreeView1.Nodes))
            ' A failed load is told: here the folder Sent is gone from the disk.
            form.TreeView1.SelectedNode = form.TreeView1.Nodes(1)
            ' Sent holds no messages, so Directory.Delete can remove it without the recursive
            ' option.
            Directory.Delete(Path.Combine(Root, "MSOE/Sent"))
            Assert.True(LoadFile(form, message))
            Assert.Equal("Inbox (2) [Work (2)]", Tree(form.TreeView1.Nodes))
        End Using
    End Sub

    <Fact>
    Sub CloseEndsProgram()
        Dim closed, closedByButton As Boolean
        Dim clickClose As EventHandler = Nothing
        clickClose =
            Sub()
                Dim form As Form1 = Application.OpenForms.OfType(Of Form1)().FirstOrDefault()
                If form Is Nothing Then Return
                ' Removed first so the handler runs only once, on the first idle after Main shows
                ' the form.
                RemoveHandler Application.Idle, clickClose
                AddHandler form.FormClosing, Sub() closed = True
                form.Button3.PerformClick()
                closedByButton = closed
                ' Closing here ends Main's message loop even if Button3 did not, so the test
                ' cannot hang.
                If Not closed Then form.Close()
            End Sub
        AddHandler Application.Idle, clickClose
        Form1.Main()
        Assert.True(closedByButton)
        Assert.Empty(Application.OpenForms)
    End Sub
End Class
