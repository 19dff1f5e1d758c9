Imports System.IO
Imports System.Windows.Forms
Imports com.sap.bi.et.wad.WADBackend
Imports com.sap.bi.et.wad.pageobjects
Imports com.sap.bi.et.wad.wadconst
Imports PSR = com.sap.bi.et.wad.wadconst.GlobalConst.PromptSaveTemplateResult

Public Class UIServicesTests

    ''' <summary>
    ''' Finds the technical-name text box on a save or naming dialog handed to a DialogAnswer
    ''' callback.
    ''' </summary>
    Private Shared Function Name(ByVal iForm As Form) As TextBox
        Return DialogAnswer.Find(Of TextBox)(iForm, "txtTechName")
    End Function

    ''' <summary>
    ''' Reads a template back from the server, so that tests can compare the stored text with what
    ''' they saved.
    ''' </summary>
    Private Shared Function Loaded(ByVal iTechName As String) As WebTemplate35
        Return WADBackendTemplate35Services.LoadTemplate35BW(iTechName, "", Nothing, "")
    End Function

    <Fact>
    Public Sub DoUploadTemplate_UploadsThePickedFileUnderTheChosenName()
        TestSupport.LogOnFresh()
        Dim lFile As String = Path.Combine(Path.GetTempPath(), "wad-upload-test.htm")
        File.WriteAllText(lFile, "<html><body>uploaded</body></html>")
        Dim lSave As DialogAnswer = Nothing
        Try
            ' The callback fills the file path into the open dialog's second combo box, arms the
            ' answer for the save dialog that follows, and then clicks Open. Creating lSave inside
            ' the callback makes it apply to that later dialog rather than to the open dialog
            ' itself.
            Dim lOpen As New DialogAnswer(DialogResult.OK,
                Sub(f)
                    DialogAnswer.AllControls(f).OfType(Of ComboBox)().ElementAt(1).Text = lFile
                    lSave = New DialogAnswer(DialogResult.OK, Sub(s) Name(s).Text = "ZT_UPLOADED")
                    DialogAnswer.AllControls(f).OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                End Sub)
            ' Chains the two dialogs, choosing a file and then saving under a name, and uploads
            ' the file's text unchanged under that name.
            WADBackendUIServices.DoUploadTemplate(Nothing)
            Assert.Equal("Upload file to server...", lOpen.Caption)
            Assert.Equal("Save Template", lSave.Caption)
            Assert.Equal("<html><body>uploaded</body></html>", Loaded("ZT_UPLOADED").CurrentBestXML)
        Finally
            File.Delete(lFile)
        End Try
    End Sub

    <Fact>
    Public Sub UploadTemplateFromFile_SetsTheNameOrIsCancelled()
        TestSupport.LogOnFresh()
        Dim lFile As String = Path.GetTempFileName()
        File.WriteAllText(lFile, "<html><body>file</body></html>")
        Try
            Dim lName As String = ""
            Dim lAnswer As New DialogAnswer(DialogResult.OK, Sub(f) Name(f).Text = "ZT_FROMFILE")
            ' On OK, the chosen name is returned through the ByRef name argument and the file is
            ' uploaded under it.
            Assert.True(WADBackendUIServices.DoUI_UploadTemplateFromFile_OS(lFile, lName, Nothing))
            Assert.Equal("ZT_FROMFILE", lName)
            Assert.Equal("<html><body>file</body></html>", Loaded("ZT_FROMFILE").CurrentBestXML)
            lAnswer = New DialogAnswer(DialogResult.Cancel)
            lName = "ZT_KEPT"
            ' On Cancel, the function returns False and leaves the caller's name variable
            ' untouched.
            Assert.False(WADBackendUIServices.DoUI_UploadTemplateFromFile_OS(lFile, lName, Nothing))
            Assert.Equal("ZT_KEPT", lName)
        Finally
            File.Delete(lFile)
        End Try
    End Sub

    <Fact>
    Public Sub PromptSave_AsksOnlyForChangesAndSavesOnYes()
        TestSupport.LogOnFresh()
        Dim lTemplate As WebTemplate35 = Loaded("ZT_SALES")
        Dim lResult As PSR
        ' A freshly loaded template is unmodified, so PromptSaveTemplateIfNecessary returns
        ' NOCHANGES without any message box, whereas PromptSaveTemplateAlways asks regardless.
        Assert.DoesNotContain("[msgbox]", TestSupport.LogOf(Sub() lResult = WADBackendUIServices.PromptSaveTemplateIfNecessary(lTemplate)))
        Assert.Equal(PSR.NOCHANGES, lResult)
        Dim lAnswer As New DialogAnswer(DialogResult.No)
        Assert.Equal(PSR.NO, WADBackendUIServices.PromptSaveTemplateAlways(lTemplate))
        ' Changing the document text marks the template modified. Each later call therefore asks,
        ' quoting the long text and technical name, and maps No, Cancel and Yes to the matching
        ' result.
        lTemplate.SetDocumentText("<html><body>changed</body></html>")
        lAnswer = New DialogAnswer(DialogResult.No)
        Dim lLog As String = TestSupport.LogOf(Sub() lResult = WADBackendUIServices.PromptSaveTemplateIfNecessary(lTemplate))
        Assert.Equal(PSR.NO, lResult)
        Assert.Contains("[msgbox] Do you want to save changes to Web Template 'Sales report (ZT_SALES)'? -> No", lLog)
        lAnswer = New DialogAnswer(DialogResult.Cancel)
        Assert.Equal(PSR.CANCELED, WADBackendUIServices.PromptSaveTemplateIfNecessary(lTemplate))
        lAnswer = New DialogAnswer(DialogResult.Yes)
        ' Yes saves the template, which clears its modified flag.
        Assert.Equal(PSR.YES, WADBackendUIServices.PromptSaveTemplateIfNecessary(lTemplate))
        Assert.False(lTemplate.IsModified)
    End Sub

    <Fact>
    Public Sub PromptSave_YesWithInvalidXmlFails()
        TestSupport.LogOnFresh()
        Dim lAnswer As New DialogAnswer(DialogResult.Yes)
        ' The unclosed body makes the text invalid XML, so a Yes answer ends in YES_SAVEFAILED
        ' instead of a saved template.
        Assert.Equal(PSR.YES_SAVEFAILED, WADBackendUIServices.PromptSaveTemplateIfNecessary(TestSupport.Template("ZT_SALES", "<html><body>")))
    End Sub

    <Fact>
    Public Sub DoSaveTemplateInt_SavesANewTemplateUnderABtmpName()
        TestSupport.LogOnFresh()
        ' A new template with no name gets a generated BTMP name pre-filled in the save dialog;
        ' the callback only reads it, and OK accepts it as offered.
        Dim lTemplate As WebTemplate35 = WebTemplate35.CreateNewTemplate(True, "", "")
        lTemplate.SetDocumentText("<html><body>new</body></html>")
        Dim lName As String = Nothing
        Dim lAnswer As New DialogAnswer(DialogResult.OK, Sub(f) lName = Name(f).Text)
        ' After a successful save, the template carries the chosen name and is no longer new,
        ' modified, or out of step with its stored XML.
        Assert.True(WADBackendUIServices.DoSaveTemplateInt(lTemplate, False, Nothing))
        Assert.Matches("^BTMP_\d{8}_\d{6}$", lName)
        Assert.Equal(lName, lTemplate.TechName)
        Assert.False(lTemplate.IsNew)
        Assert.False(lTemplate.IsModified)
        Assert.False(lTemplate.isStoredXmlHasChanged())
        Assert.Equal(lTemplate.CurrentBestXML, Loaded(lName).CurrentBestXML)
    End Sub

    <Fact>
    Public Sub DoSaveTemplateInt_SaveAsAndPlainSave()
        TestSupport.LogOnFresh()
        Dim lTemplate As WebTemplate35 = Loaded("ZT_SALES")
        lTemplate.SetDocumentText("<html><body>plain</body></html>")
        ' A plain save of an existing template runs with no dialog answer armed and writes under
        ' the current name.
        Assert.True(WADBackendUIServices.DoSaveTemplateInt(lTemplate, False, Nothing))
        Assert.False(lTemplate.IsModified)
        Assert.Equal("<html><body>plain</body></html>", Loaded("ZT_SALES").CurrentBestXML)
        lTemplate.SetDocumentText("<html><body>copy</body></html>")
        Dim lAnswer As New DialogAnswer(DialogResult.OK, Sub(f) Name(f).Text = "ZT_COPY")
        ' Save as (True) asks for a name, stores the current text under it, and renames the
        ' template in memory. The old name keeps the text saved before.
        Assert.True(WADBackendUIServices.DoSaveTemplateInt(lTemplate, True, Nothing))
        Assert.Equal("ZT_COPY", lTemplate.TechName)
        Assert.Equal("<html><body>copy</body></html>", Loaded("ZT_COPY").CurrentBestXML)
        Assert.Equal("<html><body>plain</body></html>", Loaded("ZT_SALES").CurrentBestXML)
    End Sub

    <Fact>
    Public Sub DoSaveTemplateInt_InvalidXmlOrCancelDoesNotSave()
        TestSupport.LogOnFresh()
        Dim lTemplate As WebTemplate35 = WebTemplate35.CreateNewTemplate(True, "", "")
        lTemplate.SetDocumentText("<html><body>")
        ' Invalid XML makes the save return False with no dialog answer armed. A valid text whose
        ' name prompt is cancelled also returns False, and the template stays new and modified.
        Assert.False(WADBackendUIServices.DoSaveTemplateInt(lTemplate, False, Nothing))
        lTemplate.SetDocumentText("<html><body/></html>")
        Dim lAnswer As New DialogAnswer(DialogResult.Cancel)
        Assert.False(WADBackendUIServices.DoSaveTemplateInt(lTemplate, False, Nothing))
        Assert.True(lTemplate.IsModified)
        Assert.True(lTemplate.IsNew)
    End Sub

    <Fact>
    Public Sub UniqueNameWithDate_IsDatedDistinctAndAtMost40Long()
        ' The name is the prefix, an underscore, and a yyyyMMdd_HHmmss stamp; for example, BTMP
        ' plus 1 plus 15 gives 20 characters. The parsed stamp must lie between one minute before
        ' and ten minutes after the current UTC time.
        Dim lFirst As String = WADBackendUIServices.UniqueNameWithDate("BTMP")
        Assert.Matches("^BTMP_\d{8}_\d{6}$", lFirst)
        Dim lDate As Date = Date.ParseExact(lFirst.Substring(5), "yyyyMMdd_HHmmss", Nothing)
        Assert.InRange((lDate - Date.UtcNow).TotalMinutes, -1, 10)
        ' Two calls made right after each other still give different names.
        Assert.NotEqual(lFirst, WADBackendUIServices.UniqueNameWithDate("BTMP"))
        ' The result is capped at 40 characters: a 30-character prefix is cut to 24, so that 24 +
        ' 1 + 15 = 40.
        Dim lLong As String = WADBackendUIServices.UniqueNameWithDate(New String("X"c, 30))
        Assert.Equal(40, lLong.Length)
        Assert.StartsWith(New String("X"c, 24) & "_", lLong)
    End Sub

    <Fact>
    Public Sub HandleGetDocHTMLError_ShowsTheMessageAndLogsTheClose()
        Dim lTemplate As WebTemplate35 = TestSupport.Template("ZT_SALES", "<html/>")
        Dim lAnswer As New DialogAnswer(DialogResult.OK)
        ' The shared overload taking WebTemplate and the instance overload taking IWebTemplate
        ' should each show the same message box and log the same close line, so each line is
        ' expected exactly twice in the combined log.
        Dim lLog As String = TestSupport.LogOf(Sub() WADBackendUIServices.HandleGetDocHTMLError(CType(lTemplate, WebTemplate)))
        lAnswer = New DialogAnswer(DialogResult.OK)
        lLog &= TestSupport.LogOf(Sub() Call New WADBackendUIServices().HandleGetDocHTMLError(CType(lTemplate, IWebTemplate)))
        For Each lLine In {"[msgbox] An internal error occurred when parsing the template's HTML code.", "Template 'ZT_SALES'closed because HTML could not be read"}
            ' Splitting on a text that occurs n times yields n + 1 pieces; for example, two
            ' occurrences give three pieces, and minus one gives back 2.
            Assert.Equal(2, lLog.Split({lLine}, StringSplitOptions.None).Length - 1)
        Next
    End Sub

    <Fact>
    Public Sub PromptDelete_YesNoAndNothing()
        Dim lTemplate As WebTemplate35 = TestSupport.Template("ZT_SALES", "<html><item name=""TABLE_1""/></html>")
        Dim lAnswer As New DialogAnswer(DialogResult.Yes)
        ' Template and item deletion prompts return True only on Yes. Given Nothing, both return
        ' True straight away without any message box.
        Assert.True(WADBackendUIServices.PromptTemplateDelete(lTemplate))
        lAnswer = New DialogAnswer(DialogResult.No)
        Assert.False(WADBackendUIServices.PromptTemplateDelete(lTemplate))
        lAnswer = New DialogAnswer(DialogResult.Yes)
        Dim lLog As String = TestSupport.LogOf(Sub() Assert.True(WADBackendUIServices.PromptItemDelete(lTemplate.GetItem("TABLE_1"))))
        Assert.Contains("[msgbox] Do you really want to delete IWeb item 'TABLE_1'? -> Yes", lLog)
        lAnswer = New DialogAnswer(DialogResult.No)
        Assert.False(WADBackendUIServices.PromptItemDelete(lTemplate.GetItem("TABLE_1")))
        lLog = TestSupport.LogOf(Sub()
                                     Assert.True(WADBackendUIServices.PromptTemplateDelete(Nothing))
                                     Assert.True(WADBackendUIServices.PromptItemDelete(Nothing))
                                 End Sub)
        Assert.DoesNotContain("[msgbox]", lLog)
    End Sub

    <Fact>
    Public Sub CreateNewWebLibItem_NamesTheItemOrIsCancelled()
        TestSupport.LogOnFresh()
        Dim lName As String = Nothing, lText As String = Nothing
        Dim lAnswer As New DialogAnswer(DialogResult.OK, Sub(f)
                                                             lName = Name(f).Text
                                                             lText = DialogAnswer.Find(Of TextBox)(f, "txtText").Text
                                                         End Sub)
        ' New library items get a BITM name with the same dated form. The description is 'Web Item
        ' _' followed by the name without its five-character prefix, so a name BITM_x gets the
        ' text 'Web Item _x'.
        Dim lContext As WADObjectSaveContext = WADBackendUIServices.CreateNewWebLibItemXXXyz(False)
        Assert.Matches("^BITM_\d{8}_\d{6}$", lName)
        Assert.Equal("Web Item _" & lName.Substring(5), lText)
        Assert.Equal(lName, lContext.TechName)
        lAnswer = New DialogAnswer(DialogResult.Cancel)
        ' Cancelling the naming dialog gives Nothing instead of a save context.
        Assert.Null(WADBackendUIServices.CreateNewWebLibItemXXXyz(False))
    End Sub

    <Fact>
    Public Sub DisplayHelpAndDocumentation_LaunchTheViewer()
        TestSupport.LogOnFresh()
        Dim lServices As New WADBackendUIServices
        Dim lLog As String = TestSupport.LogOf(Sub()
                                                   ' Both calls go through the server's documentation
                                                   ' viewer, which here only logs what it would show.
                                                   ' For the ELEM type the object is reported as QU,
                                                   ' and the True flag as read-only.
                                                   lServices.DisplayHelp()
                                                   lServices.DisplayDocumentation("ELEM", "ZQ_SALES", True)
                                               End Sub)
        Assert.Contains("[server] documentation viewer: would show help page 1A456A3BADC1B315E10000000A114084", lLog)
        Assert.Contains("[server] documentation viewer: would show the documentation of QU ZQ_SALES read-only", lLog)
    End Sub

    <Fact>
    Public Sub RGBColor_ConvertsBothWaysAndRejectsBadSyntax()
        ' The color is packed as red + green*256 + blue*65536; here 255 + 128*256 + 0 = 33023, and
        ' the text form lists red, green and blue in that order.
        Assert.Equal("RGB(255,128,0)", WADBackendUIServices.RGBColor2Text(33023))
        Assert.Equal(33023, WADBackendUIServices.RetrieveRGBValue("RGB(255,128,0)"))
        Dim lAnswer As New DialogAnswer(DialogResult.OK)
        Dim lValue As Integer = -1
        ' Semicolons instead of commas fail the syntax check: a message box shows the expected
        ' form and the result is 0.
        Dim lLog As String = TestSupport.LogOf(Sub() lValue = WADBackendUIServices.RetrieveRGBValue("RGB(255;128;0)"))
        Assert.Equal(0, lValue)
        Assert.Contains("[msgbox] Syntax: RGB(RedValue, GreenValue, BlueValue)", lLog)
    End Sub

    <Fact>
    Public Sub GetF4TechNameOrDesc_FillsTheEmptySide()
        Dim lList As New Microsoft.VisualBasic.Collection
        lList.Add(New F4Help With {.TechName = "0CALMONTH", .Description = "Calendar month"})
        lList.Add(New F4Help With {.TechName = "0CALYEAR", .Description = "Calendar year"})
        ' Wraps the ByRef text and value arguments so that each call shows, as text|value, what
        ' GetF4TechNameOrDesc filled in.
        Dim F4 = Function(iText As String, iValue As String, iDropDown As Boolean)
                     Call New WADBackendUIServices().GetF4TechNameOrDesc(lList, iText, iValue, iDropDown)
                     Return iText & "|" & iValue
                 End Function
        ' The empty side is looked up from the filled side in the list. When there is no match,
        ' drop-down mode leaves the empty side empty, while non-drop-down mode copies the filled
        ' side across.
        Assert.Equal("Calendar year|0CALYEAR", F4("", "0CALYEAR", True))
        Assert.Equal("Calendar month|0CALMONTH", F4("Calendar month", "", True))
        Assert.Equal("|0NONE", F4("", "0NONE", True))
        Assert.Equal("None|", F4("None", "", True))
        Assert.Equal("0NONE|0NONE", F4("", "0NONE", False))
        Assert.Equal("None|None", F4("None", "", False))
    End Sub

    <Fact>
    Public Sub OpenAndLaunch_OpensTheQueryOrViewInTheBrowser()
        TestSupport.LogOnFresh()
        Dim lResult As Boolean
        Dim lAnswer As New DialogAnswer(DialogResult.OK)
        ' The OK answer picks an entry in the open dialog, a query for QU or a query view for QV.
        ' Its id then appears in the URL the browser would open, and the function returns True;
        ' Cancel returns False.
        Dim lLog As String = TestSupport.LogOf(Sub() lResult = WADBackendUIServices.CallOpenDialogAndLaunchViewSaveWebDialogFor("QU", Nothing))
        Assert.True(lResult)
        Assert.Contains("[server] browser: would open http://bwd.invalid/bw/web?CMD=LDOC&QUERY=ZQ_SALES", lLog)
        lAnswer = New DialogAnswer(DialogResult.OK)
        lLog = TestSupport.LogOf(Sub() lResult = WADBackendUIServices.CallOpenDialogAndLaunchViewSaveWebDialogFor("QV", Nothing))
        Assert.True(lResult)
        Assert.Contains("QUERYVIEWID=ZV_SALES_2026", lLog)
        lAnswer = New DialogAnswer(DialogResult.Cancel)
        Assert.False(WADBackendUIServices.CallOpenDialogAndLaunchViewSaveWebDialogFor("QU", Nothing))
    End Sub

End Class
