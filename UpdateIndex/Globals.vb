' Rebuilds an XML index of mail folders by walking every store of a Redemption session and writing
' one z:row line per qualifying folder into MyFolderList.xml, using FolderList.xml as the
' template. BuildIndex reads the registry settings, logs on, and sets the shared public-folder
' fields. It then calls ProcessNextStore once per store, which starts the recursive
' DescendThruFolders at the store's IPM root. The global m_keepGoing flag links the levels:
' DescendThruFolders can clear it, which stops the recursion, the store loop and the file write.
' GetFullOutlookPath, GetRDOFolder and GetIndexStatus are standalone helpers that BuildIndex does
' not call.
Imports Redemption
Imports ElnetoShared.CYSUtil
Imports Outlook = Microsoft.Office.Interop.Outlook

Module Globals
    ''' <summary>
    ''' Registry section used by every GetSetting and SaveSetting call in this module, and passed to
    ''' YSUtil_Reinitialize.
    ''' </summary>
    Public Const m_section As String = "SentOrganizer"
    Public Const m_friendlyName As String = "Sent Items Organizer"
    ''' <summary>
    ''' Set True at the start of BuildIndex and cleared by DescendThruFolders when KeepGoingWanted
    ''' is 0. BuildIndex checks it after each store and writes the index file only if it is still
    ''' True.
    ''' </summary>
    Public m_keepGoing As Boolean
    ''' <summary>
    ''' Progress form. Each access first checks InvokeRequired, and the update is skipped rather
    ''' than marshalled when the caller is on another thread.
    ''' </summary>
    Public m_frmUpdateIndex As frmMain
    ''' <summary>
    ''' Read back as a group by GetIndexStatus.
    ''' </summary>
    Private m_totalStoreCount As Integer
    Private m_currentStoreCount As Integer
    Private m_currentStoreName As String
    Private m_totalFolderCount As Integer
    Private m_currentFolderCount As Integer
    Private m_currentFolderName As String
    ''' <summary>
    ''' Both fields are set by BuildIndex before the walk. DescendThruFolders skips any folder, at
    ''' any depth, whose name equals m_publicFoldersName while m_indexPublicFoldersWanted is 0. An
    ''' empty name disables the skip.
    ''' </summary>
    Private m_indexPublicFoldersWanted As Integer
    Private m_publicFoldersName As String


    Private Declare Sub Sleep Lib "kernel32" ( _
        ByVal dwMilliseconds As Integer)

    ''' <summary>
    ''' Returns a backslash-separated folder path for an Outlook folder object and "" for any other
    ''' object class. A version string starting with "1" (for example "12.0") uses FolderPath
    ''' directly. Any other version builds the path recursively from the parent names, normalizing
    ''' each name with "-".
    ''' </summary>
    Public Function GetFullOutlookPath( _
            ByVal olAppVersion As String, _
            ByVal olFolderItem As Object) As String
        On Error GoTo ErrorHandler

        Dim errNum As Integer
        Dim errMsg As String
        Dim myFolderName As String
        Dim fullOutlookPath As String

        GetFullOutlookPath = ""

        ' Anything other than a folder falls past this block, and the function returns the ""
        ' assigned above.
        If olFolderItem.Class = Outlook.OlObjectClass.olFolder Then
            If Left(olAppVersion, 1) = "1" Then
                'Outlook 10 or higher
                fullOutlookPath = olFolderItem.FolderPath
                'Remove any leading backslashes
                Do While Left$(fullOutlookPath, 1) = "\"
                    fullOutlookPath = Right(fullOutlookPath, Len(fullOutlookPath) - 1)
                Loop
            Else
                'Outlook 8 or 9
                'Sadly, in Outlook 8 or 9, "FolderPath" doesn't handle forward slashes, so we have to
                'do some string gymnastics here to get the desired path string
                If olFolderItem.Parent.Class = Outlook.OlObjectClass.olFolder Then
                    myFolderName = olFolderItem.Name
                    fullOutlookPath = GetFullOutlookPath(olAppVersion, olFolderItem.Parent) & "\" & _
                        YSUtil_NormalizePath(myFolderName, "-")
                Else
                    'Here, MyFolder’s parent is not a folder, i.e. it’s the Mailboxes folder
                    myFolderName = olFolderItem.Name
                    fullOutlookPath = YSUtil_NormalizePath(myFolderName, "-")
                End If
            End If

            GetFullOutlookPath = fullOutlookPath
            Exit Function
        End If

        'If it gets to this point, they selected "Browse for folder" and chose a parent folder.
        'Reject it, because we want them to select a child folder
        Exit Function

' Shows the error and returns whatever path value was assigned before the failure, which is "" if
' the error came before the final assignment.
ErrorHandler:
        errMsg = "Error occurred at line " & errNum & ".  Reason: " & Err.Description
        YSUtil_MsgBox(errMsg, MsgBoxResult.Ok, _
            "SentOrganizer.GetFullOutlookPath")
        Exit Function
    End Function
    ''' <summary>
    ''' Looks a folder up by entry ID alone and, failing that, by entry ID plus store ID. Because of
    ''' On Error Resume Next, a throwing lookup just leaves the variable Nothing, so the result is
    ''' Nothing when neither lookup finds the folder.
    ''' </summary>
    Public Function GetRDOFolder( _
            ByVal myRDOSession As RDOSession, _
            ByVal EntryId As String, _
            ByVal StoreId As String) As RDOFolder

        On Error Resume Next
        Dim myRDOFolder As RDOFolder

        myRDOFolder = myRDOSession.GetFolderFromID(EntryId)
        If myRDOFolder Is Nothing Then

            'Still not found
            myRDOFolder = myRDOSession.GetFolderFromID( _
                EntryId, _
                StoreId)

        End If

        ' Clears any error raised by the lookups so it does not leak to the caller's Err object.
        Err.Clear()

        GetRDOFolder = myRDOFolder

        myRDOFolder = Nothing

    End Function
    ''' <summary>
    ''' Each lngErrNum assignment marks a stage. The numbers are not in ascending order; they only
    ''' identify where the error handler was reached.
    ''' </summary>
    Public Sub BuildIndex()
        On Error GoTo ErrorHandler

        Dim lngErrNum As Integer = 2
        Dim myRDOStores As RDOStores
        Dim rdoFolder As Redemption.RDOFolder
        Dim strXMLLines As String
        Dim strXMLFileContents As String
        Dim strUpdatedFolderList As String
        Dim i As Integer
        Dim rdoSession As Redemption.RDOSession
        Dim sessionProfileName As String
        Dim profileName As String
        Dim delayLength As Integer
        Dim bOK As Boolean
        Dim updateIndexVisible As Integer
        Dim pathName As String

        m_keepGoing = True
        strXMLLines = ""



        lngErrNum = 40
        ' The stored profile name carries a fixed prefix that is removed at the Replace below. An
        ' empty value leads to a parameterless Logon, which uses the default profile.
        sessionProfileName = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "")
        lngErrNum = 42
        YSUtil_Reinitialize(sessionProfileName, m_section)

        'Log to UpdateIndex.log that the "rebuilding your index status" set to true;
        'In the event of a crash, this propagates across restarts and provides a
        'warning message upon an Outlook start
        lngErrNum = 44
        WriteToLog("Rebuilding index...", MsgBoxStyle.OkOnly, m_friendlyName)

        ' Stays 1 until the normal path resets it near the end. The error handler does not reset
        ' it, so a failed rebuild leaves it at 1, which is the crash marker described above.
        SaveSetting(YSUtil_GetAppTitle(), m_section, "RebuildingIndexStatus", CStr(1))


        lngErrNum = 6
        'Check to see if the Folders window should be visible
        updateIndexVisible = GetSetting(YSUtil_GetAppTitle(), m_section, "UpdateIndexVisible", CStr(0))
        If (m_frmUpdateIndex.InvokeRequired) Then
            'do nothing
        ElseIf (updateIndexVisible <> 0) Then
            m_frmUpdateIndex.Visible = True
        Else
            m_frmUpdateIndex.Visible = False
        End If


        lngErrNum = 82

        rdoSession = CreateObject("SSOutlook.SSRDOSession")
        profileName = Replace(sessionProfileName, "ElnetoSoftware - ", "")

        If profileName <> "" Then
            lngErrNum = 84
            rdoSession.Logon(profileName)
        Else
            lngErrNum = 86
            rdoSession.Logon()
        End If

        lngErrNum = 10
        'Should we delay when we rebuild -- extend the rebuild?
        If rdoSession.ExchangeConnectionMode = Redemption.rdoExchangeConnectionMode.olNoExchange Then
            delayLength = 0
        Else
            delayLength = GetSetting(YSUtil_GetAppTitle(), m_section, "DelayLength", CStr(100))
        End If


        lngErrNum = 120
        m_indexPublicFoldersWanted = GetSetting(YSUtil_GetAppTitle(), m_section, _
            "IndexPublicFoldersWanted", CStr(0))

        m_publicFoldersName = ""
        ' The public-folders lookup runs under Resume Next, so a missing public store just leaves
        ' m_publicFoldersName as "" and nothing is skipped.
        If m_indexPublicFoldersWanted = 0 Then
            On Error Resume Next
            lngErrNum = 122
            'Don't want to index public folders but need to know their name
            rdoFolder = rdoSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olPublicFoldersAllPublicFolders)
            If Not rdoFolder Is Nothing Then
                lngErrNum = 124
                m_publicFoldersName = rdoFolder.Name
            End If
            Err.Clear()
            On Error GoTo ErrorHandler
            rdoFolder = Nothing
        End If
        ' Restores the handler for the case where the If block above was not entered.
        On Error GoTo ErrorHandler

        lngErrNum = 14

        myRDOStores = rdoSession.Stores
        ' Stores are 1-based. The loop stops after the first store during which m_keepGoing was
        ' cleared.
        For i = 1 To myRDOStores.Count

            strXMLLines = strXMLLines & ProcessNextStore(myRDOStores, i, delayLength)

            If Not m_keepGoing Then
                Exit For
            End If
        Next
        ' On this path the session is logged off before the file work. The error handler logs off
        ' separately if the session is still logged on.
        rdoSession.Logoff()

        lngErrNum = 20
        ' A cancelled walk leaves the previous MyFolderList.xml untouched.
        If m_keepGoing Then
            pathName = YSUtil_GetAppDataFolder(False) & "FolderList.xml"
            strXMLFileContents = LoadIndexFile(pathName)

            ' The template's placeholder text is replaced with the concatenated rows. A template
            ' without the placeholder is written out unchanged.
            strUpdatedFolderList = Replace(strXMLFileContents, _
                "*** My Folder List ***", _
                strXMLLines)

            pathName = YSUtil_GetAppDataFolder(False) & "MyFolderList.xml"

            bOK = SaveIndexFile(pathName, strUpdatedFolderList)
            ' A failed save jumps to the error handler with stage 20, which closes the form
            ' without resetting the RebuildingIndexStatus flag.
            If Not bOK Then GoTo ErrorHandler

            WriteToLog("Index was rebuilt successfully.", MsgBoxStyle.OkOnly, m_friendlyName)

            If Not m_frmUpdateIndex Is Nothing Then
                If (m_frmUpdateIndex.InvokeRequired) Then
                    'do nothing
                Else
                    m_frmUpdateIndex.lblStoreCount.Text = ""
                    m_frmUpdateIndex.lblFolderCount.Text = ""
                    m_frmUpdateIndex.lblWorkingOn.Text = "Done.  The index was rebuilt successfully."
                    m_frmUpdateIndex.cmdCancel.Text = "&Close"
                End If
            End If

        Else
            If Not m_frmUpdateIndex Is Nothing Then
                If (m_frmUpdateIndex.InvokeRequired) Then
                    'do nothing
                Else
                    m_frmUpdateIndex.lblStoreCount.Text = ""
                    m_frmUpdateIndex.lblFolderCount.Text = ""
                    m_frmUpdateIndex.lblWorkingOn.Text = "Cancelled.  The index was not updated."
                End If
            End If
        End If

        ' Runs for both success and cancellation, so either outcome clears the rebuild marker and
        ' requests a reload.
        SaveSetting(YSUtil_GetAppTitle(), m_section, "RebuildingIndexStatus", CStr(0))
        SaveSetting(YSUtil_GetAppTitle(), m_section, "LoadRefreshWanted", CStr(1))

        If Not m_frmUpdateIndex Is Nothing Then
            If (m_frmUpdateIndex.InvokeRequired) Then
                'do nothing
            Else
                ' Repaints the final status text and pumps messages so the text is visible before
                ' the form closes.
                m_frmUpdateIndex.lblWorkingOn.Refresh()
                System.Windows.Forms.Application.DoEvents()
                m_frmUpdateIndex.CloseMe()
            End If
        End If

        Exit Sub

ErrorHandler:
        YSUtil_MsgBox( _
            "Error occurred at line number " & lngErrNum & ".  Reason: " & Err.Description, _
            MsgBoxResult.Ok, _
            "SentOrganizer.BuildIndex")

        ' Checkpoints above 6 also show the profile name, which is still empty for stages 40 to
        ' 44, before it is assigned.
        If lngErrNum > 6 Then
            YSUtil_MsgBox( _
                "Profile Name: " & profileName, _
                MsgBoxStyle.OkOnly, _
                "SentOrganizer.BuildIndex")
        End If

        Err.Clear()
        If Not rdoSession Is Nothing Then If rdoSession.LoggedOn Then rdoSession.Logoff()

        ' Closes the form only when called on its own thread.
        If Not (m_frmUpdateIndex.InvokeRequired) Then
            m_frmUpdateIndex.CloseMe()
        End If
    End Sub

    ''' <summary>
    ''' Returns the XML rows for the folders under one store's IPM root. On failure it shows a
    ''' warning and returns what was assigned so far, usually "", so BuildIndex moves on to the next
    ''' store.
    ''' </summary>
    Private Function ProcessNextStore( _
            ByVal myRDOStores As RDOStores, _
            ByVal storeIndex As Integer, _
            ByVal delayLength As Integer) As String
        On Error GoTo ErrorHandler

        Dim lngErrNum As Integer
        Dim errMsg As String
        Dim rdoStore As Redemption.RDOStore
        Dim myRDOFolders As RDOFolders

        ProcessNextStore = ""

        lngErrNum = 16
        rdoStore = myRDOStores.Item(storeIndex)
        lngErrNum = 17

        If (m_frmUpdateIndex.InvokeRequired) Then
            'do nothing
        Else
            m_frmUpdateIndex.lblStoreCount.Text = "Store: " & storeIndex & " of " & myRDOStores.Count
        End If

        lngErrNum = 18
        ' The walk starts at the children of the IPM root, so the root itself never gets a row.
        myRDOFolders = rdoStore.IPMRootFolder.Folders
        lngErrNum = 19
        ProcessNextStore = DescendThruFolders(myRDOFolders, delayLength)


        myRDOFolders = Nothing
        rdoStore = Nothing

        Exit Function

ErrorHandler:
        errMsg = "Warning: Could not process store at line " & lngErrNum & ".  Reason: " & Err.Description
        YSUtil_MsgBox(errMsg, MsgBoxStyle.OkOnly, _
            "SentOrganizer.ProcessNextStore")
        Exit Function
    End Function
    ''' <summary>
    ''' Reads the whole file into one string in a single InputString call sized by LOF. On error it
    ''' shows the reason and returns Nothing.
    ''' </summary>
    Private Function LoadIndexFile(ByVal pathName As String) As String
        On Error GoTo ErrorHandler

        Dim infileNumber As Short
        infileNumber = FreeFile()
        FileOpen(infileNumber, pathName, OpenMode.Input)
        LoadIndexFile = InputString(infileNumber, LOF(infileNumber))
        FileClose(infileNumber)

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, _
            "SentOrganizer.LoadIndexFile")
        Exit Function
    End Function
    ''' <summary>
    ''' Writes contents plus a trailing newline (added by PrintLine), replacing any existing file.
    ''' It returns True and sets LoadRefreshWanted only when the write succeeds, and returns False
    ''' after showing the error otherwise.
    ''' </summary>
    Private Function SaveIndexFile( _
            ByVal pathName As String, _
            ByVal contents As String) As Boolean
        On Error GoTo ErrorHandler

        Dim outfileNumber As Short

        SaveIndexFile = False  'Assume the worst

        outfileNumber = FreeFile()
        FileOpen(outfileNumber, pathName, OpenMode.Output)
        PrintLine(outfileNumber, contents)
        FileClose(outfileNumber)


        SaveSetting(YSUtil_GetAppTitle(), m_section, "LoadRefreshWanted", CStr(1))

        ' Returns before the label so a successful save never falls into the error messages.
        Return True

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, _
            "SentOrganizer.SaveIndexFile")
        YSUtil_MsgBox("Error Info: Trying to write to " & pathName, MsgBoxResult.Ok, _
            "SentOrganizer.SaveIndexFile")
        Exit Function
    End Function

    ''' <summary>
    ''' Recursively emits one z:row per generic or root folder and then descends into that folder's
    ''' subfolders. Folders of any other kind are skipped together with everything beneath them. The
    ''' result is the concatenation of rows in depth-first order, each row ending in vbNewLine.
    ''' </summary>
    Private Function DescendThruFolders( _
            ByVal olFolders As Redemption.RDOFolders, _
            Optional ByVal delayLength As Integer = 0) As String

        On Error GoTo ErrorHandler

        Dim strViewXMLLine As String
        Dim strProcessedFolderName As String
        Dim strProcessedFolderPath As String
        Dim olFolder As RDOFolder
        Dim strViewXMLEntry As String
        Dim keepGoing As Boolean
        Dim j As Integer
        Dim i As Integer
        Dim errNum As Integer
        Dim olChildFolders As Redemption.RDOFolders
        Dim olChildFolder2 As Redemption.RDOFolder2
        Dim returnedXML As String
        Dim keepGoingWanted As Integer
        Dim updateIndexVisible As Integer
        Dim strName As String

        errNum = 2
        returnedXML = ""

        ' Row template. The two marker strings are replaced case-insensitively with the escaped
        ' folder name and path.
        strViewXMLEntry = _
            vbTab & "<z:row FullName='***myFolderName***' FolderPath='***myFullPath***' rs:forcenull='InternetCodepage'/>"

        errNum = 4
        For i = 1 To olFolders.Count
            errNum = 6
            olFolder = olFolders.Item(i)

            strName = olFolder.Name

            ' The public-folders branch is skipped here, and later siblings are still processed.
            If m_publicFoldersName <> "" Then
                If strName = m_publicFoldersName Then
                    If m_indexPublicFoldersWanted = 0 Then
                        olFolder = Nothing
                        ' Skips only this entry; later siblings are still processed.
                        Continue For
                    End If
                End If
            End If


            errNum = 8
            ' Only generic and root folders get a row. For other kinds nothing happens, including
            ' the cancellation check further down.
            If olFolder.FolderKind = Redemption.rdoFolderKind.fkGeneric Or _
              olFolder.FolderKind = Redemption.rdoFolderKind.fkRoot Then
                '' If not default folder type...then

                errNum = 10
                ' The visibility setting is re-read for every indexed folder, so changing it takes
                ' effect during a running rebuild.
                updateIndexVisible = GetSetting(YSUtil_GetAppTitle(), m_section, "UpdateIndexVisible", CStr(0))
                If (m_frmUpdateIndex.InvokeRequired) Then
                    'do nothing
                ElseIf (updateIndexVisible <> 0) Then
                    m_frmUpdateIndex.Visible = True
                Else
                    m_frmUpdateIndex.Visible = False
                End If


                errNum = 12
                If updateIndexVisible Then

                    If (m_frmUpdateIndex.InvokeRequired) Then
                        'do nothing
                    Else
                        m_frmUpdateIndex.lblFolderCount.Text = "Folder: " & i & " of " & olFolders.Count
                        m_frmUpdateIndex.lblWorkingOn.Text = "Working on " & olFolder.FolderPath
                        System.Windows.Forms.Application.DoEvents()
                    End If

                End If


                '' Clean file name up to be ok for XML
                errNum = 140
                ' The row's attributes are delimited by single quotes, so each apostrophe becomes
                ' the literal text Chr$(39), e.g. "Bob's" becomes "BobChr$(39)s". The & characters
                ' are escaped next.
                strProcessedFolderName = Replace(strName, "'", "Chr$(" & 39 & ")")
                strProcessedFolderPath = Replace(olFolder.FolderPath, "'", "Chr$(" & 39 & ")")

                errNum = 142
                ' This runs after the apostrophe step, so the ampersand-free replacement text is
                ' not escaped twice.
                strProcessedFolderName = Replace(strProcessedFolderName, "&", "&amp;")
                strProcessedFolderPath = Replace(strProcessedFolderPath, "&", "&amp;")

                errNum = 144

                keepGoing = True

                j = InStr(1, strProcessedFolderName, ChrW(193))
                If j Then
                End If

                If keepGoing Then

                    strViewXMLLine = Replace(strViewXMLEntry, "***myFolderName***", strProcessedFolderName, 1, -1, vbTextCompare)
                    strViewXMLLine = Replace(strViewXMLLine, "***myFullPath***", strProcessedFolderPath, 1, -1, vbTextCompare)

                    'Write it to our contents var:
                    returnedXML = returnedXML & strViewXMLLine & vbNewLine

                    ' The pause runs after each row, slowing the walk on Exchange connections.
                    If delayLength > 0 Then
                        System.Threading.Thread.Sleep(delayLength)
                    End If

                    errNum = 20
                    If olFolder.FolderKind = Redemption.rdoFolderKind.fkGeneric Or _
                      olFolder.FolderKind = Redemption.rdoFolderKind.fkRoot Then
                        errNum = 21
                        ' The same folder object is viewed as RDOFolder2; only its direct
                        ' subfolders are walked, as the recursion reaches the deeper ones.
                        olChildFolder2 = olFolder

                        errNum = 22
                        olChildFolders = olChildFolder2.Folders

                        errNum = 23
                        ' Recursion happens only when children exist and no stop has been
                        ' requested. The child call gets the default delay of 0.
                        If olChildFolders.Count > 0 And m_keepGoing Then
                            returnedXML = returnedXML & DescendThruFolders(olChildFolders)
                        End If

                        ' Releases the COM wrappers right away so that a long walk does not keep
                        ' every visited folder alive until garbage collection.
                        If System.Runtime.InteropServices.Marshal.IsComObject(olChildFolders) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(olChildFolders)
                        olChildFolders = Nothing

                        If System.Runtime.InteropServices.Marshal.IsComObject(olChildFolder2) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(olChildFolder2)
                        olChildFolder2 = Nothing
                    End If
                End If
                If System.Runtime.InteropServices.Marshal.IsComObject(olFolder) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(olFolder)

                olFolder = Nothing

                errNum = 24
                ' Checked after each indexed folder. With the default of 0, m_keepGoing becomes
                ' False after the first indexed folder, and because the flag is global that stops
                ' every recursion level and BuildIndex's store loop. A nonzero setting lets the
                ' walk continue.
                keepGoingWanted = GetSetting(YSUtil_GetAppTitle(), m_section, "KeepGoingWanted", CStr(0))
                If keepGoingWanted = 0 Then
                    m_keepGoing = False
                End If

                If Not m_keepGoing Then Exit For
            End If  'End the bit correponding with if not default outlook user folder
        Next

        ' Returns before the label, so a normal walk skips the error message.
        Return returnedXML

' After the message the function returns Nothing, not returnedXML, so rows gathered at this level
' are lost. The caller's & treats Nothing as an empty string.
ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & errNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, _
            "SentOrganizer.DescendThruFolders")
        Exit Function
    End Function
    ''' <summary>
    ''' Creates a new log object for each message and records msg under the "UpdateIndex" source,
    ''' with functionName as the caller label.
    ''' </summary>
    Public Sub WriteToLog(ByVal msg As String, ByVal btns As MsgBoxStyle, ByVal functionName As String)
        Dim savingLog As ElnetoShared.CLog

        savingLog = New ElnetoShared.CLog
        savingLog.SaveMessage("UpdateIndex", functionName, msg, False)
        savingLog = Nothing
    End Sub
    ''' <summary>
    ''' Copies the six status fields into the caller's ByRef arguments in one call.
    ''' </summary>
    Public Sub GetIndexStatus( _
            ByRef totalStoreCount As Integer, _
            ByRef currentStoreCount As Integer, _
            ByRef currentStoreName As String, _
            ByRef totalFolderCount As Integer, _
            ByRef currentFolderCount As Integer, _
            ByRef currentFolderName As String)
        totalStoreCount = m_totalStoreCount
        currentStoreCount = m_currentStoreCount
        currentStoreName = m_currentStoreName
        totalFolderCount = m_totalFolderCount
        currentFolderCount = m_currentFolderCount
        currentFolderName = m_currentFolderName
    End Sub

End Module
