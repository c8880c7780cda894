' Declares the native entry points of engine.dll for finding mail stores, reading folders,
' messages and attachments, and creating, deleting or converting mail, along with the fixed-layout
' structures those calls fill. A mailbox file is opened to get an Integer handle, which every
' folder, mail and attachment call takes together with folder, mail and attachment indices, and
' CloseMailbox gives that handle back. Text comes back through caller-supplied StringBuilder
' buffers or ByRef structures, and every function returns an Integer. Declare without a charset
' keyword marshals strings as ANSI, so all String arguments and inline text fields here are
' single-byte.
Imports System.Runtime.InteropServices
Imports System.Text

Public Module Engine
    ''' <summary>
    ''' Each alias is the decorated stdcall export name, whose suffix is the byte size of the
    ''' arguments; for example, GetAttachProp@20 is four 4-byte Integers plus one 4-byte pointer to
    ''' the structure.
    ''' </summary>
    Public Declare Function FindMailboxes Lib "engine.dll" Alias "FindMailboxes@4" ( ByVal Path As String )As Integer
    Public Declare Function StopFindMailboxes Lib "engine.dll" Alias "StopFindMailboxes@0" ()As Integer
    ''' <summary>
    ''' A StringBuilder passed ByVal is marshalled as a writable buffer whose size comes from the
    ''' builder's capacity, so the capacity has to be set before the call for the native side to
    ''' have room to write the list.
    ''' </summary>
    Public Declare Function GetAllMailboxes Lib "engine.dll" Alias "GetAllMailboxes@4" ( ByVal List As StringBuilder )As Integer
    Public Declare Function GetMSOMailboxes Lib "engine.dll" Alias "GetMSOMailboxes@4" ( ByVal List As StringBuilder )As Integer
    Public Declare Function GetMSOAutocomplete Lib "engine.dll" Alias "GetMSOAutocomplete@4" ( ByVal List As StringBuilder )As Integer
    Public Declare Function GetMSOvCards Lib "engine.dll" Alias "GetMSOvCards@4" ( ByVal List As StringBuilder )As Integer
    Public Declare Function GetMSODefaultProfile Lib "engine.dll" Alias "GetMSODefaultProfile@4" ( ByVal List As StringBuilder )As Integer
    Public Declare Function GetOEMailbox Lib "engine.dll" Alias "GetOEMailbox@4" ( ByVal List As StringBuilder )As Integer
    Public Declare Function GetOEABPath Lib "engine.dll" Alias "GetOEABPath@4" ( ByVal List As StringBuilder )As Integer
    Public Declare Function GetTBMailbox Lib "engine.dll" Alias "GetTBMailbox@4" ( ByVal List As StringBuilder )As Integer
    Public Declare Function GetTBABPath Lib "engine.dll" Alias "GetTBABPath@4" ( ByVal List As StringBuilder )As Integer
    ''' <summary>
    ''' The returned Integer is the handle that all the per-mailbox calls below expect.
    ''' </summary>
    Public Declare Function OpenMailbox Lib "engine.dll" Alias "OpenMailbox@4" ( ByVal FileName As String )As Integer
    Public Declare Function CloseMailbox Lib "engine.dll" Alias "CloseMailbox@4" ( ByVal Handle As Integer )As Integer

    ''' <summary>
    ''' Sequential layout with four inline 4018-character ANSI fields, which is 4 × 4018 = 16072
    ''' bytes. That offset is a multiple of 4, so the five Integers follow without padding, for
    ''' 16092 bytes in total.
    ''' </summary>
    Public Structure TFolderProp
        ''' <summary>
        ''' ByValTStr embeds the text in the structure instead of pointing to it, so anything longer
        ''' than 4017 characters plus its terminator is cut off.
        ''' </summary>
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim Name As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim Path As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim FolderFile As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim Comment As String
        ''' <summary>
        ''' Id and ParentId link folders into a tree, while Index is the position used by the calls
        ''' that take a FolderIndex.
        ''' </summary>
        Dim Id As Integer
        Dim ParentId As Integer
        Dim Index As Integer
        Dim MailCount As Integer
        Dim Size As Integer
    End Structure

    Public Declare Function GetFolderCount Lib "engine.dll" Alias "GetFolderCount@4" ( ByVal Handle As Integer )As Integer
    ''' <summary>
    ''' ByRef passes a pointer to a marshalled copy of the structure, which is copied back after the
    ''' call, so the caller sees the fields the native side filled.
    ''' </summary>
    Public Declare Function GetFolderProp Lib "engine.dll" Alias "GetFolderProp@12" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByRef FolderProp as TFolderProp )As Integer

    ''' <summary>
    ''' Thirteen inline 4018-character fields, 52234 bytes, come before the flags, so the native
    ''' layout must match field for field and in the same order.
    ''' </summary>
    Public Structure TMailProp
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim MessageID As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim Header As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim SenderName As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim SenderAddr As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim RecipientNames As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim RecipientAddresses As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim CC As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim CCNames As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim CCAddresses As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim BCC As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim BCCNames As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim BCCAddresses As String
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim Subject As String
        ''' <summary>
        ''' I1 makes each Boolean a single byte instead of the default four-byte BOOL, which keeps
        ''' the offsets of Size and the dates in line with the native structure.
        ''' </summary>
        <MarshalAs(UnmanagedType.I1)> Dim NewsGroup As Boolean
        <MarshalAs(UnmanagedType.I1)> Dim HasAttach As Boolean
        ''' <summary>
        ''' This is an unsigned 64-bit value sent as an 8-byte integer, so sizes beyond the Integer
        ''' range still fit.
        ''' </summary>
        <MarshalAs(UnmanagedType.I8)> Dim Size As System.UInt64
        ''' <summary>
        ''' FILETIME is two 32-bit halves, so it needs combining before it can be turned into a
        ''' date.
        ''' </summary>
        Dim CreateDate As FILETIME
        Dim RecvDate As FILETIME
    End Structure

    Public Declare Function GetMailCount Lib "engine.dll" Alias "GetMailCount@8" ( ByVal Handle As Integer, ByVal FolderIndex As Integer )As Integer
    Public Declare Function GetMailProp Lib "engine.dll" Alias "GetMailProp@16" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer, ByRef MailProp as TMailProp )As Integer
    ''' <summary>
    ''' VB.NET Long is 64-bit, so Len arrives through a pointer to an 8-byte value. The length it
    ''' reports can be used to size the StringBuilder passed to GetMailBody.
    ''' </summary>
    Public Declare Function GetMailBodyLength Lib "engine.dll" Alias "GetMailBodyLength@16" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer, ByRef Len As Long )As Integer
    Public Declare Function GetMailBody Lib "engine.dll" Alias "GetMailBody@16" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer, ByVal Body As StringBuilder )As Integer
    ''' <summary>
    ''' This is paired with GetMail in the same way that GetMailBodyLength is paired with
    ''' GetMailBody.
    ''' </summary>
    Public Declare Function GetMailLength Lib "engine.dll" Alias "GetMailLength@16" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer, ByRef Len As Long )As Integer
    Public Declare Function GetMail Lib "engine.dll" Alias "GetMail@16" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer, ByVal Body As StringBuilder )As Integer
    Public Declare Function GetAttachCount Lib "engine.dll" Alias "GetAttachCount@12" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer )As Integer

    Public Structure TAttachProp
        <VBFixedString(4018), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4018)> Dim FileName As String
        Dim Number As Integer
        ''' <summary>
        ''' This is a 64-bit Long, which places it after the 4018-character name and the Integer
        ''' Number.
        ''' </summary>
        Dim Size As Long
    End Structure

    ''' <summary>
    ''' AttachIndex counts within one mail, so folder, mail and attachment indices all have to refer
    ''' to the same handle.
    ''' </summary>
    Public Declare Function GetAttachProp Lib "engine.dll" Alias "GetAttachProp@20" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer, ByVal AttachIndex As Integer, ByRef AttachProp As TAttachProp )As Integer
    Public Declare Function GetAttachLength Lib "engine.dll" Alias "GetAttachLength@20" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer, ByVal AttachIndex As Integer, ByRef Len As Long )As Integer
    Public Declare Function GetAttach Lib "engine.dll" Alias "GetAttach@20" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer, ByVal AttachIndex As Integer, ByVal Attach As StringBuilder )As Integer
    Public Declare Function GetCoreVersion Lib "engine.dll" Alias "GetCoreVersion@0" ()As Integer
    Public Declare Function SetRegisterKey Lib "engine.dll" Alias "SetRegisterKey@4" ( ByVal Key As String )As Integer
    Public Declare Function GetRegisterStatus Lib "engine.dll" Alias "GetRegisterStatus@0" ()As Integer
    Public Declare Function GetRegisterInfo Lib "engine.dll" Alias "GetRegisterInfo@0" ()As Integer
    ''' <summary>
    ''' The Boolean is marshalled by the Declare defaults for a Boolean argument.
    ''' </summary>
    Public Declare Function SetDebugMode Lib "engine.dll" Alias "SetDebugMode@2" ( ByVal Enable As Boolean )As Integer
    Public Declare Function ShowDebugConsole Lib "engine.dll" Alias "ShowDebugConsole@2" ( ByVal Enable As Boolean )As Integer
    ''' <summary>
    ''' AccessFlag is passed as a single byte alongside the ANSI file name.
    ''' </summary>
    Public Declare Function OpenMailboxEx Lib "engine.dll" Alias "OpenMailboxEx@5" ( ByVal FileName As String, ByVal AccessFlag as Byte )As Integer
    ''' <summary>
    ''' Unlike the index-based calls, the parent is given by id, matching TFolderProp.Id and
    ''' ParentId, and the new folder's properties come back in NewFolderProp.
    ''' </summary>
    Public Declare Function CreateFolder Lib "engine.dll" Alias "CreateFolder@16" ( ByVal Handle As Integer, ByVal ParentFolderId As Integer, ByVal NewFolderName As String, ByRef NewFolderProp As TFolderProp )As Integer
    Public Declare Function DeleteFolder Lib "engine.dll" Alias "DeleteFolder@8" ( ByVal Handle As Integer, ByVal FolderIndex As Integer )As Integer
    ''' <summary>
    ''' Size is an Integer, so the mail text passed in this way is limited to the Integer range.
    ''' </summary>
    Public Declare Function CreateMail Lib "engine.dll" Alias "CreateMail@16" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal Mail As String, ByVal Size As Integer )As Integer
    Public Declare Function CreateMailFromFile Lib "engine.dll" Alias "CreateMailFromFile@12" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal FileName As String )As Integer
    Public Declare Function DeleteMail Lib "engine.dll" Alias "DeleteMail@12" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer )As Integer
    ''' <summary>
    ''' EMLToMSG and MSGToEML work on file names only and need no mailbox handle.
    ''' </summary>
    Public Declare Function EMLToMSG Lib "engine.dll" Alias "EMLToMSG@8" ( ByVal EMLFileName As String, ByVal MSGFileName As String )As Integer
    Public Declare Function MSGToEML Lib "engine.dll" Alias "MSGToEML@8" ( ByVal MSGFileName As String, ByVal EMLFileName As String )As Integer
    Public Declare Function SaveMailToFile Lib "engine.dll" Alias "SaveMailToFile@16" ( ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer, ByVal FileName As String )As Integer
    Public Declare Function GetACCount Lib "engine.dll" Alias "GetACCount@0" ( )As Integer
    ''' <summary>
    ''' number selects an entry up to the count returned by GetACCount, and Account receives its
    ''' text.
    ''' </summary>
    Public Declare Function GetAC Lib "engine.dll" Alias "GetAC@8" ( ByVal number As Integer, ByVal Account As StringBuilder )As Integer
    ''' <summary>
    ''' Profile is passed as an ANSI string, and the addresses are written into the caller's
    ''' StringBuilder, which is sized by its capacity.
    ''' </summary>
    Public Declare Function GetMSOAB Lib "engine.dll" Alias "GetMSOAB@8" (ByVal Profile As String, ByVal Addresses as StringBuilder )As Integer
    Public Declare Function GetOEAB Lib "engine.dll" Alias "GetOEAB@8" (ByVal Profile As String, ByVal Addresses as StringBuilder )As Integer
    Public Declare Function GetTBAB Lib "engine.dll" Alias "GetTBAB@8" (ByVal Profile As String, ByVal Addresses as StringBuilder )As Integer
End Module
