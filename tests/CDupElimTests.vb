''' <summary>
''' Drives the module as the host does: created by its ProgId, called through IModuleAPI, with its
''' log (standard output), its messages (standard error) and its stored settings read back.
''' </summary>
Public Class CDupElimTests
    Implements IDisposable

    ''' <summary>
    ''' Handed to YSStartup as the host engine; it needs no members because the module only keeps
    ''' the reference.
    ''' </summary>
    Private Class Engine
        Implements IEngineAPI
    End Class

    ''' <summary>
    ''' Field initializers run before the constructor body, so module1 is created before output is
    ''' redirected; xUnit builds a new instance, and so a new module, for each test.
    ''' </summary>
    Private ReadOnly log As New IO.StringWriter
    Private ReadOnly errors As New IO.StringWriter
    Private ReadOnly savedOut As IO.TextWriter = Console.Out
    Private ReadOnly savedError As IO.TextWriter = Console.Error
    ''' <summary>
    ''' Names the registry application under which SaveSetting and GetSetting keep the module's
    ''' settings.
    ''' </summary>
    Private ReadOnly app As String = YSUtil_GetAppTitle()
    Private ReadOnly module1 As IModuleAPI = CreateObject("CDupElim_NET.CDupElim")

    Public Sub New()
        Console.SetOut(log)
        Console.SetError(errors)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetOut(savedOut)
        Console.SetError(savedError)
    End Sub

    <Fact>
    Public Sub StartupLogsLocationAndRewritesAddInId()
        ' The stored AddInId of 7 is expected to read back as Key 32 after start-up.
        SaveSetting(app, "DupElim", "AddInId", "7")

        Assert.Equal(0, module1.YSStartup(New Engine))

        Assert.Contains("[DupElim] DupElim.YSStartup: Location: " & app, log.ToString())
        Assert.Equal("32", module1.Key)
        Assert.Equal("", errors.ToString())
    End Sub

    <Fact>
    Public Sub StartupWithAnObjectThatIsNoEngineShowsTheErrorAndReturnsZero()
        ' A plain Object is not an IEngineAPI; the module still returns 0 and reports the error
        ' through the message box, which writes to standard error.
        Assert.Equal(0, module1.YSStartup(New Object))

        Assert.Contains("DupElim.Startup: Error occurred.", errors.ToString())
    End Sub

    <Fact>
    Public Sub FirstExplorerOpenWritesDefaultsOnce()
        ' DeleteSetting raises an error when the section is missing, so it is saved first.
        SaveSetting(app, "DupElim", "MaxDuplicates", "0")
        DeleteSetting(app, "DupElim")

        module1.YSExplorerOpen(Nothing)

        Assert.Equal("1000", GetSetting(app, "DupElim", "MaxDuplicates"))
        Assert.Equal("True", GetSetting(app, "DuplicateEliminatorPosts", "IncludeSentTime"))
        Assert.Equal("False", GetSetting(app, "DuplicateEliminatorEmails", "IncludeSentTime"))

        ' A value changed after the defaults are written must survive a second open.
        SaveSetting(app, "DuplicateEliminatorPosts", "IncludeSentTime", "False")
        module1.YSExplorerOpen(Nothing)

        Assert.Equal("False", GetSetting(app, "DuplicateEliminatorPosts", "IncludeSentTime"))
    End Sub

    <Fact>
    Public Sub LicenceQueryStopsAtTheProductsFileAndAnswersFalseBehindTheRefusingLicence()
        Dim folder As String = IO.Path.GetDirectoryName(module1.GetType().Assembly.Location)
        ' CFileList sorts names ordinally, so a.lic is checked before b.lic; its first line names
        ' the product, so the search stops there.
        IO.File.WriteAllText(IO.Path.Combine(folder, "a.lic"), "Duplicate Tasks Eliminator" & vbCrLf)
        IO.File.WriteAllText(IO.Path.Combine(folder, "b.lic"), "Not a product")
        Try
            Assert.Equal("False", module1.YSSendMessage("DuplicateEliminatorTasks"))
            Assert.Contains("Found 2 candidates", log.ToString())
            Assert.Contains("Checking a.lic", log.ToString())
            Assert.DoesNotContain("Checking b.lic", log.ToString())

            ' Neither the empty nor the unknown section matches a.lic, so the scan goes on to
            ' b.lic.
            For Each section As String In {"", "Unknown"}
                log.GetStringBuilder().Clear()
                Assert.Equal("False", module1.YSSendMessage(section))
                Assert.Contains("Checking b.lic", log.ToString())
            Next
            Assert.Equal("", errors.ToString())
        Finally
            IO.File.Delete(IO.Path.Combine(folder, "a.lic"))
            IO.File.Delete(IO.Path.Combine(folder, "b.lic"))
        End Try
    End Sub

    <Fact>
    Public Sub ShutdownCleansUpMapiAndLogsUnderTheModulesSection()
        Assert.Equal(0, module1.YSShutdown())

        Assert.Contains("[DupElim] Shutdown: DupElim is stopping", log.ToString())
        Assert.Equal("", errors.ToString())
    End Sub

End Class
