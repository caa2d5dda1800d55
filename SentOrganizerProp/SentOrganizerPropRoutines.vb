' Holds the shared state of a settings page (the host object, language strings, the initializing
' and dirty flags, and two row collections) plus helpers used alongside it. SetDirty marks unsaved
' changes and notifies the host. AdjustReceivedTime finds a message in a folder by its Mileage
' value and rewrites its times through a Redemption session. Parse splits a string into tokens,
' and WriteToLog appends a message to the shared log.
Option Explicit On
Imports Outlook = Microsoft.Office.Interop.Outlook

Module SentOrganizerPropRoutines

    Public m_host As Object
    Public m_langStrings As Collection
    Public m_initializing As Boolean
    Public m_isDirty As Boolean
    Public m_AssociateRowGridCollection As CAssocRowCollection
    Public m_KeywordRowGridCollection As CKeywordRowCollection

    ''' <summary>
    ''' While m_initializing is True, nothing is marked dirty and the host is not notified, so
    ''' loading values into the page does not count as a change.
    ''' </summary>
    Public Sub SetDirty()
        On Error GoTo ErrHandler

        If Not m_initializing Then
            m_isDirty = True

            If Not m_host Is Nothing Then
                m_host.OnStatusChange()
            End If
        End If

        Exit Sub

ErrHandler:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, 0, "SentOrganizer.SetDirty")
    End Sub

    Public Sub AdjustReceivedTime(ByRef olApp As Object, ByRef myFolder As Outlook.MAPIFolder, ByRef myEntryId As String, ByRef myNewTime As String, Optional ByRef adjustSentOnAlso As Boolean = True)
        On Error GoTo errHandler
        Dim errNum As Integer

        Dim myRDOSession As Object
        Dim myMessage As Object = Nothing

        ' errNum tracks the last step reached, so the error message shows where the failure
        ' happened.
        errNum = 2
        myRDOSession = CreateObject("Redemption.RDOSession")
        errNum = 4
        ' When the Outlook version string starts with "9", the Redemption session logs on by
        ' itself; otherwise it reuses the MAPI session of the Outlook instance passed in.
        If Left(m_host.OutlookApplication.olVersion, 1) = "9" Then
            myRDOSession.Logon()
        Else
            myRDOSession.MAPIOBJECT = olApp.Session.MAPIOBJECT
        End If
        errNum = 6
        Dim sentItems As Outlook.Items = myFolder.Items
        errNum = 8
        ' The filter matches items whose Mileage property equals the given entry id; only the
        ' first match is used.
        Dim mySentItem As Object = sentItems.Find("[Mileage] = '" & myEntryId & "'")

        errNum = 10
        If Not mySentItem Is Nothing Then
            ' This is only required for MS Outlook 2010.  Second parameter does not exist for older versions
            On Error Resume Next
            myMessage = myRDOSession.GetMessageFromID(mySentItem.EntryId)
            If myMessage Is Nothing Then
                Err.Clear()
                myMessage = myRDOSession.GetMessageFromID(mySentItem.EntryId, myFolder.StoreID)
            End If
            Err.Clear()
            ' Reset error proc to previous error handler
            On Error GoTo errHandler
        End If
        errNum = 12
        If myMessage IsNot Nothing Then
            errNum = 14
            myMessage.ReceivedTime = myNewTime
            If (adjustSentOnAlso) Then
                myMessage.SentOn = myNewTime
            End If
            ' Clearing Mileage means a later search for the same id no longer finds this message.
            myMessage.Mileage = ""
            errNum = 16
            myMessage.Save()
        End If

        mySentItem = Nothing
        sentItems = Nothing
        myMessage = Nothing
        myRDOSession = Nothing
        Exit Sub

errHandler:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred at line " & errNum & ".  Reason: " & Err.Description, 0, "SentOrganizer.AdjustReceivedTime")

    End Sub
    ''' <summary>
    ''' Returns an array whose element 0 stays empty and whose tokens start at index 1, so "a,b c"
    ''' gives elements 1 to 3 as "a", "b" and "c". Runs of delimiters yield no empty tokens, and an
    ''' empty input returns a one-element array.
    ''' </summary>
    Public Function Parse(ByVal inString As String, Optional ByVal delimiters As String = "")
        Dim tag As Integer


        Dim count As Integer
        Dim divider As String
        Dim i As Integer
        Dim position As Integer
        Dim tempstring As String
        Dim character As String

        Dim outstring(0) As Object


        tempstring = ""
        If delimiters = "" Then
            divider = " ,/!|"
        Else
            divider = delimiters

        End If
        tag = Len(inString)
        For i = 1 To tag
            'strips desired character from filename string
            'leaves only desired characters
            character = Mid(inString, i, 1)
            position = InStr(divider, character)
            If position = 0 Then  'if character is valid don't leave junk in filename
                tempstring = tempstring + character
            End If
            ' The i = tag check flushes the last token when the string does not end in a
            ' delimiter.
            If (position <> 0 Or i = tag) AndAlso tempstring > "" Then 'if character is quote legal char then add to outstring
                count = count + 1
                ReDim Preserve outstring(count)
                outstring(count) = tempstring
                tempstring = ""
            End If
        Next i
        Parse = outstring.Clone
    End Function
    Public Sub WriteToLog(ByRef moduleName As String, ByRef message As String)
        Dim log As ElnetoShared.CLog

        log = New ElnetoShared.CLog
        log.SaveMessage("SentOrganizer", moduleName, message, False)
        log = Nothing
    End Sub

End Module
