''' <summary>
''' Holds the shared names and constants the add-in uses: the main settings and log section, the
''' displayed name, product indexes 0 to 7 with 8 as their count, and one registry section per
''' product whose strings double as license keys in CDupElim.
''' </summary>
Module Globals

    'PUBLIC CONSTANTS
    Public Const m_section_main As String = "DupElim"
    Public Const m_friendlyName As String = "Eliminate Duplicates"
    Public Const m_emailIndex As Int16 = 0
    Public Const m_contactsIndex As Int16 = 1
    Public Const m_appointmentsIndex As Int16 = 2
    Public Const m_tasksIndex As Int16 = 3
    Public Const m_notesIndex As Int16 = 4
    Public Const m_journalsIndex As Int16 = 5
    Public Const m_postsIndex As Int16 = 6
    Public Const m_acrossIndex As Int16 = 7
    Public Const m_totalIndex As Int16 = 8

    Public Const m_section_bundle As String = "DuplicateEliminatorBundle"
    Public Const m_section_email As String = "DuplicateEliminatorEmails"
    Public Const m_section_contacts As String = "DuplicateEliminatorContacts"
    Public Const m_section_appointments As String = "DuplicateEliminatorAppointments"
    Public Const m_section_tasks As String = "DuplicateEliminatorTasks"
    Public Const m_section_notes As String = "DuplicateEliminatorNotes"
    Public Const m_section_journals As String = "DuplicateEliminatorJournals"
    Public Const m_section_posts As String = "DuplicateEliminatorPosts"
    Public Const m_section_across As String = "DuplicateEliminatorAcross"

    ''' <summary>
    ''' m_section is mutable and is the tag that WriteToLog and YSShutdown put on log entries. It
    ''' starts as the main section name.
    ''' </summary>
    Public m_section As String = m_section_main
    Public Const m_demoLimit As Integer = 10

    'PUBLIC VARIABLES
    Public m_everyOccurrence As Integer

End Module
