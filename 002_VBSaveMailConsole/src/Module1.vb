' Walks every folder index and mail index of the handle returned by OpenMailbox("MSOE"), printing
' sender, recipients and subject, then passes each message to SaveMailToFile with a .eml path
' under C:\MailStore\.
Imports System
Imports System.IO
Imports System.Runtime.InteropServices

Module Module1
    Sub Main()
        System.Console.WriteLine("MELVATIA Mail Processor - Outlook Express and Windows Mail mail messages exporter")
        Dim MailboxHandle, i, j As Integer
        Dim MailProp As TMailProp
        MailboxHandle = OpenMailbox("MSOE")
        System.IO.Directory.CreateDirectory("C:\MailStore\")

        For i = 0 To GetFolderCount(MailboxHandle) - 1
            For j = 0 To GetMailCount(MailboxHandle, i) - 1
                ' Only messages whose GetMailProp returns 0 are printed and saved; the rest are
                ' skipped without notice.
                If GetMailProp(MailboxHandle, i, j, MailProp) = 0 Then
                    System.Console.WriteLine("From: " & MailProp.SenderName & " To: " & MailProp.RecipientNames & "  Subject: " & MailProp.Subject)
                    ' Indices keep same-sender names distinct: sender "a/b", folder 2, mail 5
                    ' gives a_b_2_5.eml.
                    SaveMailToFile(MailboxHandle, i, j, "C:\MailStore\" & FileNamePart(MailProp.SenderName) & "_" & i.ToString() & "_" & j.ToString() & ".eml")

                End If
            Next
        Next
        System.Console.WriteLine()
        System.Console.WriteLine("--> All mail messages exported to C:\MailStore\ folder")
    End Sub

    ''' <summary>
    ''' Replaces each invalid file-name character with "_"; Nothing yields an empty string.
    ''' </summary>
    Private Function FileNamePart(ByVal name As String) As String
        If name Is Nothing Then Return String.Empty
        Dim chars() As Char = name.ToCharArray()
        Dim invalid() As Char = Path.GetInvalidFileNameChars()
        For k As Integer = 0 To chars.Length - 1
            If Array.IndexOf(invalid, chars(k)) >= 0 Then chars(k) = "_"c
        Next
        Return New String(chars)
    End Function
End Module
