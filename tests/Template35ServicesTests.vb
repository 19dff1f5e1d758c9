Imports com.sap.bi.et.wad.WADBackend
Imports com.sap.bi.et.wad.pageobjects
Imports System.IO

Public Class Template35ServicesTests

    ''' <summary>
    ''' Loading with language E takes an edit lock, which TemplateIsLocked then reports. The loaded
    ''' template starts out known to the backend, not new, and not modified.
    ''' </summary>
    <Fact>
    Public Sub LoadTemplate_SetsTextAndTakesTheLock()
        TestSupport.LogOnFresh()
        Dim lTemplate As WebTemplate35 = WADBackendTemplate35Services.LoadTemplate35BW("ZT_SALES", "E", Nothing, "")
        Assert.Contains("ZQ_SALES", lTemplate.CurrentBestXML)
        Assert.Equal("Sales report", lTemplate.TxtLG)
        Assert.False(lTemplate.IsNew)
        Assert.True(lTemplate.BEKnown)
        Assert.False(lTemplate.IsModified)
        Assert.True(WADBackendTemplate35Services.TemplateIsLocked("ZT_SALES", "E"))
        ' With the two extra True arguments, the load yields a template whose IsNew flag is set,
        ' even though ZT_SALES exists on the server.
        Assert.True(WADBackendTemplate35Services.LoadTemplate35BW("ZT_SALES", "", Nothing, "", True, True).IsNew)
    End Sub

    <Fact>
    Public Sub LoadTemplate_UnknownNameGivesNothingAndAnError()
        TestSupport.LogOnFresh()
        Dim lTemplate As WebTemplate35 = Nothing
        ' LogOf captures console output, which is where the status error for the failed load
        ' appears; the function itself gives Nothing rather than throwing.
        Dim lLog As String = TestSupport.LogOf(Sub() lTemplate = WADBackendTemplate35Services.LoadTemplate35BW("ZT_NONE", "", Nothing, ""))
        Assert.Null(lTemplate)
        Assert.Contains("[status eError] Template could not be loaded", lLog)
    End Sub

    <Fact>
    Public Sub LoadTemplate_LockHeldByAnotherUserIsRefused()
        TestSupport.LogOnFresh()
        ' A DialogAnswer created before the call answers the next dialog with OK and records its
        ' caption. This lets the test check that the refusal of a template locked by someone else
        ' was shown in a dialog.
        Dim lAnswer As New DialogAnswer(Windows.Forms.DialogResult.OK)
        Assert.Null(WADBackendTemplate35Services.LoadTemplate35BW("ZT_LOCKED", "E", Nothing, ""))
        Assert.Equal("Load 3x Template", lAnswer.Caption)
    End Sub

    ''' <summary>
    ''' Has two providers and two items. In each pair, one name exists on the server (ZQ_SALES,
    ''' ZITEM_TABLE) and one does not (ZV_NONE, ZITEM_NONE). The tests below derive their variants
    ''' by string replacement on this text.
    ''' </summary>
    Private Const cMergeTemplate As String = "<html><body>" &
        "<dataprovider id='DP_1' type='query' name='ZQ_SALES'/><dataprovider id='DP_2' type='queryview' name='ZV_NONE'/>" &
        "<item name='TABLE_1'><libitem name='ZITEM_TABLE'/></item><item name='CHART_1'><libitem name='ZITEM_NONE'/></item></body></html>"

    <Fact>
    Public Sub Merge_ReportsMissingItemAndViewAndClearsTheProvider()
        TestSupport.LogOnFresh()
        Dim lTemplate As WebTemplate35 = TestSupport.Template("ZT_X", cMergeTemplate)
        Dim lErrors As New Collection
        ' Merge returns False when any reference is missing and adds one ParseErrorMsg per
        ' problem. The missing item is reported before the missing query view.
        Assert.False(WADBackendTemplate35Services.MergeTemplateBackEndInformationLoadItems(lTemplate, lErrors))
        Assert.Equal(2, lErrors.Count)
        Assert.Contains("Item 'ZITEM_NONE' does not exist", CType(lErrors(1), ParseErrorMsg).ErrorDetails)
        Assert.Contains("Query/View 'ZV_NONE' does not exist", CType(lErrors(2), ParseErrorMsg).ErrorDetails)
        ' The provider whose view does not exist has its technical name cleared to an empty
        ' string, while the known query keeps its name; the order follows the document.
        Assert.Equal({"ZQ_SALES", ""}, lTemplate.DataProvider.Select(Function(d) d.TechnicalName))
    End Sub

    <Fact>
    Public Sub Merge_AllPresentGivesTrue_NothingReferencedAsksNoServer()
        TestSupport.LogOnFresh()
        Dim lErrors As New Collection
        ' Replacing both unknown names and adding a view provider already marked
        ' viewinitialized='X' makes every reference resolvable, so the merge succeeds with no
        ' errors.
        Dim lPresent As WebTemplate35 = TestSupport.Template("ZT_X", cMergeTemplate.Replace("ZV_NONE", "ZV_SALES_2026").Replace("ZITEM_NONE", "ZITEM_CHART") _
            .Replace("<body>", "<body><dataprovider id='DP_3' type='queryview' name='ZV_SALES_2026' viewinitialized='X'/>"))
        Assert.True(WADBackendTemplate35Services.MergeTemplateBackEndInformationLoadItems(lPresent, lErrors))
        Assert.Equal(0, lErrors.Count)
        ' With the server disconnected, the next merge can only succeed if it sends no request for
        ' its single provider, which is marked viewinitialized='X' and is referenced by no item,
        ' even though ZQ_NONE does not exist.
        com.sap.bi.et.Communication.StandInServer.Disconnect()
        Dim lUnreferenced As WebTemplate35 = TestSupport.Template("ZT_X", "<html><dataprovider id='DP_1' type='query' name='ZQ_NONE' viewinitialized='X'/></html>")
        Assert.True(WADBackendTemplate35Services.MergeTemplateBackEndInformationLoadItems(lUnreferenced, lErrors))
    End Sub

    <Fact>
    Public Sub Merge_ReportsProvidersWithoutIdOrName_InAMessageBoxWithoutCollection()
        TestSupport.LogOnFresh()
        Dim lErrors As New Collection
        ' One provider lacks an id and the datasrction one lacks a name. Each gets its own
        ' message, in document order.
        Dim lTemplate As WebTemplate35 = TestSupport.Template("ZT_X", "<html><item name='T'><libitem name='ZITEM_TABLE'/></item>" &
            "<dataprovider type='query' name='ZQ_SALES'/><dataprovider id='DP_2' type='datasrction'/></html>")
        Assert.False(WADBackendTemplate35Services.MergeTemplateBackEndInformationLoadItems(lTemplate, lErrors))
        Assert.Equal({"Data provider name is missing.", "Infocube name is missing."}, lErrors.Cast(Of ParseErrorMsg).Select(Function(e) e.ErrorDetails))
        Dim lAnswer As New DialogAnswer(Windows.Forms.DialogResult.OK)
        ' Passing Nothing for the error collection makes the merge report problems in a message
        ' box instead. In that mode the result is True even though an item is missing.
        Dim lLog As String = TestSupport.LogOf(Sub() Assert.True(WADBackendTemplate35Services.MergeTemplateBackEndInformationLoadItems(
            TestSupport.Template("ZT_X", "<html><item name='T'><libitem name='ZITEM_NONE'/></item></html>"), Nothing)))
        Assert.Contains("[msgbox] Inconsistency in HTML source: " & vbNewLine & "Item 'ZITEM_NONE' does not exist", lLog)
    End Sub

    <Fact>
    Public Sub UploadTemplate_StoresTheFileOnTheServerAndInTheRole()
        TestSupport.LogOnFresh()
        Dim lFile As String = Path.GetTempFileName()
        File.WriteAllText(lFile, "<html><body><item name='T'/></body></html>")
        ' Uploading under a new name with a role stores the file's text as a template and also
        ' adds the template to that role's entries on the server.
        Assert.True(WADBackendTemplate35Services.UploadTemplate35(lFile, New WADObjectSaveContext("ZT_NEW", "New report", "ZROLE_STOCK", "", False)))
        Assert.Contains(com.sap.bi.et.Communication.StandInServer.Current.Roles.First(Function(r) r.ID = "ZROLE_STOCK").Entries, Function(o) o.TechName = "ZT_NEW")
        Dim lTemplate As WebTemplate35 = WADBackendTemplate35Services.LoadTemplate35BW("ZT_NEW", "", Nothing, "")
        Assert.Equal("New report", lTemplate.TxtLG)
        Assert.Contains("<item name=""T"" />", lTemplate.CurrentBestXML)
        ' The overload with True as its first argument accepts a name that already exists on the
        ' server.
        Assert.True(WADBackendTemplate35Services.UploadTemplate35(True, "ZT_SALES", "Sales", "", "", lFile))
    End Sub

    <Fact>
    Public Sub UploadTemplate_NewNameThatExistsIsRefused()
        TestSupport.LogOnFresh()
        Dim lFile As String = Path.GetTempFileName()
        Dim lAnswer As New DialogAnswer(Windows.Forms.DialogResult.OK)
        ' With False as the first argument, an existing name is refused. A Save Template dialog is
        ' shown, an error goes to the status log, and the stored ZT_SALES text is left as it was.
        Dim lLog As String = TestSupport.LogOf(Sub() Assert.False(WADBackendTemplate35Services.UploadTemplate35(False, "ZT_SALES", "Sales", "", "", lFile)))
        Assert.Equal("Save Template", lAnswer.Caption)
        Assert.Contains("[status eError] Template could not be uploaded", lLog)
        Assert.Contains("ZQ_SALES", WADBackendTemplate35Services.LoadTemplate35BW("ZT_SALES", "", Nothing, "").CurrentBestXML)
    End Sub

    <Fact>
    Public Sub TemplateIsLocked_TellsLocksWithoutKeepingOne()
        TestSupport.LogOnFresh()
        ' A lock held elsewhere reports True and a free template reports False. Asking twice shows
        ' that the check itself leaves no lock behind.
        Assert.True(WADBackendTemplate35Services.TemplateIsLocked("ZT_LOCKED", "E"))
        Assert.False(WADBackendTemplate35Services.TemplateIsLocked("ZT_SALES", "E"))
        Assert.False(WADBackendTemplate35Services.TemplateIsLocked("ZT_SALES", "E"))
    End Sub

    <Fact>
    Public Sub ReleaseLocks_FreesTheTemplatesLock()
        TestSupport.LogOnFresh()
        Dim lTemplate As WebTemplate35 = WADBackendTemplate35Services.LoadTemplate35BW("ZT_SALES", "E", Nothing, "")
        ' ReleaseLocks drops the lock taken by the language-E load above, so the following check
        ' finds the template free again.
        WADBackendTemplate35Services.ReleaseLocks(lTemplate, "E")
        Assert.False(WADBackendTemplate35Services.TemplateIsLocked("ZT_SALES", "E"))
    End Sub

End Class
