' Stand-in for the mail client's object model: an item is one text file of the mailbox (header
' lines, a blank line, the body). Changes to a stored item are written to its file at once.
Namespace Microsoft.Office.Interop.Outlook
    Public Class MailItem
        Private ReadOnly m_headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private m_body As String = ""
        Private m_file As String = ""
        Public Property SaveSentMessageFolder As MAPIFolder

        Public Shared Function Load(ByVal file As String) As MailItem
            Dim text As String = IO.File.ReadAllText(file).Replace(vbCrLf, vbLf)
            Dim split As Integer = text.IndexOf(vbLf & vbLf)
            Dim headers As String = If(split < 0, text, text.Substring(0, split))
            Dim item As MailItem = If(headers.IndexOf("MessageClass: IPM.Schedule.Meeting", StringComparison.OrdinalIgnoreCase) >= 0, New MeetingItem(), New MailItem())
            For Each line As String In headers.Split(ChrW(10))
                Dim colon As Integer = line.IndexOf(":"c)
                If colon > 0 Then item.m_headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
            Next
            item.m_body = If(split < 0, "", text.Substring(split + 2))
            item.m_file = file
            Return item
        End Function

        Public ReadOnly Property FilePath As String
            Get
                Return m_file
            End Get
        End Property

        Private Function Header(ByVal name As String) As String
            ' A field that is not set reads as "", as the mail client answers.
            Dim value As String = Nothing
            Return If(m_headers.TryGetValue(name, value), value, "")
        End Function

        Private Sub SetHeader(ByVal name As String, ByVal value As String)
            m_headers(name) = If(value, "").Replace(vbCr, " ").Replace(vbLf, " ")
            ' In Outlook the change stays unsaved until Save is called.
            If m_file <> "" Then WriteTo(m_file)
        End Sub

        Friend Sub WriteTo(ByVal file As String)
            Dim text As New Text.StringBuilder
            For Each pair In m_headers
                text.Append(pair.Key).Append(": ").Append(pair.Value).Append(vbLf)
            Next
            text.Append(vbLf).Append(m_body)
            IO.File.WriteAllText(file, text.ToString())
        End Sub

        Public Property Subject As String
            Get
                Return Header("Subject")
            End Get
            Set(ByVal value As String)
                SetHeader("Subject", value)
            End Set
        End Property

        Public Property Body As String
            Get
                Return m_body
            End Get
            Set(ByVal value As String)
                m_body = If(value, "")
                If m_file <> "" Then WriteTo(m_file)
            End Set
        End Property

        Public Property [To] As String
            Get
                Return Header("To")
            End Get
            Set(ByVal value As String)
                SetHeader("To", value)
            End Set
        End Property

        Public Property CC As String
            Get
                Return Header("CC")
            End Get
            Set(ByVal value As String)
                SetHeader("CC", value)
            End Set
        End Property

        Public Property BCC As String
            Get
                Return Header("BCC")
            End Get
            Set(ByVal value As String)
                SetHeader("BCC", value)
            End Set
        End Property

        ''' <summary>The sender as "Name &lt;address&gt;".</summary>
        Public Property From As String
            Get
                Return Header("From")
            End Get
            Set(ByVal value As String)
                SetHeader("From", value)
            End Set
        End Property

        Public ReadOnly Property SenderName As String
            Get
                Return Mailbox.NameOfEntry(From)
            End Get
        End Property

        Public ReadOnly Property SenderEmailAddress As String
            Get
                Return Mailbox.AddressOfEntry(From)
            End Get
        End Property

        Public Property SentOnBehalfOfName As String
            Get
                Return Header("SentOnBehalfOf")
            End Get
            Set(ByVal value As String)
                SetHeader("SentOnBehalfOf", value)
            End Set
        End Property

        Public Property BillingInformation As String
            Get
                Return Header("BillingInformation")
            End Get
            Set(ByVal value As String)
                SetHeader("BillingInformation", value)
            End Set
        End Property

        Public Property MessageClass As String
            Get
                Dim value As String = Header("MessageClass")
                Return If(value = "", "IPM.Note", value)
            End Get
            Set(ByVal value As String)
                SetHeader("MessageClass", value)
            End Set
        End Property

        Public ReadOnly Property SentOn As Date
            Get
                Dim value As Date
                Return If(Date.TryParse(Header("SentOn"), value), value, #1/1/4501#)
            End Get
        End Property

        Public ReadOnly Property Sent As Boolean
            Get
                Return Header("SentOn") <> ""
            End Get
        End Property

        Public ReadOnly Property Saved As Boolean
            Get
                ' True for any item with a file, even just after a change; Outlook's Saved is
                ' False while changes are unsaved.
                Return m_file <> ""
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return If(m_file = "", "", Mailbox.IdOf(m_file))
            End Get
        End Property

        Public ReadOnly Property Parent As MAPIFolder
            Get
                Return If(m_file = "", Nothing, New MAPIFolder(IO.Path.GetDirectoryName(m_file)))
            End Get
        End Property

        Public Overridable ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olMail
            End Get
        End Property

        ''' <summary>
        ''' Sends the item: it is stored in SaveSentMessageFolder when set, else in the default
        ''' store's Sent Items, marked sent, from the current user unless a sender is set.
        ''' </summary>
        Public Sub Send()
            If Sent Then Throw New Global.System.Runtime.InteropServices.COMException("The item has already been sent.")
            ' Unlike Outlook, nothing is delivered to any recipient and the Outbox is skipped; the
            ' item only moves into the sent folder.
            Dim folder As String = If(SaveSentMessageFolder IsNot Nothing, SaveSentMessageFolder.Directory, Mailbox.DefaultFolderDir(Mailbox.DefaultStoreDir(), OlDefaultFolders.olFolderSentMail))
            If From = "" Then m_headers("From") = Mailbox.StoreOwner(Mailbox.DefaultStoreDir())
            m_headers("MessageClass") = MessageClass
            m_headers("SentOn") = Now.ToString("yyyy-MM-dd HH:mm:ss")
            Dim oldFile As String = m_file
            m_file = Mailbox.NewItemFile(folder)
            WriteTo(m_file)
            If oldFile <> "" Then IO.File.Delete(oldFile)
        End Sub
    End Class

    Public Class MeetingItem
        Inherits MailItem

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olMeetingRequest
            End Get
        End Property
    End Class
End Namespace
