' Wraps the shared open/save service provider and the Windows Forms file dialogs so users can
' pick, save and publish backend objects and local files. Most object methods first make sure a
' connection exists, logging on through InitRfcConnection if needed. They bracket the modal
' service dialog between State.DialogStart and State.Free, and they log service exceptions and
' turn them into a Nothing or False result that callers treat as no selection. The service
' provider and the use-list dialog are shared instances, created lazily and reused by later calls.
' OpenSimpleObject picks, per object type and with an optional registry override, between the
' service dialog and the WADdlgFakeOpen fallback. The file dialog helpers return the chosen path
' through a ByRef argument and give True only for a non-empty name.
Option Strict On
Imports com.sap.bi.et.BExOpenSaveServices
Imports BExMsg = com.sap.bi.et.common.BExMsg
Imports com.sap.bi.et.common.BExOH.BExOHdtsOpenHistory
Imports com.sap.bi.et.common
Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.wad.WADConversion
Imports com.sap.bi.et.wad.conv
Imports com.sap.bi.et.wad.wadconst

''' <summary>
'''   Calls open and save dialogues
''' </summary>
Public Class WADOSDialogues

    Private Const cBW4WADALLOWED As String = "BW4_WAD_ALLOWED"
    Private Const cBoolTrue As String = "X"
    ''' <summary>
    ''' Created on the first read of UseListDialog and then reused, so every ShowUseList call
    ''' reconfigures the same dialog instance.
    ''' </summary>
    Protected Shared sUseListDialog As common.CACommonGuiServices.UseListDialog
    ''' <summary>
    ''' Created on the first read of IOpenSaveService; the history, open, save, publish and
    ''' post-processing calls in this class all go through this one provider.
    ''' </summary>
    Private Shared sIOpenSaveService As IOSServicesProvider
    ''' <summary>
    ''' The tree, icon and GUID-column constants feed only InitOpenSaveDlg20B, one triple per entry;
    ''' the query and alert entries share the same GUID column value.
    ''' </summary>
    Private Const cTreeWorkbook As Byte = 1
    Private Const cTreeQuery As Byte = 2
    Private Const cTreeAlert As Byte = 3
    Private Const cIconWorkbook As Int16 = 686
    Private Const cIconQuery As Int16 = 245
    Private Const cIconAlert As Int16 = 820
    Private Const cGUIDWorkbook As Byte = 3
    Private Const cGUIDQuery As Byte = 18
    Private Const cGUIDAlert As Byte = 18

    Private Shared sGLobalData As common.BExGlobal
    ''' <summary>
    ''' Hashtable that optionsListReset creates on first use and empties on later calls.
    ''' </summary>
    Private Shared sOptionsList As IDictionary

    ''' <summary>
    ''' Result of OpenDialogMode. The numeric values matter because the mode can be read from the
    ''' registry, and a stored value with no member here, such as 2, matches no branch in
    ''' OpenSimpleObject, which then returns False.
    ''' </summary>
    Private Enum WADOpenDialogMode
        OpenSaveService = 0
        Alternative = 1
        OpenSavePostCorrection = 3
    End Enum
    ''' <summary>
    ''' Types that default to the WADdlgFakeOpen fallback instead of the service dialog, unless the
    ''' registry overrides the mode.
    ''' </summary>
    Private Shared smNotSupportTypes As common.BExObjects.BExObjectType() = {common.BExObjects.BExObjectType.variable}
    ''' <summary>
    ''' Types for which OpenObject shows no dialog at all and only logs a failure.
    ''' </summary>
    Private Shared smNotSupport70Types As common.BExObjects.BExObjectType() = {common.BExObjects.BExObjectType.reustemplate}

    ''' <summary>
    ''' Returns the recent web template history as a WAD table and logs on first when no connection
    ''' exists. A failed logon, a service exception and an empty history all produce an empty table,
    ''' so the result is never Nothing.
    ''' </summary>
    Public Shared Function GetHistoryTemplateList() As dtaBExOHDataTable
        Dim Messages As BExMsg.BExMessages
        Dim ohList As OSHistory
        If Not (CommunicationFactory.Connected) Then
            CommunicationFactory.LogOn(Nothing, True, False, False)
            ' Checked again because the logon attempt does not guarantee a connection; without one
            ' the method stops before calling the service.
            If Not (CommunicationFactory.Connected) Then
                Return New dtaBExOHDataTable()
            End If
        End If
        Try
            ' A service exception is logged and mapped to Nothing, which the converter then turns
            ' into an empty table.
            ohList = IOpenSaveService.GetHistory(BExObjects.BExObjectType.webtemplate, Messages)
        Catch ex As System.Exception
            common.appl.Log.Trace.Exception(ex, "Open Save Services Failure. Breaking the Action.")
            ohList = Nothing
        End Try

        GetHistoryTemplateList = ConvertOpenSaveFormatIntoWadFormat(ohList)
    End Function
    '---------------------------------------------------------------------------
    Private Shared Function ConvertOpenSaveFormatIntoWadFormat(ByRef iOSHistory As OSHistory) As dtaBExOHDataTable
        ' Copies each history entry, in order, into a new row holding the technical name, the
        ' numeric object type and the description; a Nothing history gives an empty table.
        Dim wadHistory As New dtaBExOHDataTable
        Dim wadEntry As dtaBExOHRow
        Dim osEntry As OSHistoryEntry
        If iOSHistory Is Nothing Then Return wadHistory

        For Each osEntry In iOSHistory 'so the normal Open/Save Services format has to be converted into WAD format
            wadEntry = wadHistory.NewdtaBExOHRow
            wadEntry.TECHNAME = osEntry.ObjectInformation.ObjTechName
            ' CInt stores the enum's numeric value, so the table keeps the type as an integer, not
            ' as a name.
            wadEntry.OBJTYPE = CInt(osEntry.ObjectInformation.ObjType)
            wadEntry.DESCRIPTION = osEntry.ObjectInformation.ObjText
            wadHistory.AdddtaBExOHRow(wadEntry)
        Next
        ConvertOpenSaveFormatIntoWadFormat = wadHistory
    End Function


    ''' <summary>
    ''' Lazy creation on first access; later calls return the same dialog instance with whatever
    ''' state the previous ShowUseList left in it.
    ''' </summary>
    Public Shared ReadOnly Property UseListDialog() As common.CACommonGuiServices.UseListDialog
        Get
            If sUseListDialog Is Nothing Then
                sUseListDialog = New common.CACommonGuiServices.UseListDialog
            End If
            UseListDialog = sUseListDialog
        End Get
    End Property
    '---------------------------------------------------------------------------
    Public Shared ReadOnly Property IOpenSaveService() As IOSServicesProvider
        Get
            ' The provider is built once, with the WebRFC data provider type. The B4HANA flag is
            ' set only at that moment, so a later change in B4Handling does not reach an existing
            ' provider.
            If sIOpenSaveService Is Nothing Then


                sIOpenSaveService = OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.WebRFC)
                If (wadconst.B4Handling.B4HAllowedLimited Or _
                    wadconst.B4Handling.B4HStandard) Then
                    'need to know which tree to read
                    sIOpenSaveService.B4HANA = True
                End If
            End If
            IOpenSaveService = sIOpenSaveService
        End Get
    End Property
    '---------------------------------------------------------------------------
    Public Shared Function CallSaveDialogforNewWebLibItem(ByVal iForm As System.Windows.Forms.Form) As WADObjectSaveContext
        ' Proposes a generated unique technical name and derives the default text from it. A
        ' service exception or a Nothing result returns Nothing; otherwise the service result is
        ' wrapped in a save context.
        Dim osSaveResult As OSSaveAsNewResult
        Try
            Dim aTechName As String = WADBackendUIServices.UniqueNameWithDate("BITM")
            ' Every occurrence of the prefix is replaced by the localized label plus a space; for
            ' example, a name BITM123 becomes the text Web Item 123 with the default wording.
            Dim aText As String = aTechName.Replace("BITM", WADR3Text.WADText("022", "Web Item") & " ")
            osSaveResult = IOpenSaveService.SaveObjectAsNew( _
            BExObjects.BExObjectType.webitem, _
            aTechName, _
            aText, _
            iForm, _
            WADR3Text.WADText("442", "Create new Reusable web item"))
        Catch ex As System.Exception
            common.appl.Log.Trace.Exception(ex, "Open Save Services Failure. Breaking the Action.")
            osSaveResult = Nothing
        End Try
        ' Lets pending window messages, such as repaints after the modal dialog closes, run before
        ' control returns to the caller.
        System.Windows.Forms.Application.DoEvents()
        If (osSaveResult Is Nothing) Then
            Return Nothing
        Else
            Return New WADObjectSaveContext(osSaveResult)
        End If
    End Function
    '---------------------------------------------------------------------------
    Public Shared Function DoPublishObject(ByVal iObj As common.BExObjects.BExObjectType, _
                                           ByVal iTEchname As String, _
                                           ByVal iText As String, _
                                           ByVal ipform As System.Windows.Forms.Form, _
                                           ByVal iTitle As String) As Boolean
        Try
            ' The reference is created in the role folder view. A failure is logged and swallowed,
            ' and the caller gets False.
            DoPublishObject = IOpenSaveService.CreateObjectRefInFolder(iObj, iTEchname, iText, _
                                                    OSFolderView.t_role, ipform, iTitle)
        Catch ex As System.Exception
            common.appl.Log.Trace.Exception(ex, "Open Save Services Failure. Breaking the Action.")
        End Try
        System.Windows.Forms.Application.DoEvents()
    End Function

    ''' <summary>
    ''' Opens the service save dialog for a web template. The incoming technical name and text serve
    ''' as proposals, and the values the dialog returned are written back; a Nothing result means
    ''' cancelled or failed, and then both ByRef arguments stay unchanged.
    ''' </summary>
    Public Shared Function CallSaveDialogForTemplate(ByRef aTechName As String, _
                                                   ByRef aText As String, _
                                                   ByVal iForm As System.Windows.Forms.Form, _
                                                   Optional ByVal iAsCopy As Boolean = False) As WADObjectSaveContext

        ' Only the TrueWAD70 branch shows a dialog; otherwise a failure is logged and the function
        ' returns Nothing without touching the arguments.
        If (GlobalConst.TrueWAD70) Then
            '2005 07 06 new approach
            Dim osSaveResult As OSSaveAsNewResult
            Try
                osSaveResult = IOpenSaveService.SaveObjectAsNew( _
                    BExObjects.BExObjectType.webtemplate, _
                    aTechName, _
                    aText, _
                    iForm, _
                    WADR3Text.R3Text("ID_WP_TITLE_SAVE_TEMPLATE", "Save Template"))
            Catch ex As System.Exception
                common.appl.Log.Trace.Exception(ex, "Open Save Services Failure. Breaking the Action.")
                osSaveResult = Nothing
            End Try
            System.Windows.Forms.Application.DoEvents()
            If (osSaveResult Is Nothing) Then
                Return Nothing
            End If
            ' Name and text are read back from the save context, not from the inputs, so the
            ' caller sees exactly what the dialog returned.
            Dim SCtemp As New WADObjectSaveContext(osSaveResult)
            aTechName = SCtemp.TechName
            aText = SCtemp.Text
            common.BExTrace.TraceLog("User selected Template '" & SCtemp.ToString)
            Return SCtemp
        Else
            common.appl.Log.Trace.Fail("call deprecated - 3.x dialog no more available")
        End If
    End Function
    '---------------------------------------------------------------------------
    Public Shared Function SelectWebLibItemFromOpenDialog(ByRef iTechName As String, _
                                                          ByRef iText As String, _
                                                          ByVal iForm As System.Windows.Forms.Form) As Boolean
        ' State.DialogStart and State.Free bracket the modal dialog; Free follows the Try block,
        ' so it is reached whether the service returns or throws.
        common.appl.State.DialogStart(com.sap.bi.et.common.appl.Call.FrontEnd)
        Dim osOpenResult As OSOpenResult
        Try
            osOpenResult = IOpenSaveService.OpenObject( _
            BExObjects.BExObjectType.webitem, _
            Nothing, _
            iForm, _
            WADR3Text.WADText("081", "Open Reusable web item"))
        Catch ex As System.Exception
            common.appl.Log.Trace.Exception(ex, "Open Save Services Failure. Breaking the Action.")
            osOpenResult = Nothing
        End Try
        common.appl.State.Free()
        System.Windows.Forms.Application.DoEvents()

        ' Cancel and failure both give Nothing here; the ByRef arguments are written only on a
        ' successful selection.
        If (osOpenResult Is Nothing) Then Return False
        iTechName = osOpenResult.SelectedObjectInfo.ObjTechName
        iText = osOpenResult.SelectedObjectInfo.ObjText
        Return True
    End Function
    '---------------------------------------------------------------------------
    Public Shared Function SelectQueryOrViewFromOpenDialog(ByVal iOSObjType As common.BExObjects.BExObjectType, _
                                                          ByRef eTechName As String, _
                                                          ByRef eText As String, _
                                                          ByRef eInfoCube As String, _
                                                          ByVal iForm As System.Windows.Forms.Form) As Boolean
        ' Only TrueWAD70 opens a dialog; in every other setting the method logs or does nothing
        ' and returns False.
        If (GlobalConst.TrueWAD70) Then
            '2005 07 06 new approach
            Dim aTitle As String
            Select Case iOSObjType
                Case common.BExObjects.BExObjectType.query
                    aTitle = WADR3Text.WADText("079", "Open BW Query")
                Case common.BExObjects.BExObjectType.view
                    aTitle = WADR3Text.WADText("080", "Open BW Query View")
                ' An unexpected type triggers an assertion, but the dialog still opens, with a
                ' placeholder title.
                Case Else
                    common.appl.Log.Trace.Assert(False, "Unknown call for open dialog!" & iOSObjType.ToString)
                    aTitle = "????"
            End Select
            common.appl.State.DialogStart(common.appl.Call.FrontEnd)
            Dim osOpenResult As OSOpenResult
            Try
                osOpenResult = IOpenSaveService.OpenObject(iOSObjType, _
                                Nothing, _
                                iForm, _
                                aTitle)
            Catch ex As System.Exception
                common.appl.Log.Trace.Exception(ex, "Open Save Services Failure. Breaking the Action.")
                osOpenResult = Nothing
            End Try
            common.appl.State.Free()
            If (osOpenResult Is Nothing) Then Return False
            eTechName = osOpenResult.SelectedObjectInfo.ObjTechName
            eText = osOpenResult.SelectedObjectInfo.ObjText
            ' The selection's AttributeKey is returned as eInfoCube; OpenQuery reads the same
            ' field into IPN.
            eInfoCube = osOpenResult.SelectedObjectInfo.AttributeKey
            Return True
        ElseIf (GlobalConst.MayBe30Handling) Then
            common.appl.Log.Trace.Fail("call deprecated - 3.x dialog no more available")
        End If
        Return False
    End Function
    '----------------------------------------------------------------------------
    Public Shared Function InitRfcConnection(ByVal iLogon As Boolean) As Boolean


        Dim Connect As BExSAPConnection
        ' Only a logon that returns a connection object yields True. When iLogon is False no logon
        ' is attempted, Connect remains Nothing and the result is False.
        If iLogon Then
            Try
                Connect = CommunicationFactory.LogOn(True, 1, False, False)
            Catch e As Exception
                common.appl.Log.Debug.Exception("Logon Failed", e)
                Call Message.MsgBox("R3 not available")
                Return False
            End Try
        End If
        If Connect Is Nothing Then
            Return False
        End If

        Return True
    End Function
    '----------------------------------------------------------------------------
    Public Shared Function OpenQuery(ByRef QN As String _
                                   , ByRef IPN As String _
                                   , ByVal iParentForm As Form) As Boolean
        ' Logs on only when no connection exists; a failed logon ends the call with False before
        ' any dialog is shown.
        If Not CommunicationFactory.Connected Then
            If Not InitRfcConnection(True) Then Return False
        End If

        ' The type is passed as a type code string, which OpenObject converts with String2ObjType.
        Dim r As OSOpenResult = OpenObject(iParentForm, "QU")
        If Not r Is Nothing Then
            QN = r.SelectedObjectInfo.ObjTechName
            ' IPN receives the selection's AttributeKey rather than its text.
            IPN = r.SelectedObjectInfo.AttributeKey
            Return True
        End If

        Return False
    End Function
    '----------------------------------------------------------------------------
    Public Shared Function OpenView(ByRef VN As String, _
                                    ByRef VText As String, _
                                    ByVal iParentForm As Form) As Boolean
        If Not CommunicationFactory.Connected Then
            If Not InitRfcConnection(True) Then Return False
        End If
        Dim r As OSOpenResult = OpenObject(iParentForm, common.BExObjects.BExObjectType.view)
        If Not r Is Nothing Then
            VN = r.SelectedObjectInfo.ObjTechName
            VText = r.SelectedObjectInfo.ObjText
            Return True
        End If

        Return False
    End Function
    '----------------------------------------------------------------------------
    Public Shared Function OpenTemplate(ByRef aTN As String, _
                                         ByRef aMessage As String, _
                                         ByVal iParentForm As Form) As Boolean
        ' Unlike OpenQuery, this ignores the result of InitRfcConnection and checks the connection
        ' state directly. Only this failure path sets aMessage, so a cancelled dialog returns
        ' False with aMessage unchanged.
        If Not CommunicationFactory.Connected Then
            InitRfcConnection(True)
            If Not CommunicationFactory.Connected Then
                aMessage = "Connection to BW failed"
                Return False
            End If
        End If
        Dim r As OSOpenResult = OpenObject(iParentForm, "HT")
        If Not r Is Nothing Then
            aTN = r.SelectedObjectInfo.ObjTechName
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Depreciated - 3.x template open
    ''' </summary>
    Public Shared Function OpenTemplate35(ByRef aTN As String, _
                                          ByRef aText As String, _
                                         ByRef aMessage As String, _
                                         ByVal iParentForm As Form) As Boolean
        If Not CommunicationFactory.Connected Then
            InitRfcConnection(True)
            If Not CommunicationFactory.Connected Then
                aMessage = "Connection to BW failed"
                Return False
            End If
        End If
        ' Uses the report object type through the same OpenObject path as the other helpers, and
        ' also returns the object text.
        Dim r As OSOpenResult = OpenObject(iParentForm, common.BExObjects.BExObjectType.report)
        If Not r Is Nothing Then
            aTN = r.SelectedObjectInfo.ObjTechName
            aText = r.SelectedObjectInfo.ObjText

            Return True
        End If
        Return False
    End Function
    '-----------------------------------------------------------------------------
    '----------------------------------------
    ' 2007 06 C_WAD_003:
    ' class-oriented open dialog
    ' the old R3 dialogs for needed short texts are replaced by this class generic 
    ' Open dialog.
    ' In the moment not all R3 object types are supported by the class concept, so 
    ' there is a selection between the new type to be used and the 
    ' old deprecated type to call
    Public Shared Function OpenSimpleObject(ByVal iType As common.BExObjects.BExObjectType, _
                                             ByRef cTechName As String, _
                                             ByVal iParentForm As Form) As Boolean

        ' This overload goes straight to OpenObject and ignores OpenDialogMode and its registry
        ' override.
        If Not CommunicationFactory.Connected Then
            If Not InitRfcConnection(True) Then Return False
        End If


        Dim r As OSOpenResult = OpenObject(iParentForm, iType)
        If Not r Is Nothing Then
            cTechName = r.SelectedObjectInfo.ObjTechName
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Decides which dialog OpenSimpleObject uses. Types in smNotSupportTypes default to
    ''' Alternative and all others to OpenSaveService; the registry value named OPENSAVESERVICECFG_
    ''' plus the type string under WAD is read with that default passed in. Example: the variable
    ''' type starts as Alternative (1), and a stored 3 turns it into OpenSavePostCorrection.
    ''' </summary>
    Private Shared Function OpenDialogMode(ByVal iType As common.BExObjects.BExObjectType) _
                              As WADOpenDialogMode
        Dim aMode As WADOpenDialogMode


        If Array.IndexOf(smNotSupportTypes, iType) > -1 Then
            aMode = WADOpenDialogMode.Alternative
        Else
            aMode = WADOpenDialogMode.OpenSaveService
        End If

        aMode = CType(common.BExRegistryServices.RegistryGetEnum("WAD", "OPENSAVESERVICECFG_" _
                                       & common.BExObjects.BExObjectConversions.ObjType2ObjTypeString(iType), _
                                       aMode.GetType, aMode), WADOpenDialogMode)
        Return aMode

    End Function
    Public Shared Function OpenSimpleObject(ByVal iType As common.BExObjects.BExObjectType, _
                                            ByRef cTechName As String, _
                                            ByRef cText As String, _
                                            ByVal iParentForm As Form) As Boolean
        ' Dispatches on the mode from OpenDialogMode; only the service branches check the
        ' connection.
        Dim aMode As WADOpenDialogMode = OpenDialogMode(iType)

        Select Case aMode
            Case WADOpenDialogMode.Alternative
                ' The fallback dialog runs without any connection check.
                Return WADdlgFakeOpen.Run(iType, cTechName, cText, iParentForm)
            Case WADOpenDialogMode.OpenSaveService
                If Not CommunicationFactory.Connected Then
                    If Not InitRfcConnection(True) Then Return False
                End If
                ' A cancelled or failed service dialog falls through to the final Return False.
                Dim r As OSOpenResult = OpenObject(iParentForm, iType)
                If Not r Is Nothing Then
                    cTechName = r.SelectedObjectInfo.ObjTechName
                    cText = r.SelectedObjectInfo.ObjText
                    Return True
                End If
            Case WADOpenDialogMode.OpenSavePostCorrection
                If Not CommunicationFactory.Connected Then
                    If Not InitRfcConnection(True) Then Return False
                End If
                ' Exceptions from the service call are already caught inside OpenObject, so this
                ' Catch only handles failures around that call, such as reading the selection.
                Try
                    Dim r As OSOpenResult = OpenObject(iParentForm, iType)
                    If Not r Is Nothing Then
                        cTechName = r.SelectedObjectInfo.ObjTechName
                        cText = r.SelectedObjectInfo.ObjText
                        Return True
                    End If
                Catch ex As Exception
                    common.appl.Log.Debug.Fail("Open Save Call for " & common.BExObjects.BExObjectConversions.ObjType2ObjTypeString(iType) & " failed")
                    common.appl.Log.Debug.Exception("Open Save Service failed for " & common.BExObjects.BExObjectConversions.ObjType2ObjTypeString(iType), ex)
                End Try
                ' Reached after a cancelled or failed service dialog and after a caught exception,
                ' so in both cases the user gets the fallback dialog.
                Return WADdlgFakeOpen.Run(iType, cTechName, cText, iParentForm)
        End Select

        ' Reached for a cancelled OpenSaveService dialog and for any mode value without a Case,
        ' such as 2 read from the registry.
        Return False

    End Function
    Public Shared Function OpenObject(ByVal parent As Form, ByVal iType As common.BExObjects.BExObjectType) As OSOpenResult
        ' Converts the enum to its type string, and the string overload converts it back, so both
        ' overloads share one code path.
        Return OpenObject(parent, ObjType2String(iType))
    End Function

    Public Shared Function OpenObject(ByVal parent As Form, ByVal iType As String) As OSOpenResult
        Dim objtype As common.BExObjects.BExObjectType = String2ObjType(iType)


        ' Types listed in smNotSupport70Types get no dialog. The else branch only logs, so the
        ' function returns Nothing, which every caller in this class treats as no selection.
        If Array.IndexOf(smNotSupport70Types, objtype) = -1 Then
            'open save dialog
            Dim osOpenResult As OSOpenResult
            ' Free follows the Try block, so it runs on both outcomes and before DoEvents.
            common.appl.State.DialogStart(common.appl.Call.FrontEnd)
            Try
                osOpenResult = IOpenSaveService.OpenObject(objtype, _
                               Nothing, _
                               parent, _
                               "")
            Catch ex As System.Exception
                common.appl.Log.Trace.Exception(ex, "Open Save Services Failure. Breaking the Action.")
                osOpenResult = Nothing
            End Try
            common.appl.State.Free()
            System.Windows.Forms.Application.DoEvents()
            ' Nothing means either a cancelled dialog or a logged service exception; callers
            ' cannot tell the two apart.
            Return osOpenResult
        Else
            common.appl.Log.Trace.Fail("call deprecated - 3.x dialog no more available")
        End If
    End Function
    ''' <summary>
    ''' open save dialog using array of types
    ''' </summary>
    Public Shared Function OpenObjects(ByVal iParent As Form, _
                                      ByVal iTypes() As common.BExObjects.BExObjectType, _
                                      Optional ByVal iDefault As common.BExObjects.BExObjectType = Nothing _
                                      ) As OSOpenResult
        ' Offers several object types in one dialog with iDefault preselected; an omitted iDefault
        ' becomes the enum's zero value. State.Free is called on both the success path and the
        ' exception path, and no DoEvents follows here.
        Try


            common.appl.State.DialogStart(common.appl.Call.FrontEnd)
            Dim lRes As OSOpenResult = IOpenSaveService.OpenObject(iDefault, _
                                                                  iTypes, _
                                                                  iParent, _
                                                                  "")
            common.appl.State.Free()
            Return lRes
        Catch ex As System.Exception
            common.appl.Log.Trace.Exception(ex, "Open Save Services Failure. Breaking the Action.")
            common.appl.State.Free()
            Return Nothing
        End Try


    End Function
    ''' <summary>
    ''' Thin wrappers around BExObjectConversions that the OpenObject overloads use to move between
    ''' type code strings and enum values.
    ''' </summary>
    Public Shared Function String2ObjType(ByVal iString As String) As common.BExObjects.BExObjectType
        Return common.BExObjects.BExObjectConversions.ObjTypeString2ObjectType(iString)
    End Function
    Public Shared Function ObjType2String(ByVal iType As common.BExObjects.BExObjectType) As String
        Return common.BExObjects.BExObjectConversions.ObjType2ObjTypeString(iType)
    End Function
    '----------------------------------------
    Public Shared Function PostProcessSaveAsNew(ByVal piSaveContext As WADObjectSaveContext _
                               ) As Boolean
        ' Succeeds only when the service reports both the history entry and the folder entry as
        ' updated. Any exception, including one raised by ToOSSaveAsNewResult on a Nothing save
        ' context, is logged and gives False.
        Dim l_Res As OSPostProcSaveAsNewResult
        Try
            l_Res = IOpenSaveService.PostProcessSaveAsNew(piSaveContext.ToOSSaveAsNewResult())
        Catch ex As System.Exception
            common.appl.Log.Trace.Exception(ex, "Open Save Services Failure. Breaking the Action.")
            Return False
        End Try
        ' And evaluates both Booleans and is True only if both are True; for example, history
        ' updated but folder not updated gives False.
        Return (l_Res.HistoryEntryUpdated And l_Res.FolderEntryUpdated)
    End Function
    '----------------------------------------------------------------------------
    Private Shared Sub InitOpenSaveDlg20B()

        ' The shared list is reset first, so each call starts from an empty list before the
        ' entries are built.
        optionsListReset()

        Dim aIconID As Int32
        Dim aIconText As String
        Dim aTreeID As Int32



        ' Each entry combines an icon constant, a display text, a tree constant and a GUID column
        ' constant, in the order workbook, query, alert.
        aIconID = cIconWorkbook
        aIconText = "Arbeitsmappen"
        aTreeID = cTreeWorkbook
        Dim aGUIDcol As Int16 = cGUIDWorkbook
        optionsListAdd(CShort(aIconID), aIconText, CShort(aTreeID), aGUIDcol)

        aIconID = cIconQuery
        aIconText = "Queries"
        aTreeID = cTreeQuery
        aGUIDcol = cGUIDQuery
        optionsListAdd(CShort(aIconID), aIconText, CShort(aTreeID), aGUIDcol)

        aIconID = cIconAlert
        aIconText = "Ausnahmen"
        aTreeID = cTreeAlert
        aGUIDcol = cGUIDAlert
        optionsListAdd(CShort(aIconID), aIconText, CShort(aTreeID), aGUIDcol)

    End Sub

    ''' <summary>
    ''' Creates the Hashtable on first use and only empties it afterwards, so the same instance is
    ''' kept.
    ''' </summary>
    Private Shared Sub optionsListReset()
        If sOptionsList Is Nothing Then
            sOptionsList = New Hashtable
        Else
            sOptionsList.Clear()
        End If


    End Sub
    Private Shared Sub optionsListAdd(ByVal iIconID As Int16, _
                                      ByVal iIconText As String, _
                                      ByVal iTreeID As Int16, _
                                      ByRef iGUIDcolIndex As Int16, _
                                      Optional ByVal iSubtreeFilter As String = "")
        ' Copies icon, text, tree, GUID column and subtree filter into a new OptionList.
        Dim temp As OptionList
        temp = New OptionList
        temp.IconId = iIconID
        temp.Text = iIconText
        temp.REQUESTED_TREE = iTreeID
        temp.GUID_COLINDEX = iGUIDcolIndex
        temp.SUBTREE_FILTER = iSubtreeFilter


    End Sub

    ''' <summary>
    ''' Shows a save file dialog, either the supplied instance or a new one, with a filter chosen
    ''' from the extension, and returns the chosen path through iFilename. Abort, Cancel, Ignore and
    ''' No count as cancellation, and an empty path also returns False.
    ''' </summary>
    Public Shared Function GetTargetFilename(ByRef iFilename As String, _
                                             ByVal iTitle As String, _
                                             ByVal iExtension As String, _
                                             Optional ByVal idlgCommonDialog As System.Windows.Forms.SaveFileDialog = Nothing, _
                                             Optional ByVal idlgOpenFileDialog As System.Windows.Forms.OpenFileDialog = Nothing, _
                                             Optional ByVal iParentForm As Form = Nothing) _
                                             As Boolean
        If idlgCommonDialog Is Nothing Then
            idlgCommonDialog = New System.Windows.Forms.SaveFileDialog
        End If
        With idlgCommonDialog
            .Title = iTitle
            .FileName = iFilename
            .Filter = GetFileFilterString(iExtension)
            ' DefaultExt lets the dialog append the extension when the user types a name without
            ' one.
            .DefaultExt = iExtension
            Dim aResult As System.Windows.Forms.DialogResult
            ' Without a parent form, the dialog is shown without an explicit owner.
            If iParentForm IsNot Nothing Then
                aResult = .ShowDialog(iParentForm)
            Else
                aResult = .ShowDialog()
            End If
            If aResult = System.Windows.Forms.DialogResult.Abort Or _
                aResult = System.Windows.Forms.DialogResult.Cancel Or _
                aResult = System.Windows.Forms.DialogResult.Ignore Or _
                aResult = System.Windows.Forms.DialogResult.No Then
                Return False
            End If
            ' The path is written back only after a confirming result; on cancel, iFilename keeps
            ' its incoming value.
            iFilename = .FileName
        End With
        common.appl.Log.Push("User selected file '" & iFilename & "' from Save FileDialog")
        If Len(iFilename) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Shared Function GetTargetFilenameOutputFormat(ByRef aFilename As String, _
                                         ByRef aOutputFormat As WADOutputFormat.EnumFormats, _
                                         ByVal iTitle As String, _
                                        Optional ByVal idlgCommonDialog As System.Windows.Forms.SaveFileDialog = Nothing, _
                                        Optional ByVal idlgOpenFileDialog As System.Windows.Forms.OpenFileDialog = Nothing, _
                                        Optional ByVal iParentForm As Form = Nothing) As Boolean
        ' Works like GetTargetFilename, but the filter list comes from WADOutputFormat, and the
        ' chosen filter also selects the output format written to aOutputFormat.
        If idlgCommonDialog Is Nothing Then
            idlgCommonDialog = New System.Windows.Forms.SaveFileDialog
        End If
        With idlgCommonDialog
            .Title = iTitle
            .FileName = aFilename
            .Filter = WADOutputFormat.FilterStrings
            ' FileDialog.FilterIndex is 1-based while WADOutputFormat indexes from 0, hence +1
            ' here and -1 on the way back; a format at index 0 preselects filter 1, and picking
            ' filter 2 yields FilterIndex2OutputFormat(1).
            .FilterIndex = 1 + WADOutputFormat.FilterIndex(aOutputFormat)
            .DefaultExt = WADOutputFormat.FileExtension(aOutputFormat)
            Dim aResult As System.Windows.Forms.DialogResult
            If iParentForm IsNot Nothing Then
                aResult = .ShowDialog(iParentForm)
            Else
                aResult = .ShowDialog()
            End If
            If aResult = System.Windows.Forms.DialogResult.Abort Or _
                aResult = System.Windows.Forms.DialogResult.Cancel Or _
                aResult = System.Windows.Forms.DialogResult.Ignore Or _
                aResult = System.Windows.Forms.DialogResult.No Then
                Return False
            End If
            aFilename = .FileName
            aOutputFormat = WADOutputFormat.FilterIndex2OutputFormat(.FilterIndex - 1)
        End With
        common.appl.Log.Push("User selected file '" & aFilename & "' and OutputFormat:  " & aOutputFormat.ToString & "' from Save FileDialog")
        If Len(aFilename) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Shared Function GetSourceFilenameInputFormat(ByRef aFilename As String, _
                                                        ByRef aInputFormat As WADOutputFormat.EnumFormats, _
                                                        ByVal iTitle As String, _
                                                        Optional ByVal idlgOpenFileDialog As System.Windows.Forms.OpenFileDialog = Nothing, _
                                                        Optional ByVal iParentForm As Form = Nothing) As Boolean
        ' Open-file variant of the format selector. CheckFileExists makes the dialog accept only
        ' existing files, and without a parent the currently active form becomes the owner.
        If idlgOpenFileDialog Is Nothing Then
            idlgOpenFileDialog = New System.Windows.Forms.OpenFileDialog
        End If
        With idlgOpenFileDialog
            .Title = iTitle
            .CheckFileExists = True
            .FileName = aFilename
            .Filter = WADOutputFormat.FilterStrings
            .FilterIndex = 1 + WADOutputFormat.FilterIndex(aInputFormat)
            .DefaultExt = WADOutputFormat.FileExtension(aInputFormat)
            Dim aResult As System.Windows.Forms.DialogResult
            If iParentForm IsNot Nothing Then
                aResult = .ShowDialog(iParentForm)
            Else
                aResult = .ShowDialog(System.Windows.Forms.Form.ActiveForm)
            End If
            If aResult = System.Windows.Forms.DialogResult.Abort Or _
                aResult = System.Windows.Forms.DialogResult.Cancel Or _
                aResult = System.Windows.Forms.DialogResult.Ignore Or _
                aResult = System.Windows.Forms.DialogResult.No Then
                Return False
            End If
            aFilename = .FileName
            aInputFormat = WADOutputFormat.FilterIndex2OutputFormat(.FilterIndex - 1)
        End With
        common.appl.Log.Push("User selected file '" & aFilename & "' and OutputFormat:  " & aInputFormat.ToString & "' from Open FileDialog")
        ' An empty path counts as failure, just as a zero length does in the sibling methods.
        If aFilename = String.Empty Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Shared Function GetSourceFilename(ByRef iFilename As String, _
                                             ByVal iTitle As String, _
                                             ByVal iExtension As String, _
                                             Optional ByVal idlgOpenFileDialog As System.Windows.Forms.OpenFileDialog = Nothing, _
                                             Optional ByVal iParent As Form = Nothing) As Boolean
        ' Open-file counterpart of GetTargetFilename. Here only Cancel and None count as
        ' cancellation, and no DefaultExt is set, so the typed name is returned as entered.
        If idlgOpenFileDialog Is Nothing Then
            idlgOpenFileDialog = New System.Windows.Forms.OpenFileDialog
        End If
        With idlgOpenFileDialog
            .Title = iTitle
            .CheckFileExists = True
            .FileName = iFilename
            .Filter = GetFileFilterString(iExtension)
            Dim aResult As System.Windows.Forms.DialogResult
            If iParent IsNot Nothing Then
                aResult = .ShowDialog(iParent)
            Else
                aResult = .ShowDialog(System.Windows.Forms.Form.ActiveForm)
            End If
            If aResult = System.Windows.Forms.DialogResult.Cancel Or _
                aResult = System.Windows.Forms.DialogResult.None Then
                Return False
            End If
            iFilename = .FileName
        End With
        common.BExTrace.TraceLog("User selected file '" & iFilename & "' from Open FileDialog")
        If Len(iFilename) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    '----------------------------------------------------------------------------
    Private Shared Function GetFileFilterString(ByVal iExtension As String) As String
        ' Maps an extension to a localized filter in the description|pattern form FileDialog
        ' expects. htm and html share one entry listing both patterns, and any other extension
        ' falls back to all files.
        If iExtension = "ivu" Then
            Return WADR3Text.R3Text("ID_WP_IVIEW_FILES", "iView files") & " (*.ivu)|*.ivu"
        ElseIf iExtension = "exe" Then
            Return WADR3Text.R3Text("ID_WP_EXE_FILES", "Executable files") & " (*.exe)|*.exe"
        ElseIf iExtension = "html" Or iExtension = "htm" Then
            Return WADR3Text.R3Text("ID_WP_HTML_FILES", "HTML files") & " (*.htm, *.html)|*.htm; *.html"
        Else
            Return WADR3Text.R3Text("ID_WP_ALL_FILES", "All files") & " (*.*)|*.*"
        End If
    End Function

    ''' <summary>
    ''' Loads the object data and the use list into the shared UseListDialog and runs it, so each
    ''' call overwrites the previous call's settings. SetObjectInfo receives the text before the
    ''' name, unlike this method's parameter order.
    ''' </summary>
    Public Shared Sub ShowUseList(ByVal iObjType As String, _
                                  ByVal iObjName As String, _
                                  ByVal iObjText As String, _
                                  ByVal iUseList As Object)
        With UseListDialog
            .SetObjectInfo(iObjType, iObjText, iObjName)
            .UseList = iUseList
            .Run()
        End With
    End Sub

End Class
