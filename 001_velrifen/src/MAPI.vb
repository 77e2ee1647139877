Imports System.Runtime.InteropServices

''' <summary>
''' Hands a message with its attachments to the system's mail client through Simple MAPI, with
''' the client's own dialog. SendMailPopup returns MAPI's result: 0 sent, 1 cancelled by the
''' user, higher a failure.
''' </summary>
Public Class MAPI

    ''' <summary>
    ''' The two flags are OR-ed into MAPISendMail's flags argument. 1 lets the client prompt for
    ''' logon, and 8 shows its compose dialog so the user can edit and send.
    ''' </summary>
    Private Const MAPI_LOGON_UI As Integer = &H1
    Private Const MAPI_DIALOG As Integer = &H8
    ''' <summary>
    ''' This is the recipient class for a primary (To) recipient.
    ''' </summary>
    Private Const MAPI_TO As Integer = 1
    ''' <summary>
    ''' Returned when MAPI32.DLL cannot be loaded, so callers see an ordinary failure code.
    ''' </summary>
    Private Const MAPI_E_FAILURE As Integer = 2

    ''' <summary>
    ''' AddRecipientTo and AddAttachment fill these lists, and each SendMailPopup reads them.
    ''' Nothing here clears them, so a second send repeats earlier entries.
    ''' </summary>
    Private ReadOnly recipients As New List(Of String)
    Private ReadOnly attachments As New List(Of String)

    ''' <summary>
    ''' As a class, the message is passed to MAPISendMail as a pointer. Field order must follow the
    ''' native MapiMessage layout, with strings marshalled as ANSI.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class MapiMessage
        Public reserved As Integer
        Public subject As String
        Public noteText As String
        Public messageType As String
        Public dateReceived As String
        Public conversationID As String
        Public flags As Integer
        Public originator As IntPtr
        Public recipCount As Integer
        Public recips As IntPtr
        Public fileCount As Integer
        Public files As IntPtr
    End Class

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Structure MapiRecipDesc
        Public reserved As Integer
        Public recipClass As Integer
        Public name As String
        Public address As String
        Public eIDSize As Integer
        Public entryID As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Structure MapiFileDesc
        Public reserved As Integer
        Public flags As Integer
        Public position As Integer
        Public path As String
        Public name As String
        Public type As IntPtr
    End Structure

    <DllImport("MAPI32.DLL")>
    Private Shared Function MAPISendMail(ByVal session As IntPtr, ByVal hwnd As IntPtr, ByVal message As MapiMessage, ByVal flags As Integer, ByVal reserved As Integer) As Integer
    End Function

    Public Sub AddAttachment(ByVal path As String)
        attachments.Add(path)
    End Sub

    Public Sub AddRecipientTo(ByVal address As String)
        recipients.Add(address)
    End Sub

    Public Function SendMailPopup(ByVal subject As String, ByVal body As String) As Integer
        Dim message As New MapiMessage With {.subject = subject, .noteText = body}
        Dim blocks As New List(Of IntPtr)
        Try
            ' The "SMTP:" prefix gives the client a literal internet address, and the plain
            ' address serves as the display name.
            message.recips = ToBlock(recipients.Select(Function(r) New MapiRecipDesc With {.recipClass = MAPI_TO, .name = r, .address = "SMTP:" & r}).ToList, blocks)
            ' Each count must equal the number of structures in its block. An empty list gives a
            ' zero pointer and a count of 0.
            message.recipCount = recipients.Count
            message.files = ToBlock(attachments.Select(Function(f) New MapiFileDesc With {.position = -1, .path = f, .name = IO.Path.GetFileName(f)}).ToList, blocks)
            message.fileCount = attachments.Count
            Return MAPISendMail(IntPtr.Zero, IntPtr.Zero, message, MAPI_LOGON_UI Or MAPI_DIALOG, 0)
        Catch ex As DllNotFoundException
            ' No mail client offers Simple MAPI on this computer.
            Return MAPI_E_FAILURE
        Finally
            For Each block In blocks
                Marshal.FreeHGlobal(block)
            Next
        End Try
    End Function

    ''' <summary>Lays the structures out one after another in unmanaged memory.</summary>
    Private Shared Function ToBlock(Of T As Structure)(ByVal items As List(Of T), ByVal blocks As List(Of IntPtr)) As IntPtr
        ' An empty list allocates nothing, so nothing is added to blocks.
        If items.Count = 0 Then Return IntPtr.Zero
        Dim size = Marshal.SizeOf(GetType(T))
        ' For example, 3 recipients of size S need 3*S bytes, and item i starts at offset i*S.
        Dim block = Marshal.AllocHGlobal(size * items.Count)
        ' The block is registered before it is filled, so Finally frees it even if StructureToPtr
        ' throws.
        blocks.Add(block)
        For i = 0 To items.Count - 1
            ' fDeleteOld is False because freshly allocated memory holds no earlier structure to
            ' release.
            Marshal.StructureToPtr(items(i), block + i * size, False)
        Next
        Return block
    End Function

End Class
