Imports System
Imports System.Text
Imports System.Runtime.InteropServices

''' <summary>
''' Declarations for engine.dll. Declare Ansi passes String arguments as single-byte ANSI text, so
''' characters the ANSI code page cannot hold are not passed through unchanged.
''' </summary>
Module Engine


    ''' <summary>
    ''' Each Alias must match the exported name exactly; the number after @ is the byte size of the
    ''' arguments, 4 here for one pointer.
    ''' </summary>
    Declare Ansi Function FindMailboxes Lib "engine.dll" Alias "FindMailboxes@4" (ByVal Path As String) As Integer

    Declare Ansi Function StopFindMailboxes Lib "engine.dll" Alias "StopFindMailboxes@0" () As Integer

    ''' <summary>
    ''' A StringBuilder argument is passed as a writable buffer sized by its Capacity, so capacity
    ''' has to be set before the call.
    ''' </summary>
    Declare Ansi Function GetAllMailboxes Lib "engine.dll" Alias "GetAllMailboxes@4" (ByVal List As System.Text.StringBuilder) As Integer

    Declare Ansi Function GetMSOMailboxes Lib "engine.dll" Alias "GetMSOMailboxes@4" (ByVal List As System.Text.StringBuilder) As Integer

    Declare Ansi Function GetMSOAutocomplete Lib "engine.dll" Alias "GetMSOAutocomplete@4" (ByVal List As System.Text.StringBuilder) As Integer

    Declare Ansi Function GetMSOvCards Lib "engine.dll" Alias "GetMSOvCards@4" (ByVal List As System.Text.StringBuilder) As Integer

    Declare Ansi Function GetMSODefaultProfile Lib "engine.dll" Alias "GetMSODefaultProfile@4" (ByVal List As System.Text.StringBuilder) As Integer

    Declare Ansi Function GetOEMailbox Lib "engine.dll" Alias "GetOEMailbox@4" (ByVal List As System.Text.StringBuilder) As Integer

    Declare Ansi Function GetOEABPath Lib "engine.dll" Alias "GetOEABPath@4" (ByVal List As System.Text.StringBuilder) As Integer

    Declare Ansi Function GetTBMailbox Lib "engine.dll" Alias "GetTBMailbox@4" (ByVal List As System.Text.StringBuilder) As Integer

    Declare Ansi Function GetTBABPath Lib "engine.dll" Alias "GetTBABPath@4" (ByVal List As System.Text.StringBuilder) As Integer

    '-- Common mailbox funtions --'

    'Mailbox functions
    Declare Ansi Function OpenMailbox Lib "engine.dll" Alias "OpenMailbox@4" (ByVal FileName As String) As Integer

    ''' <summary>
    ''' Takes the handle returned by OpenMailbox.
    ''' </summary>
    Declare Ansi Function CloseMailbox Lib "engine.dll" Alias "CloseMailbox@4" (ByVal Handle As Integer) As Integer

    Declare Ansi Function GetFolderCount Lib "engine.dll" Alias "GetFolderCount@4" (ByVal Handle As Integer) As Integer

    ''' <summary>
    ''' FolderIndex runs from 0 to GetFolderCount - 1.
    ''' </summary>
    Declare Ansi Function GetFolderProp Lib "engine.dll" Alias "GetFolderProp@12" (ByVal Handle As Integer, ByVal FolderIndex As Integer, ByRef FolderProp As TFolderProp) As Integer

    ''' <summary>
    ''' The count is per folder index, so it is read again for each folder.
    ''' </summary>
    Declare Ansi Function GetMailCount Lib "engine.dll" Alias "GetMailCount@8" (ByVal Handle As Integer, ByVal FolderIndex As Integer) As Integer

    Declare Ansi Function GetMailProp Lib "engine.dll" Alias "GetMailProp@16" (ByVal Handle As Integer, ByVal FolderIndex As Integer, _
        ByVal MailIndex As Integer, ByRef MailProp As TMailProp) As Integer

    ''' <summary>
    ''' Field order and marshalled sizes must match the native layout exactly; changing any field
    ''' shifts every later one. The 13 strings take 13 x 4018 = 52,234 bytes before the flags.
    ''' </summary>
    Structure TMailProp
        ''' <summary>
        ''' ByValTStr stores 4018 (4096 - 78) ANSI characters inline, not a pointer. A managed
        ''' string that is too long is cut to 4017 characters plus a terminator. VBFixedString only
        ''' affects VB file I/O; MarshalAs governs the native layout.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> _
        Dim MessageID As String 'Unique message ID
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim Header As String 'Mail header
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim SenderName As String 'Sender display name
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim SenderAddr As String 'Sender mail address
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim RecipientNames As String 'Recipients display name
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim RecipientAddresses As String 'Recipients mail addresses
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim CC As String 'Carbon copy recipients
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim CCNames As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim CCAddresses As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim BCC As String 'Blind carbon copy recipients
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim BCCNames As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim BCCAddresses As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim Subject As String 'Message subject
        ''' <summary>
        ''' I1 makes each flag one byte; default Boolean marshalling uses a 4-byte value, which
        ''' would move every field below.
        ''' </summary>
        <MarshalAs(UnmanagedType.I1)> Dim NewsGroup As Boolean 'True if this message has been post in the newsgroup folder, false otherwise
        <MarshalAs(UnmanagedType.I1)> Dim HasAttach As Boolean 'True if this message has attachment(s), false otherwise
        ''' <summary>
        ''' Eight bytes. Default sequential packing applies, so any padding before this field has to
        ''' agree with the native side.
        ''' </summary>
        <MarshalAs(UnmanagedType.I8)> Dim Size As UInt64 'Message size. It includes all message sections
        ''' <summary>
        ''' FILETIME holds two 32-bit halves counting 100-nanosecond intervals since 1601 UTC;
        ''' combine them before using DateTime.FromFileTimeUtc.
        ''' </summary>
        Dim CreateDate As System.Runtime.InteropServices.FILETIME 'Windows date class
        Dim RecvDate As System.Runtime.InteropServices.FILETIME 'Windows date class
    End Structure

    ''' <summary>
    ''' Long is 64-bit in VB.NET, and ByRef passes its address, so the suffix stays 16.
    ''' </summary>
    Declare Ansi Function GetMailBodyLength Lib "engine.dll" Alias "GetMailBodyLength@16" (ByVal Handle As Integer, ByVal FolderIndex As Integer, _
        ByVal MailIndex As Integer, ByRef Len As Long) As Integer

    ''' <summary>
    ''' Size the buffer from GetMailBodyLength first, since only Capacity characters of space are
    ''' passed.
    ''' </summary>
    Declare Ansi Function GetMailBody Lib "engine.dll" Alias "GetMailBody@16" (ByVal Handle As Integer, ByVal FolderIndex As Integer, _
        ByVal MailIndex As Integer, ByVal Body As System.Text.StringBuilder) As Integer

    Declare Ansi Function GetMailLength Lib "engine.dll" Alias "GetMailLength@16" (ByVal Handle As Integer, ByVal FolderIndex As Integer, _
        ByVal MailIndex As Integer, ByRef Len As Long) As Integer

    ''' <summary>
    ''' Size the buffer from GetMailLength first, for the same reason.
    ''' </summary>
    Declare Ansi Function GetMail Lib "engine.dll" Alias "GetMail@16" (ByVal Handle As Integer, ByVal FolderIndex As Integer, _
        ByVal MailIndex As Integer, ByVal Body As System.Text.StringBuilder) As Integer

    Declare Ansi Function GetAttachCount Lib "engine.dll" Alias "GetAttachCount@12" (ByVal Handle As Integer, ByVal FolderIndex As Integer, _
        ByVal MailIndex As Integer) As Integer

    Declare Ansi Function GetAttachProp Lib "engine.dll" Alias "GetAttachProp@20" (ByVal Handle As Integer, ByVal FolderIndex As Integer, _
        ByVal MailIndex As Integer, ByVal AttachIndex As Integer, ByRef AttachProp As TAttachProp) As Integer
    ''' <summary>
    ''' Same inline string rule as TMailProp; Size is a 64-bit Long.
    ''' </summary>
    Structure TAttachProp
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim FileName As String    'Name of attachment file
        Dim Number As Integer   'Number of attachment into its mail message
        Dim Size As Long    'Size of attach file
    End Structure
    Declare Ansi Function GetAttachLength Lib "engine.dll" Alias "GetAttachLength@20" (ByVal Handle As Integer, ByVal FolderIndex As Integer, _
        ByVal MailIndex As Integer, ByVal AttachIndex As Integer, ByRef Len As Long) As Integer

    Declare Ansi Function GetAttach Lib "engine.dll" Alias "GetAttach@20" (ByVal Handle As Integer, ByVal FolderIndex As Integer, _
        ByVal MailIndex As Integer, ByVal AttachIndex As Integer, ByVal Attach As System.Text.StringBuilder) As Integer

    'Special functions
    Declare Ansi Function GetCoreVersion Lib "engine.dll" Alias "GetCoreVersion@0" () As Integer

    ' Function SetRegisterKey(const Key: PAnsiChar): Integer; stdcall;
    ' Function GetRegisterStatus: Integer; stdcall;
    ' Function GetRegisterInfo: Integer; stdcall;
    Declare Ansi Function SetRegisterKey Lib "engine.dll" Alias "SetRegisterKey@4" (ByVal Key As String) As Integer

    Declare Ansi Function GetRegisterStatus Lib "engine.dll" Alias "GetRegisterStatus@0" () As Integer

    Declare Ansi Function GetRegisterInfo Lib "engine.dll" Alias "GetRegisterInfo@0" () As Integer

    Declare Ansi Function SetDebugMode Lib "engine.dll" Alias "SetDebugMode@2" (ByVal Enable As Boolean) As Integer

    Declare Ansi Function ShowDebugConsole Lib "engine.dll" Alias "ShowDebugConsole@2" (ByVal Enable As Boolean) As Integer

    Declare Ansi Function OpenMailboxEx Lib "engine.dll" Alias "OpenMailboxEx@5" (ByVal FileName As String, ByVal AccessFlag As Byte) As Integer

    ''' <summary>
    ''' NewFolderProp is passed by reference and is filled in by the call.
    ''' </summary>
    Declare Ansi Function CreateFolder Lib "engine.dll" Alias "CreateFolder@16" (ByVal Handle As Integer, ByVal ParentFolderId As Integer, ByVal NewFolderName As String, ByRef NewFolderProp As TFolderProp) As Integer

    'function DeleteFolder(Handle, FolderIndex: Integer): Integer; stdcall;
    Declare Ansi Function DeleteFolder Lib "engine.dll" Alias "DeleteFolder@8" (ByVal Handle As Integer, ByVal FolderIndex As Integer) As Integer

    'function CreateMail(Handle, FolderIndex: Integer; const Mail: PAnsiChar; Size: Integer): Integer; stdcall;
    Declare Ansi Function CreateMail Lib "engine.dll" Alias "CreateMail@16" (ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal Mail As String, ByVal Size As Integer) As Integer

    'function CreateMailFromFile(Handle, FolderIndex: Integer; const FileName: PAnsiChar): Integer; stdcall;
    Declare Ansi Function CreateMailFromFile Lib "engine.dll" Alias "CreateMailFromFile@12" (ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal FileName As String) As Integer

    'function DeleteMail(Handle, FolderIndex, MailIndex: Integer): Integer; stdcall;
    Declare Ansi Function DeleteMail Lib "engine.dll" Alias "DeleteMail@12" (ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer) As Integer

    'function EMLToMSG(const EMLFileName, MSGFileName: PAnsiChar): Integer; stdcall;
    Declare Ansi Function EMLToMSG Lib "engine.dll" Alias "EMLToMSG@8" (ByVal EMLFileName As String, ByVal MSGFileName As String) As Integer

    'function MSGToEML(const MSGFileName, EMLFileName: PAnsiChar): Integer; stdcall;
    Declare Ansi Function MSGToEML Lib "engine.dll" Alias "MSGToEML@8" (ByVal MSGFileName As String, ByVal EMLFileName As String) As Integer
    'function SaveMailToFile(Handle, FolderIndex, MailIndex: Integer; const FileName: PAnsiChar): Integer; stdcall;
    Declare Ansi Function SaveMailToFile Lib "engine.dll" Alias "SaveMailToFile@16" (ByVal Handle As Integer, ByVal FolderIndex As Integer, ByVal MailIndex As Integer, ByVal FileName As String) As Integer

    'OE Accounts
    'function GetACCount: Integer; stdcall;
    Declare Ansi Function GetACCount Lib "engine.dll" Alias "GetACCount@0" () As Integer
    'function GetAC(number: Integer; Account: PAnsiChar): Integer; stdcall;
    Declare Ansi Function GetAC Lib "engine.dll" Alias "GetAC@8" (ByVal number As Integer, ByVal Account As System.Text.StringBuilder) As Integer

    'function GetMSOAB(const Profile: PAnsiChar; Addresses: PAnsiChar): Integer; stdcall;
    Declare Ansi Function GetMSOAB Lib "engine.dll" Alias "GetMSOAB@8" (ByVal Profile As String, ByVal Addresses As System.Text.StringBuilder) As Integer
    'function GetOEAB(const Profile: PAnsiChar; Addresses: PAnsiChar): Integer; stdcall;
    Declare Ansi Function GetOEAB Lib "engine.dll" Alias "GetOEAB@8" (ByVal Profile As String, ByVal Addresses As System.Text.StringBuilder) As Integer

    'function GetTBAB(const Profile: PAnsiChar; Addresses: PAnsiChar): Integer; stdcall;
    Declare Ansi Function GetTBAB Lib "engine.dll" Alias "GetTBAB@8" (ByVal Profile As String, ByVal Addresses As System.Text.StringBuilder) As Integer

    ''' <summary>
    ''' Four 4018-character strings followed by five Integers, in this order. ParentId -1 means no
    ''' parent; Index and MailCount may be -1, so check them before using either as an index or loop
    ''' bound.
    ''' </summary>
    Structure TFolderProp
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim Name As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim Path As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim FolderFile As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=4096 - 78), VBFixedString(4096 - 78)> Dim Comment As String
        Dim Id As Integer               'Unique folder identifier
        Dim ParentId As Integer         'id of the parent folder. -1 if no parent id
        Dim Index As Integer            'index of folder into the mailbox. -1 if unset
        Dim MailCount As Integer        'number of mail into folder. -1 if unset
        Dim Size As Integer             'size of The folder
    End Structure
End Module
