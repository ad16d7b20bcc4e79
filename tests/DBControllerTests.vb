Imports System.IO
Imports System.IO.Compression
Imports DBController
Imports Xunit

''' <summary>
''' DBController's jobs as the Generator calls them, on the GeneratorData.xml copied beside the
''' tests.
''' </summary>
Public Class DBControllerTests

    ''' <summary>
    ''' If the login fails, Assert.True throws and ends the calling test, so callers never receive
    ''' an unfilled requester.
    ''' </summary>
    Private Shared Function LogIn(enmLanguage As clsEnums.enmLanguage) As clsRequester
        Dim objRequester As clsRequester = Nothing
        Assert.True(ccSecurity.LogInByNamePwd("VGWPF", "PLACEHOLDER_ENCRYPTED_PASSWORD", enmLanguage, objRequester, Nothing, "").isOK)
        Return objRequester
    End Function

#Region "Start and login"
    <Fact>
    Public Sub StartUp_LogsInWithTheStoredSettings()
        Dim strStatus As String = ""
        ' The status comes back through the ByRef argument. Only its "ok;" prefix is checked.
        Dim strUser As String = MyController.GetConfigValueFromApplicationSetting("VGWPF", strStatus)
        Assert.StartsWith("ok;", strStatus)
        ' Resetting the status keeps the next check from passing on the status left by the first
        ' call.
        strStatus = ""
        Dim strPassword As String = MyController.GetConfigValueFromApplicationSetting("PLACEHOLDER_ENCRYPTED_PASSWORD", strStatus)
        Assert.StartsWith("ok;", strStatus)
        ' The password reaches LogInByNamePwd unchanged, so it must equal the Pwd column text
        ' exactly. The user name is matched ignoring case.
        Assert.Equal("PLACEHOLDER_ENCRYPTED_PASSWORD", strPassword)

        Dim objRequester As clsRequester = Nothing
        ' TranslateEnmLanguage("en") finds the Language row and casts its ID. The UILang assert
        ' therefore needs that row's ID to be 1, the value of English.
        Dim objFault As clsFault = ccSecurity.LogInByNamePwd(strUser, strPassword, clsEnums.TranslateEnmLanguage("en"), objRequester, Nothing, "")
        Assert.True(objFault.isOK)
        Assert.Equal("VGWPF", objRequester.UserName)
        Assert.Equal(clsEnums.enmLanguage.English, objRequester.UILang)
    End Sub

    <Fact>
    Public Sub LogIn_FailsWithAFaultThatSaysWhy()
        ' The three cases are a wrong password, an unknown user and an empty password. All three
        ' take the same branch, because LogInByNamePwd does not tell a missing user from a wrong
        ' password.
        For Each astrLogin As String() In {New String() {"VGWPF", "wrong"}, New String() {"nobody", "PLACEHOLDER_ENCRYPTED_PASSWORD"}, New String() {"VGWPF", ""}}
            Dim objRequester As clsRequester = Nothing
            Dim objFault As clsFault = ccSecurity.LogInByNamePwd(astrLogin(0), astrLogin(1), clsEnums.enmLanguage.English, objRequester, Nothing, "")
            Assert.False(objFault.isOK)
            ' StringForMessageBox starts with Message, so this finds the "or wrong password."
            ' wording of the fault.
            Assert.Contains("wrong password", objFault.StringForMessageBox)
            ' rRequester is assigned only on success, so the Nothing passed in stays Nothing.
            Assert.Null(objRequester)
        Next
    End Sub

    <Fact>
    Public Sub EmptySetting_GivesAnErrorStatus()
        ' The status starts as "ok;", so the check below fails unless the call overwrites it.
        Dim strStatus As String = "ok;"
        Assert.Equal("", MyController.GetConfigValueFromApplicationSetting("", strStatus))
        Assert.False(strStatus.StartsWith("ok;", StringComparison.OrdinalIgnoreCase))
    End Sub

    <Fact>
    Public Sub AppSettingAndPictureFolder_ComeFromTheProgram()
        Assert.Equal("N", MyController.GetConfigValueFromAppSetting("SyroTraerator.PL"))
        ' An absent key gives Nothing rather than "", so a missing key can be told from an empty
        ' value.
        Assert.Null(MyController.GetConfigValueFromAppSetting("NoSuchKey"))
        ' Helpers.GetDrawingsLocation compares it with the program's folder & "\images\".
        Assert.Equal(Path.GetDirectoryName(GetType(MyController).Assembly.Location) & "\images\", MyController.PictureRootFolder)
    End Sub
#End Region

#Region "UI texts and entities"
    <Fact>
    Public Sub UIText_InTheSecondLanguage_AndEmptyWhenThereIsNone()
        Dim objGerman As clsRequester = LogIn(clsEnums.enmLanguage.German)
        ' A UIText row must match Category, Text and the language ID all at once; for German the
        ' ID is "2". Each of the next three asserts changes one of the three and gets "".
        Assert.Equal("Alle", ccHelper.GetLocalizedUIText("UserText", "All", Nothing, objGerman))
        Assert.Equal("", ccHelper.GetLocalizedUIText("UserText", "No such text", Nothing, objGerman))
        Assert.Equal("", ccHelper.GetLocalizedUIText("OtherCategory", "All", Nothing, objGerman))
        Assert.Equal("", ccHelper.GetLocalizedUIText("UserText", "All", Nothing, LogIn(clsEnums.enmLanguage.English)))
    End Sub

    <Fact>
    Public Sub HelpEntities_HoldTheMenuTree()
        Dim objCol As clsUIEntityCol = Nothing
        GenLogic.GenLogicHelper.GetUIEntitiesByPrefix("Settings.Help", objCol, LogIn(clsEnums.enmLanguage.English), False)
        ' The menu's own query: the entries of one designation that have a link, by Instance.
        Dim fncChildren = Function(strDesignation As String) (From s In objCol Where s.Designation = strDesignation AndAlso Not String.IsNullOrEmpty(s.Link) Order By s.Instance).ToList()

        ' Root entries are those whose designation is exactly "Settings.Help.1", ordered by
        ' Instance. Entries without a link are dropped.
        Dim objRoot = fncChildren("Settings.Help.1")
        Assert.Equal({"Getting started", "About"}, objRoot.Select(Function(s) s.TextLocalized))
        Assert.Equal("help/About.html", objRoot(1).LinkLocalized)
        Assert.Contains("newsection", objRoot(1).ExtraInfo)
        ' The submenu's designation is the parent's plus "." and the parent's Instance. For
        ' example, Instance 1 gives "Settings.Help.1.1".
        Dim objSub = fncChildren("Settings.Help.1." & objRoot(0).Instance.ToString())
        Assert.Equal(2, objSub.Count)
        ' The flags are found by substring, so an ExtraInfo may hold other words besides
        ' "disabled" or "newsection".
        Assert.Contains("disabled", objSub(1).ExtraInfo)
        ' clsUIEntity starts ExtraInfo at "". This checks that loading left no entity with Nothing
        ' there.
        Assert.All(objCol, Sub(s) Assert.NotNull(s.ExtraInfo))
        ' No entry that has a link sits under "Settings.Help.1.2". Entries there without a link
        ' would still pass, since fncChildren drops them.
        Assert.Empty(fncChildren("Settings.Help.1.2"))
    End Sub

    <Fact>
    Public Sub UIEntities_AreLocalizedWithTheBaseAsFallback()
        Dim objGerman As clsRequester = LogIn(clsEnums.enmLanguage.German)
        Dim objCol As clsUIEntityCol = Nothing
        GenLogic.GenLogicHelper.GetUIEntities("HeaderBottomBanner", objCol, objGerman, False)
        ' The text is translated to German, but LinkLocalized is still "Menu". A language without
        ' a link of its own therefore still gives one.
        Assert.Equal("Einstellungen", objCol(0).TextLocalized)
        Assert.Equal("Menu", objCol(0).LinkLocalized)
        Assert.StartsWith("<ExtraInfo>", objCol(0).ExtraInfo)
        GenLogic.GenLogicHelper.GetUIEntities("HeaderTopBanner", objCol, objGerman, False)
        ' GetUIEntities refills objCol through ByRef, so objCol(0) now belongs to the top banner.
        Assert.Equal("LogoCompany.png", objCol(0).FileNameLocalized)

        Dim objEntity As clsUIEntity = Nothing
        ' GetUIEntity reports a missing designation or instance as a fault instead of throwing.
        Assert.True(GenLogic.GenLogicHelper.GetUIEntity("Generator.MainTitle", 0, objEntity, objGerman, False).isOK)
        Assert.Equal("Generator", objEntity.TextLocalized)
        Assert.False(GenLogic.GenLogicHelper.GetUIEntity("Generator.MainTitle", 1, objEntity, objGerman, False).isOK)
        ' After the fault, objEntity no longer holds the earlier "Generator" text; its
        ' TextLocalized is "".
        Assert.Equal("", objEntity.TextLocalized)
    End Sub
#End Region

#Region "Language"
    <Fact>
    Public Sub Language_RoundTripsThroughTheSavedSetting()
        Dim objRequester As clsRequester = LogIn(clsEnums.enmLanguage.English)
        Dim objProcess As New GenLogic.Process(clsEnums.enmOperator.Solrotor, objRequester)
        ' FindByKey compares Key = pKey as Objects, so the enmLanguage value from
        ' TranslateEnmLanguage finds its member. Key.ToString() then gives the enum name, such as
        ' "English".
        Dim objLanguages As clsComboList = objProcess.LanguageList
        ' The menu selects the saved language (default "en"), saves its Key.ToString() and reads the
        ' culture back by that code.
        Assert.Equal("English", objLanguages.FindByKey(clsEnums.TranslateEnmLanguage("en")).Key.ToString())
        ' With more than one language, the loop below checks more than the default. For the
        ' Contains check, a second read of LanguageList must hold the very same member objects,
        ' because clsComboListMember has no Equals of its own.
        Assert.True(objLanguages.Count > 1)
        ' The menu's ComboBox shows a second read of the list: the member found must be one of its items.
        Assert.Contains(objLanguages.FindByKey(clsEnums.TranslateEnmLanguage("en")), objProcess.LanguageList)
        For Each objMember As clsComboListMember In objLanguages
            Dim strSaved As String = objMember.Key.ToString()
            ' The saved text is an enum name such as "German". TranslateEnmLanguage finds it
            ' through the Name column, so every name must be in the Language table for the round
            ' trip to work.
            Assert.Same(objMember, objLanguages.FindByKey(clsEnums.TranslateEnmLanguage(strSaved)))
            Dim objLanguage As New csLanguage
            ' GetByCode also accepts the name. The Culture check fails for any row without a
            ' Culture, since csLanguage then leaves it at "".
            Assert.True(objLanguage.GetByCode(strSaved, objRequester).isOK)
            Assert.NotEqual("", objLanguage.Culture)
        Next
        Dim objGerman As New csLanguage
        ' The fault from GetByCode is not checked here. A miss would still fail the next assert,
        ' because Culture would stay "".
        objGerman.GetByCode("de", objRequester)
        Assert.Equal("de-DE", objGerman.Culture)
    End Sub

    <Fact>
    Public Sub Language_UnknownCode_GivesAFault()
        ' An unknown code faults in GetByCode but falls back to English in TranslateEnmLanguage.
        ' GetByCode never uses its requester, so Nothing does no harm.
        Assert.False(New csLanguage().GetByCode("xx", Nothing).isOK)
        Assert.Equal(clsEnums.enmLanguage.English, clsEnums.TranslateEnmLanguage("xx"))
    End Sub
#End Region

#Region "Logs and help"
    <Fact>
    Public Sub Log_AppendsMessagesAndExceptions()
        Dim strLog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DBControllerTests.log")
        ' The log is deleted first so that only this test's lines are read. The product name gives
        ' the file name DBControllerTests.log.
        File.Delete(strLog)
        Tools.LogToTextFile.WriteMessage("first", "DBControllerTests")
        Tools.LogToTextFile.WriteException("second", New InvalidOperationException("boom"), "DBControllerTests")
        Dim strText As String = File.ReadAllText(strLog)
        ' Both calls append to the same file in call order. The exception's ToString supplies
        ' "InvalidOperationException: boom".
        Assert.True(strText.IndexOf("first") < strText.IndexOf("second"))
        Assert.Contains("InvalidOperationException: boom", strText)
        File.Delete(strLog)
    End Sub

    <Fact>
    Public Sub UnZipUpdateFolder_UnpacksOverTheHelpAndRemovesTheArchive()
        ' A new folder for each run keeps leftovers from earlier runs out of the test.
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "DBCHelp_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strDir)
        File.WriteAllText(Path.Combine(strDir, "Intro.html"), "old")
        Using objZip As ZipArchive = ZipFile.Open(Path.Combine(strDir, "Update.zip"), ZipArchiveMode.Create)
            ' "img/" ends in a slash, so its entry Name is "". UnZipUpdateFolder only creates that
            ' folder, and the "new" written into the entry is not extracted.
            For Each strName As String In {"Intro.html", "img/", "img/a.png"}
                Using objWriter As New StreamWriter(objZip.CreateEntry(strName).Open())
                    objWriter.Write("new")
                End Using
            Next
        End Using
        ' Path.Combine joins the entry names to the folder with or without the trailing separator.
        ccHelper.UnZipUpdateFolder(strDir & Path.DirectorySeparatorChar)
        ' ExtractToFile overwrites, so the old Intro.html now reads "new".
        Assert.Equal("new", File.ReadAllText(Path.Combine(strDir, "Intro.html")))
        Assert.True(File.Exists(Path.Combine(strDir, "img", "a.png")))
        ' Each archive is deleted once all its entries are unpacked.
        Assert.False(File.Exists(Path.Combine(strDir, "Update.zip")))
        ' Deleting the folder sets up the next call, which must return at the Directory.Exists
        ' check instead of throwing.
        Directory.Delete(strDir, True)
        ' A program without a help folder starts all the same.
        ccHelper.UnZipUpdateFolder(strDir)
    End Sub
#End Region

#Region "Enums and lists"
    <Fact>
    Public Sub Enums_GiveBothNamesOfOneThingOneValue()
        ' Two names with one value are the same enum value, so Assert.Equal cannot tell them
        ' apart.
        Assert.Equal(clsEnums.enmPrivateLabel.Jalrelix, clsEnums.enmPrivateLabel.Generator)
        Assert.Equal(clsEnums.enmPrivateLabel.Lanvirio, clsEnums.enmPrivateLabel.Zalritro)
        Assert.Equal(clsEnums.enmTask.Summary, clsEnums.enmTask.Execution)
        Assert.Equal(clsEnums.enmOperator.Solrotor, clsEnums.enmOperator.Internal)
        ' The folder name of a label with two names.
        Assert.Equal("Jalrelix", clsEnums.enmPrivateLabel.Generator.FastToString())
        ' ToString on a value with two names is not bound to either name, so FastToString names
        ' Lanvirio and Jalrelix explicitly. Value 2 always gives "Lanvirio".
        Assert.Equal("Lanvirio", clsEnums.enmPrivateLabel.Zalritro.FastToString())
        ' The settings' default "Metric" parses to a set (non-zero) measuring system.
        Dim enmMeasuringSystem As clsEnums.enmMeasuringSystem = Nothing
        ' TryParse gives Metric = 1. The non-zero check matters because 0 means unset and is the
        ' default of enmMeasuringSystem.
        Assert.True([Enum].TryParse("Metric", enmMeasuringSystem))
        Assert.NotEqual(0, CInt(enmMeasuringSystem))
    End Sub

    <Fact>
    Public Sub Alternatives_SortInPlaceAndFindByID()
        ' IDs 1 and 3 share SortOrder 2. The expected order 2, 1, 3 checks that SortBySortOrder
        ' keeps equal keys in their earlier order.
        Dim objCol As New clsAlternativeCol From {
            New clsAlternative With {.ID = 1, .SortOrder = 2},
            New clsAlternative With {.ID = 2, .SortOrder = 1},
            New clsAlternative With {.ID = 3, .SortOrder = 2}}
        objCol.SortBySortOrder()
        Assert.Equal({2, 1, 3}, objCol.Select(Function(a) a.ID))
        ' The same object is found after the in-place sort. An unknown ID gives Nothing from
        ' List.Find.
        Assert.Same(objCol(2), objCol.FindByID(3))
        Assert.Null(objCol.FindByID(4))
    End Sub

    <Fact>
    Public Sub GridData_FiltersIntoNewTablesAsTheTTGridDoes()
        Dim objTable As New DataTableEnhanced
        objTable.AddColumn("Key", "Key", GetType(Integer), pIsKey:=True)
        objTable.AddColumn("Pitch", "Pitch", pIsFilter:=True)
        ' Row values go in column order, Key first and then Pitch.
        objTable.Rows.Add(1, "1.5")
        objTable.Rows.Add(2, "2.0")
        ' Pitch holds text, so the filter compares with the quoted string '2.0' rather than a
        ' number.
        Dim objView As New DataView(objTable) With {.RowFilter = "Pitch = '2.0'"}
        ' The filter lists copy the visible rows with DataView.ToTable.
        Assert.Equal(1, objView.ToTable().Rows.Count)
    End Sub
#End Region

End Class
