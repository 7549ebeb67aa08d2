' Stand-in for the host's ElnetoShared library: the host program's title, message boxes, the log
' and file listing, with only the members that CDupElim calls.
Namespace ElnetoShared

    Public Class CYSUtil

        ''' <summary>
        ''' The title of the running program that hosts the module.
        ''' </summary>
        Public Shared Function YSUtil_GetAppTitle() As String
            Return IO.Path.GetFileNameWithoutExtension(AppDomain.CurrentDomain.FriendlyName)
        End Function

        ''' <summary>
        ''' Shows the message on standard error, so that no dialog can stop a run.
        ''' </summary>
        Public Shared Sub YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "")
            Console.Error.WriteLine(title & ": " & prompt)
        End Sub

    End Class

    ''' <summary>
    ''' Writes each message as one line on standard output.
    ''' </summary>
    Public Class CLog

        Public Sub SaveMessage(ByVal section As String, ByVal functionName As String, ByVal msg As String)
            Console.WriteLine("[" & section & "] " & functionName & ": " & msg)
        End Sub

    End Class

    ''' <summary>
    ''' The files in FolderName that match FileNameMask, by name in name order, counted from 1.
    ''' </summary>
    Public Class CFileList

        Public Property FileNameMask As String
        Public Property FolderName As String

        Private Function Names() As String()
            Dim found As String() = IO.Directory.GetFiles(FolderName, FileNameMask)
            For i As Integer = 0 To found.Length - 1
                found(i) = IO.Path.GetFileName(found(i))
            Next
            Array.Sort(found, StringComparer.Ordinal)
            Return found
        End Function

        Public ReadOnly Property FileCount() As Integer
            Get
                Return Names().Length
            End Get
        End Property

        Public ReadOnly Property FileName(ByVal index As Integer) As String
            Get
                Return Names()(index - 1)
            End Get
        End Property

    End Class

End Namespace
