' Plugs a duplicate-eliminator add-in into the host engine through IModuleAPI. The engine calls
' YSStartup to hand over itself and record the add-in id, YSExplorerOpen to seed default registry
' settings, YSSendMessage to ask whether a given product may run, and YSShutdown to release MAPI
' helper state and the engine. The only instance state is m_engine, which is set on the first
' startup and cleared on shutdown or finalization. Licensing scans the application folder for .lic
' files and reads each file's text as a product name. It maps that name to an id and a key, and
' YSSendMessage compares the key with the query. Settings and log entries are keyed by the section
' names defined in Globals.
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

''' <summary>
''' The ProgId lets COM clients create this class by the name CDupElim_NET.CDupElim.
''' </summary>
<System.Runtime.InteropServices.ProgId("CDupElim_NET.CDupElim")> Public Class CDupElim
    Implements IModuleAPI

#Region "IModuleAPI Members"

    'LOCAL CONSTANTS
    Const m_addInId As Integer = 32

    'LOCAL VARIABLES
    Private m_engine As IEngineAPI

    ''' <summary>
    ''' Drops the engine reference. Finalize calls it so a collected instance no longer refers to
    ''' the engine.
    ''' </summary>
    Private Sub Class_Terminate()

        m_engine = Nothing

    End Sub

    Protected Overrides Sub Finalize()
        Class_Terminate()
        MyBase.Finalize()
    End Sub
    Private ReadOnly Property Key() As String Implements IModuleAPI.Key
        Get
            ' Reads AddInId from the DupElim section and falls back to the string form of
            ' m_addInId, so the result is still "32" before YSStartup has ever saved it.
            Return GetSetting(YSUtil_GetAppTitle, Me.RegistryName, "AddInId", CStr(m_addInId))
        End Get
    End Property
    Private ReadOnly Property RegistryName() As String Implements IModuleAPI.RegistryName
        Get
            ' The main section name is also used by User and by EnsureSettings for MaxDuplicates.
            Return m_section_main
        End Get
    End Property
    Private ReadOnly Property FriendlyName() As String Implements IModuleAPI.FriendlyName
        Get
            FriendlyName = m_friendlyName
        End Get
    End Property
    Private ReadOnly Property User() As String Implements IModuleAPI.User
        Get
            ' An empty string comes back when no UserName has been stored.
            Return GetSetting(YSUtil_GetAppTitle, m_section_main, "UserName", "")
        End Get
    End Property
    Private ReadOnly Property Version() As String Implements IModuleAPI.Version
        Get
            ' Assembly version in its four-part dotted form.
            Return My.Application.Info.Version.ToString()
        End Get
    End Property
    ''' <summary>
    ''' Caches the engine and records the add-in id in the registry, logging the application title
    ''' before and after the write. It returns 0 on every path, because the handler shows the error
    ''' and exits without setting a value.
    ''' </summary>
    Private Function YSStartup(ByRef Engine As Object) As Integer Implements IModuleAPI.YSStartup

        On Error GoTo Error_Handler

        'Cache objects
        If m_engine Is Nothing Then _
            m_engine = Engine

        WriteToLog("DupElim.YSStartup", "Location: " & YSUtil_GetAppTitle())

        ' Writing AddInId here makes later reads of Key return this add-in's id even if the stored
        ' value was removed or changed before startup.
        SaveSetting(YSUtil_GetAppTitle, m_section_main, "AddInId", CStr(m_addInId))

        WriteToLog("DupElim.YSStartup", "Location (again): " & YSUtil_GetAppTitle())

        Return 0

Error_Handler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "DupElim.Startup")
        Err.Clear()
        Exit Function

    End Function

    ''' <summary>
    ''' Releases MAPI helper state through a late-bound SSOutlook.SSMAPIUtils object, logs the stop
    ''' under m_section, and then clears the engine. A failure while creating or cleaning up the
    ''' MAPI object jumps to the handler and skips both the log entry and the engine release. The
    ''' function returns 0 in every case.
    ''' </summary>
    Private Function YSShutdown() As Integer Implements IModuleAPI.YSShutdown

        On Error GoTo Error_Handler

        Dim mapiUtils As Redemption.MAPIUtils

        'Clean up
        mapiUtils = CreateObject("SSOutlook.SSMAPIUtils")

        mapiUtils.Cleanup()
        mapiUtils = Nothing

        Dim mLog As New CLog

        mLog.SaveMessage(m_section, "Shutdown", m_section & " is stopping")

        mLog = Nothing

        'Release object references
        m_engine = Nothing

        Exit Function

Error_Handler:
        YSUtil_MsgBox("Error ocurred during shutdown.  Reason: " & Err.Description, , m_section & ".YSShutdown")
        Exit Function

    End Function
    ''' <summary>
    ''' Answers, as the string "True" or "False", whether the product whose key is theMessage may
    ''' run. It lists the .lic files beside the application and reads each one as a product name,
    ''' then maps that name to an id and a key. It stops at the first file whose key equals
    ''' theMessage. That file alone decides the answer: trial days remaining in trial mode, or a
    ''' verified key otherwise.
    ''' </summary>
    Private Function YSSendMessage(ByRef theMessage As String) As String Implements IModuleAPI.YSSendMessage

        On Error GoTo Error_Handler

        ' progress holds the step reached, and the handler prints it so a failure can be placed
        ' among the steps below.
        Dim progress As Integer = 2
        Dim files As New CFileList
        Dim ctr As Integer

        progress = 4
        files.FileNameMask = "*.lic"

        progress = 6
        files.FolderName = My.Application.Info.DirectoryPath

        progress = 8
        ' Set before the scan so that finding no matching file, or an error after this point,
        ' leaves the answer as "False".
        YSSendMessage = "False"

        progress = 10
        WriteToLog("GetAddInFriendlyName", "Looking for " & My.Application.Info.DirectoryPath & "\*.lic")

        progress = 12
        WriteToLog("GetAddInFriendlyName", "Found " & CStr(files.FileCount) & " candidates")

        progress = 14
        ' FileCount serves as a 1-based upper bound, so with no .lic files the loop body never
        ' runs.
        For ctr = 1 To files.FileCount

            progress = 16
            WriteToLog("GetAddInFriendlyName", "Checking " & files.FileName(ctr))

            Dim id As Integer
            ' licenseKey is reset to an empty string for each file, so a file whose text names no
            ' known product gets no key and cannot match a non-empty message.
            Dim licenseKey As String = ""
            ' ReadContents removes the trailing line break. A file holding "Duplicate Notes
            ' Eliminator" plus CRLF therefore still matches its Case below and yields id 13 and
            ' key DuplicateEliminatorNotes.
            Dim name As String = ReadContents(My.Application.Info.DirectoryPath & "\" & files.FileName(ctr))

            Select Case name
                ' The keys chosen here are the same strings as the product section constants in
                ' Globals, so a message names a product by its settings section.
                Case "Duplicate Appointments Eliminator"
                    id = 8
                    licenseKey = "DuplicateEliminatorAppointments"
                Case "Duplicate Contacts Eliminator"
                    id = 9
                    licenseKey = "DuplicateEliminatorContacts"
                Case "Duplicate Email Eliminator"
                    id = 10
                    licenseKey = "DuplicateEliminatorEmails"
                Case "Duplicate Email Eliminator Across Folders"
                    id = 11
                    licenseKey = "DuplicateEliminatorAcross"
                Case "Duplicate Journals Eliminator"
                    id = 12
                    licenseKey = "DuplicateEliminatorJournals"
                Case "Duplicate Notes Eliminator"
                    id = 13
                    licenseKey = "DuplicateEliminatorNotes"
                Case "Duplicate Posts Eliminator"
                    id = 14
                    licenseKey = "DuplicateEliminatorPosts"
                Case "Duplicate Tasks Eliminator"
                    id = 15
                    licenseKey = "DuplicateEliminatorTasks"
                ' Both bundle names share this add-in's own id, 32, and a key equal to
                ' m_section_bundle.
                Case "Duplicate Eliminator Bundle", "Eliminator Bundle"
                    id = m_addInId
                    licenseKey = "DuplicateEliminatorBundle"
            End Select

            ' For theMessage "DuplicateEliminatorNotes", only a file reading Duplicate Notes
            ' Eliminator passes this test. Files for other products are skipped and the loop moves
            ' on.
            If licenseKey = theMessage Then

                Dim activation As New ElnetoRegistration.CActivation(licenseKey, id)

                YSSendMessage = "False"

                ' A trial is accepted only while at least one day remains, so 0 or fewer days
                ' gives "False". Outside trial mode the answer rests solely on VerifyKey.
                If activation.IsInTrialMode = True Then
                    If activation.DaysLeftInTrial > 0 Then
                        Return "True"
                    End If
                Else
                    If activation.VerifyKey Then
                        Return "True"
                    End If
                End If

                ' Leaving after the first matching file means later .lic files for the same
                ' product are never consulted, even when this one fails.
                Exit For

            End If

        Next

        Exit Function

Error_Handler:
        ' On error the handler shows the step marker and the current stack. The function then
        ' returns whatever answer was already set, which is "False" once step 8 has passed.
        YSUtil_MsgBox("Error occurred at line " & progress & ".  Reason: " & Err.Description, , "DupElim.SendMessage")
        YSUtil_MsgBox("Stack: " & System.Environment.StackTrace, , "DupElim.SendMessage")

    End Function
    ''' <summary>
    ''' Returns the whole text of a file with one trailing CRLF removed. Only a single pair is
    ''' stripped, so "Name" followed by two CRLFs keeps one and would not match a product name. On
    ''' error it shows a message and returns Nothing.
    ''' </summary>
    Private Function ReadContents(ByRef filePath As String) As String
        On Error GoTo Error_Handler

        Dim contents As String
        Dim reader As IO.StreamReader

        reader = My.Computer.FileSystem.OpenTextFileReader(filePath)
        contents = reader.ReadToEnd

        If contents.EndsWith(Chr(13) & Chr(10)) Then
            ReadContents = contents.Substring(0, Len(contents) - 2)
        Else
            ReadContents = contents
        End If

        reader.Close()

        Exit Function

Error_Handler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , m_section & ".ReadContacts (" & filePath & ")")
        Exit Function

    End Function
    ''' <summary>
    ''' Opening an explorer is where default settings get seeded. Because EnsureSettings writes them
    ''' only once, later opens do just one registry read.
    ''' </summary>
    Private Function YSExplorerOpen(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerOpen

        Call EnsureSettings()

    End Function
    ''' <summary>
    ''' This handler and the remaining event handlers take no action and return 0.
    ''' </summary>
    Private Function YSExplorerClose(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerClose

    End Function
    Private Function YSExplorerActivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerActivate

    End Function
    Private Function YSExplorerDeactivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerDeactivate

    End Function
    Private Function YSInspectorOpen(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorOpen

    End Function
    Private Function YSInspectorClose(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorClose

    End Function
    Private Function YSInspectorActivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorActivate

    End Function
    Private Function YSInspectorDeactivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorDeactivate

    End Function
    Private Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSButtonAction

    End Function
    Private Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSMenuAction

    End Function
    Private Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer Implements IModuleAPI.YSHotkeyAction

    End Function
    Private Function YSItemEvent(ByRef EventSelector As EventSelectors.EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer Implements IModuleAPI.YSItemEvent

    End Function

#End Region

    ''' <summary>
    ''' Each call creates its own CLog and tags the entry with the current m_section from Globals
    ''' rather than a fixed name.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        Dim mLog As New CLog
        mLog.SaveMessage(m_section, functionName, msg)
        mLog = Nothing
    End Sub
    ''' <summary>
    ''' Seeds default settings for every product section on first use. MaxDuplicates acts as the
    ''' marker: -1 means it has never been stored, and then all defaults are written, starting with
    ''' a limit of 1000. Once MaxDuplicates exists nothing here runs again, so a single missing key
    ''' in a product section is not restored.
    ''' </summary>
    Private Sub EnsureSettings()

        Dim value As Integer

        value = GetSetting(YSUtil_GetAppTitle(), m_section_main, "MaxDuplicates", -1)

        If value = -1 Then

            SaveSetting(YSUtil_GetAppTitle(), m_section_main, "MaxDuplicates", 1000)

            'Emails
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "FolderCount", 0)
            ' Each product section gets the same three leading keys: FolderCount 0,
            ' DuplicatesDelete on and DuplicatesMove off. The Include flags after them differ per
            ' section and are stored as the strings True and False.
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "DuplicatesDelete", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "DuplicatesMove", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "IncludeSubject", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "IncludeBody", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "IncludeAttachmentsCount", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "IncludeSenderName", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "IncludeImportance", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "IncludeSentTime", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "IncludeReceivedTime", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_email, "IncludeRecipientsName", "False")

            'Contacts
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "FolderCount", 0)
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "DuplicatesDelete", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "DuplicatesMove", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeFirstName", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeLastName", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeCompanyName", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeBusinessAddress", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeHomeAddress", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeBusinessTelephone", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeBusinessFax", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeNotesArea", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeEmailAddress", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeHomePhone", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeMobilePhone", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_contacts, "IncludeFileAs", "False")

            'Appointments
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "FolderCount", 0)
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "DuplicatesDelete", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "DuplicatesMove", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "IncludeSubject", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "IncludeLocation", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "IncludeStart", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "IncludeEnd", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "IncludeBody", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "IncludeCategories", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "IncludeRecurrenceState", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_appointments, "IncludeRequiredAttendees", "True")

            'Tasks
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "FolderCount", 0)
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "DuplicatesDelete", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "DuplicatesMove", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "IncludeSubject", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "IncludeDueDate", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "IncludeStartDate", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "IncludeStatus", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "IncludeImportance", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "IncludePercentComplete", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "IncludeOwner", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_tasks, "IncludeBody", "True")

            'Notes
            SaveSetting(YSUtil_GetAppTitle(), m_section_notes, "FolderCount", 0)
            SaveSetting(YSUtil_GetAppTitle(), m_section_notes, "DuplicatesDelete", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_notes, "DuplicatesMove", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_notes, "IncludeSubject", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_notes, "IncludeColor", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_notes, "IncludeBody", "True")

            'Journals
            SaveSetting(YSUtil_GetAppTitle(), m_section_journals, "FolderCount", 0)
            SaveSetting(YSUtil_GetAppTitle(), m_section_journals, "DuplicatesDelete", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_journals, "DuplicatesMove", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_journals, "IncludeSubject", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_journals, "IncludeBody", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_journals, "IncludeAttachmentsCount", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_journals, "IncludeCategories", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_journals, "IncludeStart", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_journals, "IncludeEnd", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_journals, "IncludeContactNames", "True")

            'Posts
            SaveSetting(YSUtil_GetAppTitle(), m_section_posts, "FolderCount", 0)
            SaveSetting(YSUtil_GetAppTitle(), m_section_posts, "DuplicatesDelete", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_posts, "DuplicatesMove", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_posts, "IncludeSubject", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_posts, "IncludeBody", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_posts, "IncludeAttachmentsCount", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_posts, "IncludeSenderName", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_posts, "IncludeImportance", "True")
            ' Posts reverse the email time defaults, with sent time on and received time off.
            SaveSetting(YSUtil_GetAppTitle(), m_section_posts, "IncludeSentTime", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_posts, "IncludeReceivedTime", "False")

            'Across
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "FolderCount", 0)
            ' The Across section repeats the email defaults key for key.
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "DuplicatesDelete", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "DuplicatesMove", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "IncludeSubject", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "IncludeBody", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "IncludeAttachmentsCount", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "IncludeSenderName", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "IncludeImportance", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "IncludeSentTime", "False")
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "IncludeReceivedTime", "True")
            SaveSetting(YSUtil_GetAppTitle(), m_section_across, "IncludeRecipientsName", "False")

        End If

    End Sub

End Class
