Imports System.Windows.Forms
Imports Microsoft.Win32
Imports com.sap.bi.et.common.BExObjects
Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.wad.WADBackend
Imports Fmt = com.sap.bi.et.wad.WADConversion.WADOutputFormat.EnumFormats

''' <summary>
''' Drives WADOSDialogues and WADdlgFakeOpen through their real modal dialogs. A call that opens a
''' dialog blocks until the dialog closes, so each test builds a DialogAnswer before that call. Each
''' DialogAnswer stops its timer after answering one dialog, so every further dialog needs a new
''' one.
''' </summary>
Public Class OSDialoguesTests
    ''' <summary>
    ''' This is the per-user key path that BExRegistryServices.RegistryGetEnum opens for section
    ''' WAD, so values written here are user settings the library can read back. The tests remove
    ''' what they write in Finally blocks.
    ''' </summary>
    Private Const cWAD As String = "Software\com.sap.bi.et\WAD"

    ''' <summary>
    ''' Selects the item whose text is iName in the lstObjects list view. The selection is cleared
    ''' first, so only that item is selected when the answer is set. First throws if no item has
    ''' that text.
    ''' </summary>
    Private Shared Function Pick(ByVal iName As String) As Action(Of Form)
        Return Sub(f)
                   Dim lList = DialogAnswer.Find(Of ListView)(f, "lstObjects")
                   lList.SelectedItems.Clear()
                   lList.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = iName).Selected = True
               End Sub
    End Function

    ''' <summary>
    ''' Relies on the control order of DialogAnswer.AllControls, which lists each control and then
    ''' its children. The first combo box gets the format index and the second gets the path. Then
    ''' the first button captioned Open or Save is clicked, so a dialog with another combo box ahead
    ''' of these two would get the wrong values.
    ''' </summary>
    Private Shared Function TypeFile(ByVal iPath As String, ByVal iFormat As Integer) As Action(Of Form)
        Return Sub(f)
                   Dim lCombos = DialogAnswer.AllControls(f).OfType(Of ComboBox)().ToList()
                   lCombos(0).SelectedIndex = iFormat
                   lCombos(1).Text = iPath
                   DialogAnswer.AllControls(f).OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub GetHistoryTemplateList_LogsOnAndListsTheTemplates()
        ' Disconnecting first means the Connected check proves that GetHistoryTemplateList logs on
        ' by itself.
        StandInServer.Disconnect()
        Dim lRows = WADOSDialogues.GetHistoryTemplateList()
        Assert.True(CommunicationFactory.Connected)
        Assert.Equal(1, lRows.Rows.Count)
        ' The expected array holds objects, and a boxed enum value does not equal a boxed Integer.
        ' CInt is therefore needed so the element matches the row's numeric object type.
        Assert.Equal({"ZT_SALES", CInt(BExObjectType.webtemplate), "Sales report"}, lRows.Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub ShowUseList_ShowsTheObjectAndItsUses()
        Dim lItems As String() = Nothing
        ' The items are copied inside the fill because the list box can only be reached while the
        ' dialog is open.
        Dim lAnswer As New DialogAnswer(DialogResult.OK, Sub(f) lItems = DialogAnswer.Find(Of ListBox)(f, "lstUseList").Items.Cast(Of String)().ToArray())
        WADOSDialogues.ShowUseList("HT", "ZT_SALES", "Sales report", New List(Of String) From {"ZROLE_SALES", "ZT_OTHER"})
        ' A List(Of String) is enumerable and not a DataTable, so UseListDialog.Run adds each
        ' entry's text in list order.
        Assert.Equal({"ZROLE_SALES", "ZT_OTHER"}, lItems)
        ' Shown joins the texts of all controls, so this finds the label. UseListDialog.Run builds
        ' that label as type, name and text in brackets, here "HT ZT_SALES (Sales report)".
        Assert.Contains("ZT_SALES (Sales report)", lAnswer.Shown)
    End Sub

    <Fact>
    Public Sub DoPublishObject_PutsTheObjectIntoTheChosenRole()
        TestSupport.LogOnFresh()
        Dim lAnswer As New DialogAnswer(DialogResult.OK, Sub(f) DialogAnswer.Find(Of ComboBox)(f, "cmbRole").Text = "ZROLE_STOCK")
        Assert.True(WADOSDialogues.DoPublishObject(BExObjectType.webtemplate, "ZT_SALES", "Sales report", Nothing, "Publish"))
        ' A fresh answer is needed for the second publish dialog, because the first answer stopped
        ' after its one dialog.
        lAnswer = New DialogAnswer(DialogResult.OK, Sub(f) DialogAnswer.Find(Of ComboBox)(f, "cmbRole").Text = "ZROLE_STOCK")
        Assert.True(WADOSDialogues.DoPublishObject(BExObjectType.query, "ZQ_SALES", "Sales by region", Nothing, "Publish"))
        Dim lRole = StandInServer.Current.Roles.First(Function(r) r.ID = "ZROLE_STOCK")
        ' Entries are expected in publish order, each with the type string BExObjectConversions
        ' gives for its type: HT for webtemplate and QU for query.
        Assert.Equal({"HT ZT_SALES", "QU ZQ_SALES"}, lRole.Entries.Select(Function(o) o.ObjType & " " & o.TechName))
    End Sub

    <Fact>
    Public Sub CallSaveDialogForTemplate_GivesTheEnteredNameTextAndRole()
        TestSupport.LogOnFresh()
        Dim lName As String = "", lText As String = ""
        Dim lAnswer As New DialogAnswer(DialogResult.OK, Sub(f)
                                                             ' The name is typed in lower case. The assertions
                                                             ' below expect it upper-cased, both in the returned
                                                             ' context and in the ByRef name.
                                                             DialogAnswer.Find(Of TextBox)(f, "txtTechName").Text = "zt_new"
                                                             DialogAnswer.Find(Of TextBox)(f, "txtText").Text = "New report"
                                                             DialogAnswer.Find(Of ComboBox)(f, "cmbRole").Text = "ZROLE_STOCK"
                                                         End Sub)
        Dim lContext = WADOSDialogues.CallSaveDialogForTemplate(lName, lText, Nothing)
        Assert.Equal({"ZT_NEW", "New report", "ZROLE_STOCK"}, {lContext.TechName, lContext.Text, lContext.Role})
        Assert.False(lContext.Overwrite)
        Assert.Equal({"ZT_NEW", "New report"}, {lName, lText})
    End Sub

    <Fact>
    Public Sub CallSaveDialogForTemplate_ExistingNameOverwritesAndCancelGivesNothing()
        TestSupport.LogOnFresh()
        ' ZT_SALES is the name the history list shows, so saving under it unchanged is expected to
        ' count as an overwrite.
        Dim lName As String = "ZT_SALES", lText As String = "Sales report"
        Dim lAnswer As New DialogAnswer(DialogResult.OK)
        Assert.True(WADOSDialogues.CallSaveDialogForTemplate(lName, lText, Nothing).Overwrite)
        lAnswer = New DialogAnswer(DialogResult.Cancel)
        ' Cancel gives Nothing instead of a context.
        Assert.Null(WADOSDialogues.CallSaveDialogForTemplate(lName, lText, Nothing))
    End Sub

    <Fact>
    Public Sub SelectWebLibItemFromOpenDialog_GivesTheChosenItemAndCancelKeepsTheValues()
        TestSupport.LogOnFresh()
        Dim lName As String = "", lText As String = ""
        Dim lAnswer As New DialogAnswer(DialogResult.OK, Pick("ZITEM_CHART"))
        Assert.True(WADOSDialogues.SelectWebLibItemFromOpenDialog(lName, lText, Nothing))
        Assert.Equal({"ZITEM_CHART", "Sales chart"}, {lName, lText})
        lAnswer = New DialogAnswer(DialogResult.Cancel)
        ' These are values the dialog never offers, so the check below proves that Cancel leaves
        ' the ByRef arguments untouched.
        lName = "KEEP" : lText = "Keep"
        Assert.False(WADOSDialogues.SelectWebLibItemFromOpenDialog(lName, lText, Nothing))
        Assert.Equal({"KEEP", "Keep"}, {lName, lText})
    End Sub

    <Fact>
    Public Sub SelectQueryOrViewFromOpenDialog_GivesTheQueryAndItsInfoCube()
        TestSupport.LogOnFresh()
        Dim lName As String = "", lText As String = "", lCube As String = ""
        Dim lAnswer As New DialogAnswer(DialogResult.OK, Pick("ZQ_SALES"))
        Assert.True(WADOSDialogues.SelectQueryOrViewFromOpenDialog(BExObjectType.query, lName, lText, lCube, Nothing))
        ' The third ByRef argument receives the InfoCube of the chosen query.
        Assert.Equal({"ZQ_SALES", "Sales by region", "ZSALES_C01"}, {lName, lText, lCube})
    End Sub

    <Fact>
    Public Sub InitRfcConnection_LogsOnOnlyWhenAsked()
        StandInServer.Disconnect()
        ' With False and no connection, no logon is tried and the result is False.
        Assert.False(WADOSDialogues.InitRfcConnection(False))
        Assert.False(CommunicationFactory.Connected)
        Assert.True(WADOSDialogues.InitRfcConnection(True))
        Assert.True(CommunicationFactory.Connected)
    End Sub

    <Fact>
    Public Sub OpenQueryViewTemplate_GiveTheChosenObjects()
        StandInServer.Disconnect()
        ' lOther is reused across calls: it receives the InfoCube for a query, and the text for a
        ' view or a 3.x template. Each call picks a different object, so a stale value from the
        ' call before cannot pass.
        Dim lName As String = "", lOther As String = "", lMessage As String = ""
        Dim lAnswer As New DialogAnswer(DialogResult.OK, Pick("ZQ_STOCK"))
        Assert.True(WADOSDialogues.OpenQuery(lName, lOther, Nothing))
        Assert.Equal({"ZQ_STOCK", "ZSTOCK_C01"}, {lName, lOther})
        lAnswer = New DialogAnswer(DialogResult.OK, Pick("ZV_SALES_2026"))
        Assert.True(WADOSDialogues.OpenView(lName, lOther, Nothing))
        Assert.Equal({"ZV_SALES_2026", "Sales 2026"}, {lName, lOther})
        lAnswer = New DialogAnswer(DialogResult.OK, Pick("ZT_LOCKED"))
        Assert.True(WADOSDialogues.OpenTemplate(lName, lMessage, Nothing))
        Assert.Equal("ZT_LOCKED", lName)
        lAnswer = New DialogAnswer(DialogResult.OK, Pick("ZR_SALES_OLD"))
        Assert.True(WADOSDialogues.OpenTemplate35(lName, lOther, lMessage, Nothing))
        Assert.Equal({"ZR_SALES_OLD", "Sales report (3.x)"}, {lName, lOther})
    End Sub

    <Fact>
    Public Sub OpenObject_AllEntriesGiveTheChosenObject()
        TestSupport.LogOnFresh()
        Dim lName As String = "", lText As String = ""
        ' the answer is made before the reusable template call: it must not be used there
        Dim lAnswer As New DialogAnswer(DialogResult.OK, Pick("ZQ_STOCK"))
        Assert.Null(WADOSDialogues.OpenObject(Nothing, BExObjectType.reustemplate))
        ' Caption is still Nothing, which proves no dialog was answered. The same answer is
        ' therefore left for the QU call below.
        Assert.Null(lAnswer.Caption)
        ' OpenObject accepts a type string here, as well as a BExObjectType.
        Assert.Equal("ZQ_STOCK", WADOSDialogues.OpenObject(Nothing, "QU").SelectedObjectInfo.ObjTechName)
        lAnswer = New DialogAnswer(DialogResult.OK, Pick("ZITEM_CHART"))
        Assert.Equal("ZITEM_CHART", WADOSDialogues.OpenObject(Nothing, BExObjectType.webitem).SelectedObjectInfo.ObjTechName)
        lAnswer = New DialogAnswer(DialogResult.OK, Pick("ZV_SALES_2026"))
        ' Query and view are the allowed types, with view as the default. The picked view comes
        ' back with its type.
        Dim lResult = WADOSDialogues.OpenObjects(Nothing, {BExObjectType.query, BExObjectType.view}, BExObjectType.view)
        Assert.Equal(BExObjectType.view, lResult.SelectedObjectInfo.ObjType)
        lAnswer = New DialogAnswer(DialogResult.OK, Pick("ZT_SALES"))
        Assert.True(WADOSDialogues.OpenSimpleObject(BExObjectType.webtemplate, lName, Nothing))
        Assert.Equal("ZT_SALES", lName)
        lAnswer = New DialogAnswer(DialogResult.OK, Pick("ZQ_SALES"))
        ' The overload with a text argument also returns the chosen object's text.
        Assert.True(WADOSDialogues.OpenSimpleObject(BExObjectType.query, lName, lText, Nothing))
        Assert.Equal({"ZQ_SALES", "Sales by region"}, {lName, lText})
    End Sub

    <Fact>
    Public Sub OpenSimpleObject_SettingChoosesTheDialog()
        TestSupport.LogOnFresh()
        Dim lName As String = "", lText As String = ""
        ' CreateSubKey opens the key, or creates it if it is missing.
        Dim lKey As RegistryKey = Registry.CurrentUser.CreateSubKey(cWAD)
        Dim lTypeName = Sub(f As Form) DialogAnswer.Find(Of TextBox)(f, "txtTechName").Text = "ZQ_TYPED"
        Try
            ' The value is written as a string number, a form RegistryGetEnum matches against each
            ' member's value. Setting 1 is expected to show a single dialog captioned query, where
            ' the name is typed.
            lKey.SetValue("OPENSAVESERVICECFG_QU", "1")
            Dim lAnswer As New DialogAnswer(DialogResult.OK, lTypeName)
            Assert.True(WADOSDialogues.OpenSimpleObject(BExObjectType.query, lName, lText, Nothing))
            Assert.Equal({"query", "ZQ_TYPED"}, {lAnswer.Caption, lName})
            lKey.SetValue("OPENSAVESERVICECFG_QU", "3")
            Dim lSecond As DialogAnswer = Nothing
            ' The second answer is made inside the first answer's fill, so its timer starts only
            ' once the Open dialog has been found. Made earlier, both timers could pick the Open
            ' dialog. Cancelling Open then leads to the query dialog, as the captions below
            ' assert.
            lAnswer = New DialogAnswer(DialogResult.Cancel, Sub(f) lSecond = New DialogAnswer(DialogResult.OK, lTypeName))
            ' Cleared so that ZQ_TYPED can only come from this call.
            lName = ""
            Assert.True(WADOSDialogues.OpenSimpleObject(BExObjectType.query, lName, lText, Nothing))
            Assert.Equal({"Open", "query", "ZQ_TYPED"}, {lAnswer.Caption, lSecond.Caption, lName})
            lKey.SetValue("OPENSAVESERVICECFG_QU", "2")
            ' Setting 2 is expected to show only the Open list dialog.
            lAnswer = New DialogAnswer(DialogResult.OK, Pick("ZQ_STOCK"))
            Assert.True(WADOSDialogues.OpenSimpleObject(BExObjectType.query, lName, lText, Nothing))
            Assert.Equal({"Open", "ZQ_STOCK"}, {lAnswer.Caption, lName})
        Finally
            ' Passing False suppresses the exception for a missing value, so cleanup also works
            ' when a step failed before writing.
            lKey.DeleteValue("OPENSAVESERVICECFG_QU", False)
            lKey.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ObjTypeStrings_ConvertBothWays()
        ' HT is the string at webtemplate's position in the table of BExObjectConversions.
        Assert.Equal(BExObjectType.webtemplate, WADOSDialogues.String2ObjType("HT"))
        Assert.Equal("HT", WADOSDialogues.ObjType2String(BExObjectType.webtemplate))
    End Sub

    <Fact>
    Public Sub PostProcessSaveAsNew_TrueOnlyWhenHistoryAndRoleAreUpdated_FalseWhenTheServiceFails()
        TestSupport.LogOnFresh()
        ' With a role given, the result is True and the role gains the template.
        Assert.True(WADOSDialogues.PostProcessSaveAsNew(New WADObjectSaveContext("HT", "ZT_SALES", "Sales report", "ZROLE_STOCK", "", False)))
        Assert.Contains(StandInServer.Current.Roles.First(Function(r) r.ID = "ZROLE_STOCK").Entries, Function(o) o.TechName = "ZT_SALES")
        ' With an empty role the result is False, even though type and name are set.
        Assert.False(WADOSDialogues.PostProcessSaveAsNew(New WADObjectSaveContext("HT", "ZT_SALES", "Sales report", "", "", False)))
        ' The four-argument context is built without a leading type string. It is the case the
        ' test name calls a failing service, and it also gives False.
        Assert.False(WADOSDialogues.PostProcessSaveAsNew(New WADObjectSaveContext("ZT_SALES", "Sales report", "ZROLE_STOCK", "")))
    End Sub

    <Fact>
    Public Sub TargetFilename_GivesTheTypedNameAndFormat()
        ' A fresh GUID name in the temp folder, so the save target does not exist yet.
        Dim lPath As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        ' Starting at HTML makes the change to XML visible.
        Dim lName As String = "", lFormat As Fmt = Fmt.HTML
        Dim lAnswer As New DialogAnswer(DialogResult.OK, TypeFile(lPath, 0))
        ' Uses format index 0 with extension htm, and expects the typed path back unchanged.
        Assert.True(WADOSDialogues.GetTargetFilename(lName, "Save", "htm"))
        Assert.Equal(lPath, lName)
        lAnswer = New DialogAnswer(DialogResult.OK, TypeFile(lPath, 1))
        Assert.True(WADOSDialogues.GetTargetFilenameOutputFormat(lName, lFormat, "Save"))
        ' Index 1 of the format combo box gives XML.
        Assert.Equal(Fmt.XML, lFormat)
        lAnswer = New DialogAnswer(DialogResult.Cancel)
        ' Cancel must leave this value in place.
        lName = "keep"
        Assert.False(WADOSDialogues.GetTargetFilename(lName, "Save", "htm"))
        Assert.Equal("keep", lName)
    End Sub

    <Fact>
    Public Sub SourceFilename_GivesTheChosenFileAndFormat()
        ' GetTempFileName creates an empty file, so the open dialog is given a file that exists.
        ' Finally deletes it.
        Dim lPath As String = IO.Path.GetTempFileName()
        Dim lName As String = "", lFormat As Fmt = Fmt.HTML
        Try
            Dim lAnswer As New DialogAnswer(DialogResult.OK, TypeFile(lPath, 0))
            Assert.True(WADOSDialogues.GetSourceFilename(lName, "Open", "txt"))
            Assert.Equal(lPath, lName)
            lAnswer = New DialogAnswer(DialogResult.OK, TypeFile(lPath, 2))
            Assert.True(WADOSDialogues.GetSourceFilenameInputFormat(lName, lFormat, "Open"))
            ' Index 2 of the format combo box gives Text.
            Assert.Equal(Fmt.Text, lFormat)
            lAnswer = New DialogAnswer(DialogResult.Cancel)
            Assert.False(WADOSDialogues.GetSourceFilenameInputFormat(lName, lFormat, "Open"))
        Finally
            IO.File.Delete(lPath)
        End Try
    End Sub

    <Fact>
    Public Sub FakeOpen_PrefillsFromSettingsAndGivesTheEnteredValues()
        WithSavedName(Sub()
                          Dim lName As String = "", lText As String = "", lShown As String() = Nothing
                          Dim lAnswer As New DialogAnswer(DialogResult.OK, Sub(f)
                                                                               ' Read before editing, so these are the values the
                                                                               ' dialog prefilled.
                                                                               lShown = {DialogAnswer.Find(Of TextBox)(f, "txtTechName").Text, DialogAnswer.Find(Of TextBox)(f, "txtTextLG").Text}
                                                                               DialogAnswer.Find(Of TextBox)(f, "txtTextLG").Text = "Entered"
                                                                           End Sub)
                          Assert.True(WADdlgFakeOpen.Run(BExObjectType.webtemplate, lName, lText, Nothing))
                          ' With empty caller values, the dialog shows the saved name and text
                          ' from the settings.
                          Assert.Equal({"ZT_SAVED", "Saved text"}, lShown)
                          ' The name keeps its prefilled value, and the text takes the edit.
                          Assert.Equal({"ZT_SAVED", "Entered"}, {lName, lText})
                      End Sub)
    End Sub

    <Fact>
    Public Sub FakeOpen_CallerValuesWinAndCancelKeepsThem()
        WithSavedName(Sub()
                          Dim lName As String = "ZT_MINE", lText As String = "Mine", lShown As String() = Nothing
                          ' The answer is Cancel even though the fill edits the text box.
                          Dim lAnswer As New DialogAnswer(DialogResult.Cancel, Sub(f)
                                                                                   lShown = {DialogAnswer.Find(Of TextBox)(f, "txtTechName").Text, DialogAnswer.Find(Of TextBox)(f, "txtTextLG").Text}
                                                                                   DialogAnswer.Find(Of TextBox)(f, "txtTextLG").Text = "Entered"
                                                                               End Sub)
                          Assert.False(WADdlgFakeOpen.Run(BExObjectType.webtemplate, lName, lText, Nothing))
                          ' Non-empty caller values are shown instead of the saved ones.
                          Assert.Equal({"ZT_MINE", "Mine"}, lShown)
                          ' After Cancel the caller's values stand, and the edit to Entered is
                          ' dropped.
                          Assert.Equal({"ZT_MINE", "Mine"}, {lName, lText})
                      End Sub)
    End Sub

    ''' <summary>
    ''' Writes a saved name and text for webtemplate, then runs iAction. Finally removes both values
    ''' even if an assertion throws.
    ''' </summary>
    Private Shared Sub WithSavedName(ByVal iAction As Action)
        ' The key suffix is the enum's number, not its name. Webtemplate is third in
        ' BExObjectType, so CInt gives 2 and the keys are OPEN_TECHNAME_2 and
        ' OPEN_TECHNAME_TEXT_2.
        Dim lType As String = CInt(BExObjectType.webtemplate).ToString()
        Dim lKey As RegistryKey = Registry.CurrentUser.CreateSubKey(cWAD)
        Try
            lKey.SetValue("OPEN_TECHNAME_" & lType, "ZT_SAVED")
            lKey.SetValue("OPEN_TECHNAME_TEXT_" & lType, "Saved text")
            iAction()
        Finally
            lKey.DeleteValue("OPEN_TECHNAME_" & lType, False)
            lKey.DeleteValue("OPEN_TECHNAME_TEXT_" & lType, False)
            lKey.Close()
        End Try
    End Sub
End Class
