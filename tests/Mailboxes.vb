<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Makes a small folder of mailboxes in a new temporary folder and points the engine stand-in at
''' it: MSOE holds Inbox (two messages), Inbox/Work (one) and Sent (none); Other is a second mailbox.
''' </summary>
Module Mailboxes
    Function Make() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Write(root, "MSOE/Inbox/1.eml", "From: ""Ann Lee"" <ann@example.org>", "To: Bob <bob@example.org>, Kim <kim@example.org>", "Hello")
        Write(root, "MSOE/Inbox/2.eml", "From: ops/admin@example.org", "To: ann@example.org", "Report")
        Write(root, "MSOE/Inbox/Work/3.eml", "From: Carl <carl@example.org>", "To: Ann Lee <ann@example.org>", "Work item")
        Directory.CreateDirectory(Path.Combine(root, "MSOE/Sent"))
        Directory.CreateDirectory(Path.Combine(root, "Other/Inbox"))
        Environment.SetEnvironmentVariable("ENGINE_MAILBOXES", root)
        Return root
    End Function

    Sub Write(root As String, name As String, from As String, recipients As String, subject As String)
        Dim file As String = Path.Combine(root, name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, from & vbCrLf & recipients & vbCrLf & "Subject: " & subject & vbCrLf & vbCrLf & "Text of " & subject & vbCrLf)
    End Sub
End Module
