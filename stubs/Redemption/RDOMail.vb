' Stand-in for the Redemption library: messages (item files of the mailbox, read through the
' mail client stand-in's MailItem), the safe wrappers over them, recipients and address entries.
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class RDOMail
    Private m_file As String

    Friend Sub New(ByVal file As String)
        m_file = file
    End Sub

    Private ReadOnly Property Item As Outlook.MailItem
        Get
            Return Outlook.MailItem.Load(m_file)
        End Get
    End Property

    Public ReadOnly Property EntryID As String
        Get
            Return Outlook.Mailbox.IdOf(m_file)
        End Get
    End Property

    Public ReadOnly Property Subject As String
        Get
            Return Item.Subject
        End Get
    End Property

    Public ReadOnly Property SentOnBehalfOfName As String
        Get
            Return Outlook.Mailbox.NameOfEntry(Item.SentOnBehalfOfName)
        End Get
    End Property

    Public ReadOnly Property SentOnBehalfOfEmailAddress As String
        Get
            Return Outlook.Mailbox.AddressOfEntry(Item.SentOnBehalfOfName)
        End Get
    End Property

    Public ReadOnly Property SentOnBehalfOfEntryID As String
        Get
            Dim entry As String = Item.SentOnBehalfOfName
            Return If(entry = "", "", Outlook.Mailbox.IdOf(IO.Path.Combine(Outlook.Mailbox.Root, entry)))
        End Get
    End Property

    ''' <summary>The store account the item was sent from: the store whose owner sent it, if any.</summary>
    Public ReadOnly Property Account As RDOAccount
        Get
            Dim from As String = Outlook.Mailbox.AddressOfEntry(Item.From)
            For Each store As String In Outlook.Mailbox.StoreDirs()
                If from <> "" AndAlso String.Equals(Outlook.Mailbox.AddressOfEntry(Outlook.Mailbox.StoreOwner(store)), from, StringComparison.OrdinalIgnoreCase) Then
                    Return New RDOAccount With {.Name = IO.Path.GetFileName(store)}
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Function Move(ByVal destFolder As RDOFolder) As RDOMail
        Dim target As String = Outlook.Mailbox.NewItemFile(destFolder.m_dir)
        IO.File.Move(m_file, target)
        m_file = target
        Return Me
    End Function

    Public Function CopyTo(ByVal destFolder As RDOFolder) As RDOMail
        Dim target As String = Outlook.Mailbox.NewItemFile(destFolder.m_dir)
        IO.File.Copy(m_file, target)
        Return New RDOMail(target)
    End Function

    ''' <summary>Deletes the message; any flags delete it for good here.</summary>
    Public Sub Delete(Optional ByVal deleteFlags As Object = Nothing)
        IO.File.Delete(m_file)
    End Sub

    ''' <summary>
    ''' Empty in this stub, so nothing is written; Redemption's Save commits the message's pending
    ''' changes to its store.
    ''' </summary>
    Public Sub Save()
    End Sub
End Class

Public Class RDOAccount
    Public Property Name As String
End Class

''' <summary>An address entry from "Name &lt;address&gt;"; all entries here are SMTP ones.</summary>
Public Class AddressEntry
    Private ReadOnly m_entry As String

    Friend Sub New(ByVal entry As String)
        m_entry = entry
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Outlook.Mailbox.NameOfEntry(m_entry)
        End Get
    End Property

    Public ReadOnly Property Address As String
        Get
            Return Outlook.Mailbox.AddressOfEntry(m_entry)
        End Get
    End Property

    Public ReadOnly Property SMTPAddress As String
        Get
            Return Address
        End Get
    End Property

    Public ReadOnly Property Type As String
        Get
            Return "SMTP"
        End Get
    End Property
End Class

Public Class RDOAddressEntry
    Inherits AddressEntry

    Friend Sub New(ByVal entry As String)
        MyBase.New(entry)
    End Sub
End Class

''' <summary>Reads a mail client item without security prompts (ProgId SSOutlook.SSSafeMailItem).</summary>
<System.Runtime.InteropServices.ProgId("SSOutlook.SSSafeMailItem")> Public Class SafeMailItem
    Public Property Item As Object

    Private ReadOnly Property Mail As Outlook.MailItem
        Get
            Return CType(Item, Outlook.MailItem)
        End Get
    End Property

    Public ReadOnly Property Sender As AddressEntry
        Get
            Return If(Mail.From = "", Nothing, New RDOAddressEntry(Mail.From))
        End Get
    End Property

    Public ReadOnly Property SenderName As String
        Get
            Return Mail.SenderName
        End Get
    End Property

    Public ReadOnly Property SenderEmailAddress As String
        Get
            Return Mail.SenderEmailAddress
        End Get
    End Property

    Public ReadOnly Property SentOnBehalfOfName As String
        Get
            Return Outlook.Mailbox.NameOfEntry(Mail.SentOnBehalfOfName)
        End Get
    End Property

    Public ReadOnly Property Subject As String
        Get
            Return Mail.Subject
        End Get
    End Property

    Public ReadOnly Property Body As String
        Get
            Return Mail.Body
        End Get
    End Property

    ''' <summary>To, then CC, then BCC recipients.</summary>
    Public ReadOnly Property Recipients As SafeRecipients
        Get
            Dim list As New SafeRecipients
            For Each r As String In Outlook.Mailbox.SplitRecipients(Mail.To)
                list.Add(New SafeRecipient(r, Outlook.OlMailRecipientType.olTo))
            Next
            For Each r As String In Outlook.Mailbox.SplitRecipients(Mail.CC)
                list.Add(New SafeRecipient(r, Outlook.OlMailRecipientType.olCC))
            Next
            For Each r As String In Outlook.Mailbox.SplitRecipients(Mail.BCC)
                list.Add(New SafeRecipient(r, Outlook.OlMailRecipientType.olBCC))
            Next
            Return list
        End Get
    End Property
End Class

Public Class SafeRecipients
    Private ReadOnly m_list As New List(Of SafeRecipient)

    ''' <summary>
    ''' Internal to this stub and takes a ready-made recipient; Redemption's SafeRecipients.Add is
    ''' public, takes a name and returns the new recipient.
    ''' </summary>
    Friend Sub Add(ByVal recipient As SafeRecipient)
        m_list.Add(recipient)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return m_list.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Object) As SafeRecipient
        Get
            Return m_list(CInt(index) - 1)
        End Get
    End Property
End Class

Public Class SafeRecipient
    Private ReadOnly m_entry As String

    Friend Sub New(ByVal entry As String, ByVal type As Outlook.OlMailRecipientType)
        m_entry = entry
        Me.Type = type
    End Sub

    Public ReadOnly Property Type As Outlook.OlMailRecipientType

    Public ReadOnly Property Name As String
        Get
            Return Outlook.Mailbox.NameOfEntry(m_entry)
        End Get
    End Property

    Public ReadOnly Property Address As String
        Get
            Return Outlook.Mailbox.AddressOfEntry(m_entry)
        End Get
    End Property

    Public ReadOnly Property AddressEntry As AddressEntry
        Get
            Return New RDOAddressEntry(m_entry)
        End Get
    End Property
End Class
