' Lists the mailbox names returned by Engine in a list box, opens the selected mailbox
' exclusively, builds a folder tree from its flat folder list, and lets the user import a mail
' file into the chosen folder. Opening a mailbox stores its handle in MailboxHandle, which
' GetFolderIndex and the import handler then use. Tree nodes carry folder Ids in Tag, and these
' are mapped back to folder indexes for the import. After each import attempt the mailbox is
' closed and reopened, so the tree is rebuilt with current mail counts.
Imports System.Text

Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Handle used by every Engine folder and mail call; it stays zero until a mailbox has been
    ''' opened.
    ''' </summary>
    Private MailboxHandle As Integer

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        ' you must set regestration key
        Dim RegistrationKey As String = "Put your regist key here"
        Engine.SetRegisterKey(RegistrationKey)
        Dim Mailboxes As New StringBuilder(4018)
        ' now demo. add all mailboxes from windows directory so if you 
        ' will have registration key you can open all real mailboxes
        ListBox1.Items.Add("MSOE")
        ' Names come back in one buffer, each followed by CR LF. The loop skips LF and treats CR
        ' as the end of a name, so "A" CR LF "B" CR LF yields "A" and "B". Trailing characters
        ' with no CR after them are not added.
        Engine.GetAllMailboxes(Mailboxes)
        Dim MailBoxName As String
        For i = 0 To Mailboxes.Length - 1
            If Mailboxes(i) <> Chr(10) Then 'StringBuilder return Char(10) at the end of file name
                If Mailboxes(i) = Chr(13) Then 'StringBuilder return Char(13) between file names
                    ListBox1.Items.Add(MailBoxName)
                    MailBoxName = ""
                Else
                    MailBoxName = MailBoxName & Mailboxes(i)
                End If
            End If
        Next
        If ListBox1.Items.Count > 0 Then ListBox1.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Searches depth first from ParentNode for the node whose Tag equals FolderProp.ParentId. On a
    ''' match it labels Node, tags it with the folder Id, attaches it there and returns True so
    ''' callers stop searching. It returns False if no node in this subtree matches, and Node is
    ''' then left unattached.
    ''' </summary>
    Private Function FindParent(ByVal ParentNode As TreeNode, ByVal Node As TreeNode, ByVal FolderProp As Engine.TFolderProp) As Boolean
        Dim i As Integer
        Dim res As Boolean = False
        If FolderProp.ParentId = ParentNode.Tag Then
            If FolderProp.MailCount > 0 Then
                Node.Text = FolderProp.Name & " (" & FolderProp.MailCount.ToString & ")"
            Else
                Node.Text = FolderProp.Name
            End If
            Node.Tag = FolderProp.Id
            ParentNode.Nodes.Add(Node)
            res = True
        Else
            For i = 0 To ParentNode.Nodes.Count - 1
                res = FindParent(ParentNode.Nodes(i), Node, FolderProp)
                If res Then Exit For
            Next
        End If
        Return res
    End Function

    ' return -1 if folder not have folders
    Private Function GetFolderIndex(ByVal FolderId As Integer) As Integer
        Dim i As Integer
        Dim FolderProp As Engine.TFolderProp
        GetFolderIndex = -1
        For i = 0 To Engine.GetFolderCount(MailboxHandle) - 1
            Engine.GetFolderProp(MailboxHandle, i, FolderProp)
            If FolderProp.Id = FolderId Then
                GetFolderIndex = FolderProp.Index
                Exit For
            End If
        Next
    End Function

    Private Sub OpenSelectedMailbox()
        Dim i, j As Integer
        Dim TreeNode As TreeNode
        Dim FolderProp As Engine.TFolderProp
        If ListBox1.SelectedIndex = -1 Then Exit Sub
        ' we open mailbox in exclusive mode(255) cause we insert messages
        MailboxHandle = Engine.OpenMailboxEx(ListBox1.Items(ListBox1.SelectedIndex), 255)
        TreeView1.Nodes.Clear()
        ' Folders are read in position order. A child whose parent is not yet in the tree finds no
        ' match and is left out, so parents must come before their children.
        For i = 0 To Engine.GetFolderCount(MailboxHandle) - 1
            Engine.GetFolderProp(MailboxHandle, i, FolderProp)
            TreeNode = New TreeNode
            ' A ParentId of 0 marks a top-level folder.
            If FolderProp.ParentId = 0 Then
                If FolderProp.MailCount > 0 Then
                    TreeNode.Text = FolderProp.Name & " (" & FolderProp.MailCount.ToString & ")"
                Else
                    TreeNode.Text = FolderProp.Name
                End If
                TreeNode.Tag = FolderProp.Id
                TreeView1.Nodes.Add(TreeNode)
            Else
                For j = 0 To TreeView1.Nodes.Count - 1
                    If FindParent(TreeView1.Nodes(j), TreeNode, FolderProp) Then Exit For
                Next
            End If

        Next
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The exclusive handle of the mailbox open now is closed, so that it can open again.
        Engine.CloseMailbox(MailboxHandle)
        ' Reopens whatever is selected in the list box, so choosing a different mailbox takes
        ' effect only through this button.
        OpenSelectedMailbox()
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If TreeView1.SelectedNode Is Nothing Then
            MessageBox.Show("Select the folder to load the mail message into.")
            Return
        End If
        If OpenFileDialog1.ShowDialog <> DialogResult.OK Then Return
        Try
            ' A negative return value from CreateMailFromFile means the message was not stored.
            If Engine.CreateMailFromFile(MailboxHandle, GetFolderIndex(TreeView1.SelectedNode.Tag), OpenFileDialog1.FileName) < 0 Then
                MessageBox.Show("The mail message was not loaded.")
            End If
        Catch ex As Exception
            ' may be aceessed for write error
            MessageBox.Show("The mail message was not loaded: " & ex.Message)
        End Try
        ' Runs after both success and failure, so the tree and its counts are rebuilt each time.
        Engine.CloseMailbox(MailboxHandle)
        OpenSelectedMailbox()
    End Sub


End Class
