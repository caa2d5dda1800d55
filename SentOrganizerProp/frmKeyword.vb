' Dialog for adding or editing one keyword rule: the keyword text plus one target Outlook folder,
' stored as application settings under the "SentOrganizer" section. ShowMe loads the caller's
' values, fills the list in EDIT mode, and blocks on ShowDialog while ChooseFolderButton and cmdOK
' change the form's fields. The OK handler persists the settings. ShowMe then copies the key,
' folder and keywords back through its ByRef arguments.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

Friend Class frmKeyword
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Setting names are built as key &amp; suffix, plus a folder index for the per-folder
    ''' suffixes. For example, key "48213" and index 1 give "48213KeywordFolderEntryId1".
    ''' </summary>
    Const m_RowPrefFolderCount As String = "KeywordFolderCount"

    Const m_RowPrefFolderName As String = "KeywordFolderName"

    Const m_RowPrefFolderEntryId As String = "KeywordFolderEntryId"

    Const m_RowPrefFolderStoreId As String = "KeywordFolderStoreId"

    Const m_RowPrefKeywordNames As String = "KeywordKeywordNames"

    Dim m_synchronizeFolderList As Collection
    Dim m_rowSelected As Short
    ''' <summary>
    ''' Holds "ADD" or "EDIT" as passed to ShowMe; any other value skips both the key generation and
    ''' the list loading.
    ''' </summary>
    Dim m_viewType As String
    Dim m_key As String
    Dim m_Folders As String
    Dim m_keywords As String
    Dim m_entryId As String
    Dim m_storeId As String
    ''' <summary>
    ''' Stays False unless cmdOK_Click completes, so closing the window any other way reports
    ''' cancel.
    ''' </summary>
    Dim m_returnVal As Boolean

    ''' <summary>
    ''' Reads and writes the module-level host in SentOrganizerPropRoutines, so every user of that
    ''' module sees the same host.
    ''' </summary>
    Public Property Host() As Object
        Get
            Host = SentOrganizerPropRoutines.m_host
        End Get
        Set(ByVal Value As Object)
            SentOrganizerPropRoutines.m_host = Value
        End Set
    End Property

    Public Function Rand(ByVal Low As Integer, ByVal High As Integer) As Integer
        ' Rnd returns a value in [0, 1). With Low=1 and High=999999 the product lies in [0,
        ' 999999), Int gives 0..999998, and adding Low gives 1..999999.
        Rand = Int((High - Low + 1) * Rnd()) + Low
    End Function

    Private Function FolderPath(ByRef olFolderItem As Object) As String
        Dim tmpString As String

        ' Preset to the plain name, so non-folder items and errors return just the name.
        FolderPath = olFolderItem.Name

        On Error GoTo NameError
        If olFolderItem.Class <> Outlook.OlObjectClass.olFolder Then
            Exit Function
        End If

        ' Version strings starting with "1" use Outlook's FolderPath property with its leading
        ' backslashes stripped, so "\\Mailbox\Sent Items" becomes "Mailbox\Sent Items".
        If Strings.Left(SentOrganizerPropRoutines.m_host.OutlookApplication.Version, 1) = "1" Then

            tmpString = olFolderItem.FolderPath
            Do While Strings.Left(tmpString, 1) = "\"
                tmpString = Strings.Right(tmpString, Len(tmpString) - 1)
            Loop

        Else

            ' Otherwise the path is built recursively, joining each ancestor folder's name with
            ' "\" until the parent is no longer a folder.
            If olFolderItem.parent.Class = Outlook.OlObjectClass.olFolder Then
                tmpString = FolderPath(olFolderItem.parent)
                tmpString = tmpString & "\" & olFolderItem.Name
            Else
                tmpString = olFolderItem.Name
            End If

        End If

        FolderPath = tmpString
        Exit Function

NameError:

        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "SentOrganizer.FolderPath")
        Err.Clear()
        Exit Function

    End Function

    Public Function ShowMe(ByRef row As Integer, ByRef ViewType As String, ByRef Key As String, ByRef Folders As String, ByRef Keywords As String) As Boolean

        lstFolderNames.Items.Clear()

        m_rowSelected = row
        m_viewType = ViewType
        m_key = Key
        m_Folders = Folders
        m_keywords = Keywords

        If m_viewType = "ADD" Then
            Randomize()
            ' Option Strict Off lets the random integer become the string key, for example
            ' "48213".
            m_key = Rand(1, 999999)
        End If

        If m_viewType = "EDIT" Then

            Dim folderList() As Object
            Dim folderCountPref As Short
            Dim rowFolderEntryId As String
            Dim rowFolderStoreId As String
            Dim folderObj As CFolder

            KeywordNames.Text = Keywords

            folderList = Parse(Folders, ";")

            Dim lowerBound As Integer = LBound(folderList)

            Dim upperBound As Integer = UBound(folderList)

            m_synchronizeFolderList = New Collection

            ' add the existing folders to favorite folders list
            For folderCountPref = (lowerBound + 1) To upperBound

                rowFolderEntryId = Key & m_RowPrefFolderEntryId & folderCountPref
                rowFolderStoreId = Key & m_RowPrefFolderStoreId & folderCountPref

                lstFolderNames.Items.Add(CStr(folderList(folderCountPref)))

                folderObj = New CFolder

                folderObj.Name = folderList(folderCountPref)

                ' A missing setting yields "0" for the entry or store id.
                folderObj.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", rowFolderEntryId, "0")

                folderObj.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", rowFolderStoreId, "0")

                m_synchronizeFolderList.Add(folderObj)
                'UPGRADE_NOTE: Object folderObj may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                folderObj = Nothing

            Next

        End If

        ' Modal, so the following lines run only after OK or Cancel closes the form.
        ShowDialog()

        ShowMe = m_returnVal
        ' These values are written back whether or not OK was pressed, so the caller can
        ' distinguish OK from Cancel only by the return value.
        Key = m_key
        Folders = m_Folders
        Keywords = m_keywords

    End Function

    Private Sub ChooseFolderButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChooseFolderButton.Click

        Dim tmpFolderCount As Short
        Dim currentName As String

        tmpFolderCount = lstFolderNames.Items.Count

        SetDirty()

        Dim olApp As Outlook.Application = m_host.OutlookApplication
        Dim folderPicker As Outlook.MAPIFolder
        Dim olNamespace As Outlook.[NameSpace] = olApp.GetNamespace("MAPI")
        ' PickFolder returns Nothing when the user dismisses the picker, which leaves the current
        ' selection untouched.
        folderPicker = olNamespace.PickFolder

        If Not folderPicker Is Nothing Then
            ' Only one folder is kept: the list is cleared and Ok saves the count as 1.
            lstFolderNames.Items.Clear()

            ' The folder is saved by Ok, so Cancel leaves the stored folder as it was.
            currentName = FolderPath(folderPicker)
            m_Folders = currentName

            ' A non-empty entry id is what tells cmdOK_Click that a folder was picked in this
            ' session.
            m_entryId = folderPicker.EntryID

            m_storeId = folderPicker.StoreID

            lstFolderNames.Items.Add(currentName)

            Call SetDirty()

        End If

        Me.ChooseFolderButton.Focus()

        'UPGRADE_NOTE: Object folderPicker may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        folderPicker = Nothing
        olNamespace = Nothing
        olApp = Nothing

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        m_returnVal = False

        Me.Close()

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

        ' The checks apply only in ADD mode; EDIT may save empty keywords or no folder.
        If m_viewType = "ADD" Then

            If KeywordNames.Text = "" Then
                MsgBox("Please enter at least one name for a contact.", MsgBoxStyle.OkOnly, "Sent Items Organizer")
                Exit Sub
            End If

            If lstFolderNames.Items.Count = 0 Then
                MsgBox("Please choose at least one folder.", MsgBoxStyle.OkOnly, "Sent Items Organizer")
                Exit Sub
            End If

        End If

        ' Without a newly picked folder, the stored folder settings are left as they were and only
        ' the keywords are rewritten.
        If m_entryId <> "" Then
            Call SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", m_key & m_RowPrefFolderCount, 1)
            Call SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", m_key & m_RowPrefFolderName & 1, m_Folders)
            Call SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", m_key & m_RowPrefFolderEntryId & 1, m_entryId)
            Call SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", m_key & m_RowPrefFolderStoreId & 1, m_storeId)
        End If
        ' Saved under the key alone, not per folder, for example "48213Keywords".
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", m_key & "Keywords", KeywordNames.Text)

        m_keywords = KeywordNames.Text

        m_returnVal = True

        Me.Close()

    End Sub
End Class
