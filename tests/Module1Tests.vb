Imports System.Reflection
Imports VBSaveMailConsole

Public Class Module1Tests
    <Fact>
    Sub ExportsEachMessageOfMsoe()
        Dim root As String = Mailboxes.Make()
        Dim output As New StringWriter()
        Dim console As TextWriter = System.Console.Out
        ' Main is run with the fixture root as the working directory.
        Directory.SetCurrentDirectory(root)
        System.Console.SetOut(output)
        Try
            Module1.Main()
        Finally
            ' Restored in Finally so that later tests are not written into this buffer, even when
            ' Main throws.
            System.Console.SetOut(console)
        End Try
        ' The shown name is used when there is one and the bare address otherwise, and recipients
        ' are joined with "; ".
        Assert.Contains("From: Ann Lee To: Bob; Kim  Subject: Hello" & Environment.NewLine &
                        "From: ops/admin@example.org To: ann@example.org  Subject: Report" & Environment.NewLine &
                        "From: Carl To: Ann Lee  Subject: Work item" & Environment.NewLine, output.ToString())
        ' Path.Combine returns its second argument when that is rooted. Names follow
        ' sender_folder_message: Inbox is folder 0 and Work folder 1, so the second Inbox message
        ' becomes _0_1.
        Assert.Equal(File.ReadAllText(Path.Combine(root, "MSOE/Inbox/1.eml")), File.ReadAllText(Path.Combine(root, "C:\MailStore\Ann Lee_0_0.eml")))
        Assert.Equal(File.ReadAllText(Path.Combine(root, "MSOE/Inbox/2.eml")), File.ReadAllText(Path.Combine(root, "C:\MailStore\ops_admin@example.org_0_1.eml")))
        Assert.Equal(File.ReadAllText(Path.Combine(root, "MSOE/Inbox/Work/3.eml")), File.ReadAllText(Path.Combine(root, "C:\MailStore\Carl_1_0.eml")))
    End Sub

    <Fact>
    Sub FileNamePartMendsSenders()
        ' Found through reflection because FileNamePart is private and Shared.
        Dim part As MethodInfo = GetType(Module1).GetMethod("FileNamePart", BindingFlags.NonPublic Or BindingFlags.Static)
        Assert.Equal("ops_admin", part.Invoke(Nothing, New Object() {"ops/admin"}))
        Assert.Equal("", part.Invoke(Nothing, New Object() {Nothing}))
    End Sub
End Class
