' Moves 3.x web templates between the designer and the BW backend through RZX2 RFC calls. It loads
' a template by name, uploads an HTML file as a template, probes and releases locks, and merges
' backend item and query-view data into a template being edited. Most backend steps create the RFC
' tables, fill one parameter row, call the function module and pass a nonzero return code to
' HandleSubRc, whose abort flag jumps to an abortOn label returning Nothing or False. The public
' entry points wrap the private workers with busy state, trace log and status bar messages.
Imports System.Xml

Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.common.appl.Log
Imports com.sap.bi.et.common.HelperFunctions
Imports com.sap.bi.et.common.BExGlobal
Imports com.sap.bi.et.common.BExSB
Imports com.sap.bi.et.common.BExSB.BExSBMsg
Imports com.sap.bi.et.wad.pageobjects
Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.Communication.RZX2
Imports com.sap.bi.et.Communication.CommunicationFactory
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.wad.wadconversion


''' <summary>
''' All members are Shared and the class keeps no fields, so every call works only with its
''' arguments and the RFC tables it creates itself.
''' </summary>
Public Class WADBackendTemplate35Services

#Region "Load Template Without Dialog"


    '-----------------------------------------------------------------------------------------------------'
    ' 1) TemplateLoadWithOutDialog                                                                      ===>
    '-----------------------------------------------------------------------------------------------------'

#Region "TemplateLoadWithoutDialog"

#Region "LoadTemplate35"

    ''' <summary>
    ''' Loads a template by technical name and reports the outcome. With iWithStatus the busy text
    ''' is shown first and the final status bar message reports success or failure; without it, only
    ''' the busy state is stopped at the end. iAsCopy is passed through, so both the backend copy
    ''' flag and the IsNew state of the result follow it. Returns Nothing when the backend finds no
    ''' template or a failed call aborts.
    ''' </summary>
    Friend Shared Function LoadTemplate35BW(ByVal iTechName As String, _
                                            ByVal iEnqueueMode As String, _
                                            ByVal iTemplateFactory As IWebTemplateFactory, _
                                            ByVal iTemplateFilePAth As String, _
                                            Optional ByVal iWithStatus As Boolean = True, _
                                            Optional ByVal iAsCopy As Boolean = False) As WebTemplate35
        If iWithStatus Then
            SetBusyState(True, WADR3Text.R3Text("ID_DLG_PUB_STATUS_LOADING_WEB_TEMPLATE", "Loading Template '&1' ...", iTechName))
        End If
        BExTrace.TraceLog("Loading Template '" & iTechName & "'...")
        Dim lT As WebTemplate35
        lT = LoadTemplate35IntBW(iTechName, _
                                False, _
                                iEnqueueMode, _
                                iAsCopy)
        If lT Is Nothing Then
            BExTrace.TraceLog("Loading Template '" & iTechName & "' failed")
        Else
            BExTrace.TraceLog("Loading Template '" & iTechName & "' OK")
        End If
        ' In the quiet mode no busy text was set at the start, so only the busy indicator is
        ' stopped; in the status mode the result is reported through the WAD status bar instead.
        If Not iWithStatus Then
            Call SetBusyState(False)
        Else
            If lT Is Nothing Then
                BExSBMgr.SetStatusBarWAD( _
                EnumBEXSBState.eError, _
                WADR3Text.R3Text("ID_DLG_PUB_STATUS_WEB_TEMPLATE_COULD_NOT_BE_LOADED", "Template could not be loaded") _
                )
            Else
                BExSBMgr.SetStatusBarWAD( _
                EnumBEXSBState.eOK, _
                WADR3Text.R3Text("ID_DLG_PUB_STATUS_WEB_TEMPLATE_LOADED", "Template was loaded.") _
                )
            End If
        End If
        Return lT
    End Function

    ''' <summary>
    ''' Performs the RZX2_TEMPLATE_GET round trip: one request row carries the technical name and
    ''' flags, and the first returned template row plus ResultString become a new WebTemplate35.
    ''' Returns Nothing when no template row comes back or HandleSubRc asks to abort.
    ''' </summary>
    Private Shared Function LoadTemplate35IntBW(ByVal iTechName As String, _
                                              ByVal iAsLibrary As Boolean, _
                                              ByVal iEnqueueMode As String, _
                                              Optional ByVal iAsCopy As Boolean = False) As WebTemplate35
        Dim itTemplate As RSZW_TEMPLATETable, itBlobInfo As RSZW_BLOBINFOTable, itBlobData As RSZW_BLOBDATATable
        Dim itItem As RSZW_ITEMTable, itItemAttr As RSZW_ITEMATTRTable
        Dim itItemBlobInfo As RSZW_BLOBINFOTable, itItemBlobData As RSZW_BLOBDATATable
        Dim rfcRC As Integer
        Dim ctTemplate As RSZW_IPAR_TMPLGETTable, ipTemplate As RSZW_IPAR_TMPLGET
        Dim etMessage As RSZW_EPAR_TMPLGETTable
        Dim ResultString As String
        Dim abort As Boolean
        Dim lFileName As String

        ipTemplate = New RSZW_IPAR_TMPLGET

#Region "Show Status Message ---------------------------------------------------------"
        ' Only the non-library path is expected here, and LoadTemplate35BW always passes False;
        ' the assert fires only in debug builds, while release builds continue with the flag as
        ' given.
        Debug.Assert(Not iAsLibrary, "No information provided", "")

        ' Used as the dialog title whenever HandleSubRc reports a return code from this load.
        Dim mTitle As String = WADR3Text.R3Text("ID_DLG_PUB_MSG_TITLE_LOAD_WEB_TEMPLATE", "Load 3x Template")
#End Region


        ' we always read the blob table here
        CommunicationFactory.RZX2.RZX2_TEMPLATE_GET_CreateTables(ctTemplate, itTemplate, itBlobData, itBlobInfo, itItem, itItemAttr, itItemBlobData, itItemBlobInfo, etMessage)

        If rfcRC <> 0 Then
            HandleSubRc(rfcRC, mTitle, abort)
            If abort Then GoTo abortOn
        End If

        ipTemplate.TMPLID = iTechName
        ipTemplate.FILENAME = lFileName
        ipTemplate.WITH_BLOBS = "X"
        ' Flags use "X" for true and an empty string for false, so a normal load sends ITEMLIB and
        ' AS_COPY empty.
        ipTemplate.ITEMLIB = IIf(iAsLibrary, "X", "")
        ipTemplate.ENQUEUE_MODE = iEnqueueMode
        ipTemplate.AS_COPY = IIf(iAsCopy, "X", "")
        ctTemplate.Add(ipTemplate)

        ' Starts empty; after the call its content becomes the template's document text through
        ' SetXMLHTMLFromString.
        ResultString = ""
        CommunicationFactory.RZX2.RZX2_TEMPLATE_GET(rfcRC, ResultString, ctTemplate, itTemplate, itBlobData, itBlobInfo, itItem, itItemAttr, itItemBlobData, itItemBlobInfo, etMessage)

        If rfcRC <> 0 Then
            HandleSubRc(rfcRC, mTitle, abort)
            If abort Then GoTo abortOn
        End If

        ' An empty template table means the name is unknown to the backend; that case shares the
        ' abort exit and yields Nothing.
        If itTemplate.Count <> 0 Then  'Templ found and loaded
            'create template
            'only first row processed
            Dim lTemplate As WebTemplate35 = CreateTemplateFromRow(itTemplate(0))
            SetXMLHTMLFromString(lTemplate, ResultString, True)
            lTemplate.BEKnown = True
            ' For a copy IsNew becomes True, overriding the False that CreateTemplateFromRow set;
            ' otherwise it stays False.
            If iAsCopy Then
                lTemplate.IsNew = True
            Else
                lTemplate.IsNew = False
            End If
            ' Set last, after document text and flags, so the freshly loaded template starts in
            ' the unmodified state.
            lTemplate.IsModified = False 'get rid of events modify event
            Return lTemplate
        Else
            GoTo abortOn
        End If

abortOn:
        Return Nothing

    End Function

    'ensure as single point-of-entry for html-parameter setting from R/3 string input
    'provided via RFC. BWNeedsMIME: indicates required mime massage for pass
    '                               back to R/3
    Private Shared Function SetXMLHTMLFromString(ByVal iTemplate As WebTemplate35, _
                                                 ByVal iString As String, _
                                                 ByVal iSet3xString As Boolean) As Integer
        Debug.Assert(iTemplate IsNot Nothing, "No information provided", "")
        ' Returns 0 for a missing template (the assert above fires only in debug builds) and 1
        ' once the text is applied.
        If iTemplate Is Nothing Then Return 0
        iTemplate.SetDocumentText(iString)
        Return 1
    End Function


#End Region

#End Region


#Region "BackendMerge getReferencedObjects"

    '---------------------------------------------------------------------------------------------------------------------'
    ' 2) TemplateMerge                                                                                                  ===>
    '-----------------------------------------------------------------------------------------------------'


    ''' <summary>
    ''' Gets and sets template properties from backend for later merge:
    ''' lo-level back-end merge information collection function
    ''' </summary>
    ''' <param name="iTemplate">Web-Template Object Whose Properties Are To Be Merged With Back-End</param>
    ''' <param name="eParseErrColl">Error Collection of Potential Merge Errors (Optional)</param>
    ''' <returns>True If Ok/No Data Errors, False If Problems Where Encountered.</returns>
    ''' <remarks>Merge template items, properties, attributes, queries/views</remarks>
    Public Shared Function MergeTemplateBackEndInformationLoadItems(ByVal iTemplate As IWebTemplate, _
                                                                    ByRef eParseErrColl As Collection) As Boolean
        ' The RZX2_TEMPLATE_INFO_GET tables are created fresh on each call; itItem and itQueryView
        ' first carry the request built by GetReferencedObjects and are then read, together with
        ' the attribute and blob tables, by the merge steps below.
        Dim itTemplate As RSZW_TEMPLATETable, itItem As RSZW_ITEMTable, itItemAttr As RSZW_ITEMATTRTable
        Dim itQueryView As RSZW_QUERYVIEWTable
        Dim itBlobInfo As RSZW_BLOBINFOTable, itBlobData As RSZW_BLOBDATATable
        Dim itItemBlobInfo As RSZW_BLOBINFOTable, itItemBlobData As RSZW_BLOBDATATable
        Dim rfcRC As Integer
        Dim ctTemplate As RSZW_IPAR_TMPLINFOGETTable, itpTemplate As RSZW_IPAR_TMPLINFOGET
        Dim etMessage As RSZW_EPAR_TMPLINFOGETTable
        Dim abort As Boolean
        '--- Check if you have to do something...
        'If you have already called this function you have nothing to do 
        'test if BE has to be called again
        If MergeBEHasReferencedObjects(iTemplate) Then
            ' The backend is contacted only when MergeBEHasReferencedObjects finds a library item
            ' or an uninitialized data provider with a technical name; otherwise the result
            ' depends only on the error collection passed in.
            Dim mTitle As String = WADR3Text.R3Text("ID_DLG_PUB_MSG_TITLE_GET_REFERENCED_OBJECTS", "Read referenced objects")

            ' State.ServerCall and the State.Free after the Try block bracket the call; because
            ' exceptions are caught, Free runs whether the call returned or threw.
            State.ServerCall("RZX2.RZX2_TEMPLATE_INFO_GET", Nothing)
            CommunicationFactory.RZX2.RZX2_TEMPLATE_INFO_GET_CreateTables(ctTemplate _
                                                , itItem, itQueryView _
                                                , itBlobData _
                                                , itBlobInfo _
                                                , itItemAttr, itItemBlobData _
                                                , itItemBlobInfo, etMessage _
                                                , itTemplate _
                                                )
            If rfcRC <> 0 Then
                HandleSubRc(rfcRC, mTitle, abort)
                If abort Then GoTo abortOn
            End If

            itpTemplate = New RSZW_IPAR_TMPLINFOGET
            itpTemplate.TMPLID = iTemplate.TechName
            itpTemplate.CHECK_EXISTANCE = ""
            ' Template data is requested only when the template already has a technical name; a
            ' template without one still gets its referenced items and views looked up.
            itpTemplate.READ_TMPLDATA = IIf(Len(iTemplate.TechName) > 0, "X", "")
            ctTemplate.Add(itpTemplate)

            'from the template get the items referenced in the template
            GetReferencedObjects(iTemplate, itItem, itQueryView)

            'we'll attempt to try to start off the native BW logger functions
            '    start and stop calls around this function
            Try
                CommunicationFactory.RZX2.RZX2_TEMPLATE_INFO_GET(rfcRC, ctTemplate, itItem, itQueryView _
                                                    , itBlobData, itBlobInfo, itItemAttr _
                                                    , itItemBlobData, itItemBlobInfo, etMessage _
                                                    , itTemplate _
                                                    )
                'do not implement this on the old code
                Dim result As BICS_PROV_T_MESSAGE = New BICS_PROV_T_MESSAGE
                ' The message object handed over is newly created and empty; an RFC exception
                ' skips this line, and the Catch handler supplies the return code checked below.
                WADRFCMessageDisplay.processRFCResult(result, rfcRC, "", "RZX2_TEMPLATE_INFO_GET")
            Catch rfcexception As System.Exception
                ' remove all lines below as soon as all message analysis is done via logger
                rfcRC = WADRFCMessageDisplay.ProcessRFCException(rfcexception, rfcRC, "RZX2_TEMPLATE_INFO_GET")
            End Try
            State.Free()

            ' After an exception rfcRC holds the value returned by ProcessRFCException, so a
            ' failed call reaches HandleSubRc like a nonzero code.
            If rfcRC <> 0 Then
                HandleSubRc(rfcRC, mTitle, abort)
                If abort Then GoTo abortOn
            End If

            'deal with blob data separately - set blobs first
            Call SetTemplateBlobs(iTemplate, itBlobInfo, itBlobData, eParseErrColl)

            'copy all template information from table to template object
            MergeBESetTemplateProps(iTemplate, itItem, itItemAttr, itItemBlobInfo, itItemBlobData, eParseErrColl)

            'set Items
            MergeBESetTemplateItems(iTemplate, itItem, itItemAttr, itItemBlobInfo, itItemBlobData, eParseErrColl)

            'set QueryViews
            MergeBESetTemplateQueryViews(iTemplate, itQueryView, eParseErrColl)
        End If

        ' The merge helpers report a problem either by message box, when eParseErrColl is Nothing,
        ' or as an entry in the collection; only entries affect this result, so without a
        ' collection the function returns True even after errors were shown. Entries already in
        ' the caller's collection also make it return False, as it is never cleared here. Example:
        ' a collection holding only the blob warning from SetTemplateBlobs has Count 1 and gives
        ' False.
        If eParseErrColl IsNot Nothing Then
            If eParseErrColl.Count > 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If

abortOn:
        ' Reached only when HandleSubRc sets abort; the result is then False regardless of the
        ' error collection.
        Return False
    End Function


    'merge items from table into template by looking at template items which do not
    'exist in actual BW version. 
    'ExcludeSuccesullyMergedItems: True = successfully imported items (no msg to user)
    '                                     are excluded from iTemplate.ItemTags
    Private Shared Sub MergeBESetTemplateItems(ByVal iTemplate As IWebTemplate, _
                                               ByVal itItem As RSZW_ITEMTable, _
                                               ByVal itItemAttr As RSZW_ITEMATTRTable, _
                                               ByVal itItemBlobInfo As RSZW_BLOBINFOTable, _
                                               ByVal itItemBlobData As RSZW_BLOBDATATable, _
                                               ByRef eParseErrColl As Collection)
        ' Checks every item tag of the template against the item rows from the backend; each tag
        ' whose library item name has no row produces one inconsistency report, so several tags
        ' naming the same unknown item produce several reports.
        Dim errtext As String, detailstext As String
        Dim eParseErr As ParseErrorMsg

        'loop through all items in template
        For Each elItem As XmlElement In iTemplate.ItemTags
            Dim li As XmlElement = WebItemTag.LibItem(elItem)
            Dim itemTechName As String = ""
            ' A tag without a library item keeps an empty name and is looked up under it, so it is
            ' reported unless some row has an empty ITEMID.
            If li IsNot Nothing Then
                itemTechName = WebLibItem.TechName(li)
            End If
            'if item cannot be led
            If MergeBEGetItemFromTables(itemTechName, itItem, itItemAttr, itItemBlobInfo, itItemBlobData) Is Nothing Then
                errtext = WADR3Text.R3Text("ID_DLG_PUB_MSG_INCONSISTENCY_IN_HTML_SOURCE", "Inconsistency in HTML source: ")
                detailstext = WADR3Text.R3Text("ID_DLG_PUB_MSG_ITEM_NOT_EXISTS_OR_INVALID_CLASS", "Item '&1' does not exist or has invalid class.", itemTechName) & " " & WADR3Text.R3Text("ID_DLG_PUB_MSG_TAG_IS_REMOVED", "Tag is removed ...")
                ' Without a collection the user gets one modal message box per failing item; with
                ' one, the entry's details carry the extra 'when accepting changes' suffix that
                ' the box text lacks.
                If eParseErrColl Is Nothing Then
                    Message.MsgBox(errtext & vbNewLine & detailstext, MsgBoxStyle.Exclamation)
                Else
                    eParseErr = New ParseErrorMsg
                    eParseErr.ErrorText = errtext
                    eParseErr.ErrorDetails = detailstext & WADR3Text.R3Text("ID_WP_ERR_WHEN_ACCPTING_CHANGES", ", when accepting changes")
                    eParseErr.ErrorType = ParseErrorMsg.EnumHTMLEditErrType.eBWObjTag
                    eParseErrColl.Add(eParseErr)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks up the library item named in the template's property tag among the same backend item
    ''' rows that MergeBESetTemplateItems reads; when the template has no property tag nothing
    ''' happens.
    ''' </summary>
    Private Shared Sub MergeBESetTemplateProps(ByVal iTemplate As IWebTemplate, _
                                               ByVal itItem As RSZW_ITEMTable, _
                                               ByVal itItemAttr As RSZW_ITEMATTRTable, _
                                               ByVal itItemBlobInfo As RSZW_BLOBINFOTable, _
                                               ByVal itItemBlobData As RSZW_BLOBDATATable, _
                                               ByRef eParseErrColl As Collection)
        Dim elProp As XmlElement
        Dim elItem As XmlElement
        Dim itemTechName As String

        elProp = iTemplate.PropertyTagNode
        If elProp IsNot Nothing Then
            elItem = iTemplate.GetItem(WebLibItem.TechName(WebItemTag.LibItem(elProp)))
            itemTechName = WebLibItem.TechName(WebItemTag.LibItem(elProp))
            MergeBEGetItemFromTables(itemTechName, itItem, itItemAttr, itItemBlobInfo, itItemBlobData)
        End If

    End Sub

    ''' <summary>
    ''' Validates each data provider against the query-view rows from the backend. A provider whose
    ''' source is missing or unknown is cleared and reported the same way as in the item check: a
    ''' message box without a collection, a ParseErrorMsg entry with one.
    ''' </summary>
    Private Shared Sub MergeBESetTemplateQueryViews(ByVal iTemplate As IWebTemplate, _
                                                    ByVal itQueryView As RSZW_QUERYVIEWTable, _
                                                    ByRef eParseErrColl As Collection)
        Dim iDP As IWebDataProvider
        Dim errtext, detailstext As String
        Dim eParseErr As ParseErrorMsg

        'loop through all items in template
        For Each iDP In iTemplate.DataProvider
            With iDP
                ' A provider without an ID cannot be matched at all, so it is only reported and
                ' left unchanged.
                If Len(.ID) = 0 Then
                    'should not happen (create error)
                    errtext = WADR3Text.R3Text("ID_DLG_PUB_MSG_INCONSISTENCY_IN_HTML_SOURCE", "Inconsistency in HTML source: ")
                    detailstext = WADR3Text.R3Text("ID_DLG_PUB_MSG_DATAPROVIDER_NAME_IS_MISSING", "Data provider name is missing.")
                    If eParseErrColl Is Nothing Then
                        Message.MsgBox(errtext & vbNewLine & detailstext, MsgBoxStyle.Exclamation)
                    Else
                        eParseErr = New ParseErrorMsg
                        eParseErr.ErrorText = errtext
                        eParseErr.ErrorDetails = detailstext
                        eParseErr.ErrorType = ParseErrorMsg.EnumHTMLEditErrType.eBWObjTag
                        eParseErrColl.Add(eParseErr)
                    End If
                Else
                    'Is DataSrcName set in datapro. tag?
                    If Len(.TechnicalName) = 0 Then _
                    .Clear()
                    ' This check runs after the Clear above, so it sees the provider in whatever
                    ' state Clear leaves it; a data-source provider with no technical name is
                    ' reported and cleared again.
                    If .InitialStateType = IWebDataProvider.EnumDataDPInitialStateType.datasrction And Len(.TechnicalName) = 0 Then
                        errtext = WADR3Text.R3Text("ID_DLG_PUB_MSG_INCONSISTENCY_IN_HTML_SOURCE", "Inconsistency in HTML source: ")
                        detailstext = WADR3Text.R3Text("ID_DLG_PUB_MSG_INFOCUBE_NAME_IS_MISSING", "Infocube name is missing.")
                        If eParseErrColl Is Nothing Then
                            Message.MsgBox(errtext & vbNewLine & detailstext, MsgBoxStyle.Exclamation)
                        Else
                            eParseErr = New ParseErrorMsg
                            eParseErr.ErrorText = errtext
                            eParseErr.ErrorDetails = detailstext
                            eParseErr.ErrorType = ParseErrorMsg.EnumHTMLEditErrType.eBWObjTag
                            eParseErrColl.Add(eParseErr)
                        End If
                        .Clear()
                    End If
                    ' Example: provider 'DP_1' with technical name 'Q1', view not initialized, and
                    ' no row with QUERYVIEWID 'Q1' in itQueryView; GetViewFromTables returns
                    ' False, 'Q1' is reported as missing and the provider is cleared. A provider
                    ' whose view is already initialized always passes.
                    If Len(.TechnicalName) > 0 Then
                        Dim testTechNameOnly As Boolean = True
                        '   a) test if the query view needs to be merged
                        If Not GetViewFromTables(iDP, .TechnicalName, itQueryView, testTechNameOnly) Then
                            errtext = WADR3Text.R3Text("ID_DLG_PUB_MSG_INCONSISTENCY_IN_HTML_SOURCE", "Inconsistency in HTML source: ")
                            detailstext = WADR3Text.R3Text("ID_DLG_PUB_MSG_QUERY_OR_VIEW_NOT_EXISTS", "Query/View '&1' does not exist.", .TechnicalName)
                            If eParseErrColl Is Nothing Then
                                Message.MsgBox(errtext & vbNewLine & detailstext, MsgBoxStyle.Exclamation)
                            Else
                                eParseErr = New ParseErrorMsg
                                eParseErr.ErrorText = errtext
                                eParseErr.ErrorDetails = detailstext
                                eParseErr.ErrorType = ParseErrorMsg.EnumHTMLEditErrType.eBWObjTag
                                eParseErrColl.Add(eParseErr)
                            End If
                            .Clear()
                        End If
                    End If
                End If 'if len(.ID)=0
            End With 'WITH iDp
        Next 'For Each iDp In iTemplate.DataProvider
    End Sub

#End Region

    '----------------------------------------------------------------------------------------------------------'
    ' 2a) additional functions that are required in template merge for accessing the internal backend structures 
    '     possibly to be replaced by respective RFC usage 
    '----------------------------------------------------------------------------------------------------------'


    'Collect the referenced backend objects of the template:
    '  ctItem      (tab of RSZW_ITEM)       <== items of iTemplate.ItemTags
    '  ctQueryView (tab of RSZW_QUERYVIEW)  <== data providers of iTemplate.DataProvider
    Private Shared Sub GetReferencedObjects(ByVal iTemplate As IWebTemplate, _
                                           ByVal ctItem As RSZW_ITEMTable, _
                                           ByVal ctQueryView As RSZW_QUERYVIEWTable)

        Dim qv As RSZW_QUERYVIEW
        Dim itpItem As RSZW_ITEM
        Dim iDPID As String
        Dim iDp As IWebDataProvider
        Dim elItem As XmlElement, li As XmlElement
        Dim itemID As String

        'clear tables 
        ctItem.Clear()
        ' Both tables are emptied first so that the request holds only this template's references,
        ' even if the tables arrived filled.
        ctQueryView.Clear()

        'FIND EVERY REFERENCED ITEM
        For Each elItem In iTemplate.ItemTags
            ' One row is added per tag that has a library item; tags sharing a library item give
            ' repeated rows, since no duplicate check is made.
            li = WebItemTag.LibItem(elItem)
            If li IsNot Nothing Then
                itpItem = New RSZW_ITEM
                itpItem.ITEMID = WebLibItem.TechName(li)
                ctItem.Add(itpItem)
            End If
        Next

        'FIND EVERY REFERENCED QUERY OR INFOCUBE
        For Each iDp In iTemplate.DataProvider
            ' Providers with an initialized view are skipped, matching GetViewFromTables, which
            ' accepts them without a row. The same conditions make MergeBEHasReferencedObjects
            ' return True, so the backend is called only when this method adds at least one row.
            If Not iDp.ViewIsInitialized Then
                With iDp
                    'get DataSrcName (if present)
                    If Len(.TechnicalName) > 0 Then
                        qv = New RSZW_QUERYVIEW
                        ' The same technical name fills both QUERYVIEWID and INFOCUBE; later
                        ' matching in GetViewFromTables uses QUERYVIEWID only.
                        qv.QUERYVIEWID = .TechnicalName
                        qv.INFOCUBE = .TechnicalName
                        ctQueryView.Add(qv)
                    End If
                End With
            End If
        Next
    End Sub


    'Find query view information in backend information structure QUERYVIEW:
    'itQueryView (tab of RSZW_QUERYVIEW)
    Private Shared Function GetViewFromTables(ByVal iDP As IWebDataProvider, _
                                              ByVal iQueryViewId As String, _
                                              ByVal itQueryView As RSZW_QUERYVIEWTable, _
                                              ByVal iTechNameOnly As Boolean) As Boolean
        ' A view read already is not asked for again (see GetReferencedObjects): nothing to merge.
        If iDP.ViewIsInitialized Then Return True
        ' Linear search with an exact string comparison on QUERYVIEWID; it returns on the first
        ' match, and an empty table gives False.
        For Each ldQueryView As RSZW_QUERYVIEW In itQueryView
            If ldQueryView.QUERYVIEWID = iQueryViewId Then Return True
        Next
        Return False
    End Function

    'rebuild backend items structure
    '  itItem    (tab of RSZW_ITEM)         
    '  itItemAttr (tab of RSZW_ITEMATTR)     
    '  itItemBlobInfo(tab of RSZW_BLOBINFO)  
    '  itItemBlobData(tab of RSZW_BLOBDATA) 
    'returns nothing if iItemId is not included in table itItem 
    Private Shared Function MergeBEGetItemFromTables(ByVal iItemId As String, _
                    ByVal itItem As RSZW_ITEMTable, _
                    ByVal itItemAttr As RSZW_ITEMATTRTable, _
                    ByVal itItemBlobInfo As RSZW_BLOBINFOTable, _
                    ByVal itItemBlobData As RSZW_BLOBDATATable) As XmlElement
        'Merge current BE structures: find item and rebuild it with its attributes:
        For Each ldItem As RSZW_ITEM In itItem
            ' Only the first matching item row is used; its attributes come from every itItemAttr
            ' row with the same ITEMID, scanning the whole attribute table.
            If ldItem.ITEMID = iItemId Then
                ' The element belongs to a new, separate XmlDocument, so it must be imported
                ' before it can be inserted into another document.
                Dim elLibItem As XmlElement = New XmlDocument().CreateElement("libitem")
                elLibItem.SetAttribute("name", iItemId)
                For Each ldItemAttr As RSZW_ITEMATTR In itItemAttr
                    ' SetAttribute overwrites an existing attribute, so a later row with the same
                    ' ATTRNAME wins, and a row named 'name' would replace the item name set above.
                    ' Example: ITEMID 'TABLE_1' with rows (WIDTH, 100) and (WIDTH, 200) yields a
                    ' libitem element with name 'TABLE_1' and WIDTH '200'.
                    If ldItemAttr.ITEMID = iItemId Then elLibItem.SetAttribute(ldItemAttr.ATTRNAME, ldItemAttr.VALUE)
                Next
                Return elLibItem
            End If
        Next
        ' Nothing signals that the item is unknown to the backend; MergeBESetTemplateItems turns
        ' that into an inconsistency report.
        Return Nothing
    End Function

    'Cache the template blob data incoming RFCs.
    Private Shared Sub SetTemplateBlobs(ByVal iTemplate As IWebTemplate, _
                                       ByVal etBlobInfo As RSZW_BLOBINFOTable, _
                                       ByVal etBlobData As RSZW_BLOBDATATable, _
                                       ByRef eParseErrColl As Collection)
        ' Only the presence of both tables is checked. When either is Nothing and a collection
        ' exists, a warning entry is added, and because the caller counts all entries this warning
        ' alone makes the merge return False. Without a collection a missing table is not reported
        ' at all.
        If Not (etBlobInfo IsNot Nothing And etBlobData IsNot Nothing) AndAlso eParseErrColl IsNot Nothing Then
            Dim eParseErr As New ParseErrorMsg
            eParseErr.ErrorText = WADR3Text.R3Text("ID_WP_ERR_NO_BLOBINFO_DATA", "No BlobInfo/BlobData available.")
            eParseErr.ErrorType = ParseErrorMsg.EnumHTMLEditErrType.eWarning
            eParseErrColl.Add(eParseErr)
        End If
    End Sub


    'This function has no information about non-visible items.
    'If it returns FALSE, no RFC call is made to collect backend information.
    'If function returns TRUE, RFC 'RSZW_TEMPLATE_INFO_GET' is called to collect
    '  information about ALL items, in the template and NOT in the template.
    Private Shared Function MergeBEHasReferencedObjects(ByVal iTemplate As IWebTemplate) As Boolean
        Dim found As Boolean = False
        For Each elItem As XmlElement In iTemplate.ItemTags
            ' The loops run to the end even after a hit. True means GetReferencedObjects will put
            ' at least one row into the request tables.
            If WebItemTag.LibItem(elItem) IsNot Nothing Then found = True
        Next
        For Each iDP As IWebDataProvider In iTemplate.DataProvider
            If Not iDP.ViewIsInitialized AndAlso Len(iDP.TechnicalName) > 0 Then found = True
        Next
        Return found
    End Function


#End Region

#Region "BackendSave"
    '----------------------------------------------------------------------------------------------------------------------'
    '3) Save Template                                                                                                 ===>
    '----------------------------------------------------------------------------------------------------------------------'

    Friend Shared Function CreateTemplateFromRow(ByVal iRow As RSZW_TEMPLATE) As WebTemplate35
        ' ITEMLIB 'X' marks an item library; any other value, a blank included, gives a normal
        ' template.
        Dim lIsLib As Boolean = iRow.ITEMLIB = "X"
        Dim lTechName As String = iRow.TMPLID
        Dim lText As String = iRow.TEXT

        Dim NewWebTemplate As WebTemplate35 = WebTemplate35.CreateNewTemplate(False, lTechName, lText)
        ' Marks the template as existing on the backend; LoadTemplate35IntBW sets IsNew again for
        ' copies and then clears IsModified.
        NewWebTemplate.IsNew = False

        NewWebTemplate.IsItemLib = lIsLib

        Return NewWebTemplate
    End Function

    Public Shared Function UploadTemplate35(ByVal iFullFileName As String, _
                                        ByVal iTSC As WADObjectSaveContext) As Boolean

        ' Unpacks the save context into the detailed overload, whose iWithStatus default of True
        ' turns on status bar reporting.
        Return UploadTemplate35(iTSC.Overwrite, _
                               iTSC.TechName, _
                               iTSC.Text, _
                               iTSC.Role, _
                               iTSC.Node, _
                               iFullFileName)
    End Function

    Friend Shared Function UploadTemplate35(ByVal iOverwrite As Boolean, _
                                        ByVal iTechName As String, _
                                        ByVal iText As String, _
                                        ByVal iRole As String, _
                                        ByVal iNode As String, _
                                        ByVal iFilename As String, _
                          Optional ByVal iWithStatus As Boolean = True) As Boolean

        ' Unlike the load wrapper, this one always shows the busy text; in the quiet mode the busy
        ' state is stopped again at the end.
        SetBusyState(True, WADR3Text.R3Text("ID_DLG_PUB_STATUS_UPLOADING_TEMPLATE", "Uploading template '&1' as file to server...", iTechName))
        BExTrace.TraceLog("Uploading Template '" & iTechName & "'...")
        Dim lT As Boolean
        lT = UploadTemplate35Int(iOverwrite, _
                    iTechName, _
                    iText, _
                    iRole, _
                    iNode, _
                    iFilename _
                    )
        If Not lT Then
            BExTrace.TraceLog("Uploading Template '" & iTechName & "' failed")
        Else
            BExTrace.TraceLog("Uploading Template '" & iTechName & "' OK")
        End If
        If Not iWithStatus Then
            Call SetBusyState(False)
        Else
            If Not lT Then
                BExSBMgr.SetStatusBarWAD( _
                EnumBEXSBState.eError, _
                WADR3Text.R3Text("ID_DLG_PUB_STATUS_TEMPLATE_COULD_NOTBE_UPLOADED", "Template could not be uploaded as file to server") _
                )
            Else
                BExSBMgr.SetStatusBarWAD( _
                EnumBEXSBState.eOK, _
                WADR3Text.R3Text("ID_DLG_PUB_STATUS_UPLOADED_TEMPLATE", "Template was uploaded as file to server.") _
                )
            End If
        End If
        Return lT
    End Function

    Private Shared Function ConstructTemplateFilename(ByVal iTechName As String, _
                                                     ByVal iTemplateFilePath As String) As String
        ' The path is prepended as is, with no separator added, so it must end with one: path
        ' 'dir\' and name 'ZT1' give 'dir\ZT1.htm'.
        Return iTemplateFilePath & iTechName & ".htm"
    End Function

    'see UploadTemplate35
    Private Shared Function UploadTemplate35Int(ByVal iOverwrite As Boolean, _
                                               ByVal iTechName As String, _
                                               ByVal iTxtLG As String, _
                                               ByVal iRole As String, _
                                               ByVal iNode As String, _
                                               ByVal iFullFilename As String) As Boolean
        ' Uploads the HTML file through RZX2_TEMPLATE_SET. One parameter row describes how to
        ' store it, one template row carries the name and text, and the file content goes as the
        ' HTML string. Returns False for an empty file name or an aborting return code.
        Dim rfcRC As Integer
        Dim abort As Boolean
        Dim mTitle As String
        Dim ctTemplate As RSZW_IPAR_TMPLSETTable, ipTemplate As RSZW_IPAR_TMPLSET
        Dim etMessage As RSZW_EPAR_TMPLSETTable

        Dim itTemplate As RSZW_TEMPLATETable, itBlobInfo As RSZW_BLOBINFOTable, itBlobData As RSZW_BLOBDATATable
        Dim ctRSZWName As String()

        'Begin: ======================================================================================================================================================================
        If iFullFilename <> String.Empty Then

            Debug.Assert(Not GlobalConst.TrueWAD70, "No information provided", "")
            ipTemplate = New RSZW_IPAR_TMPLSET
            Debug.Fail("NYI", "")

            ReDim ctRSZWName(0)

            mTitle = WADR3Text.R3Text("ID_DLG_PUB_MSG_TITLE_SAVE_TEMPLATE", "Save Template")

            CommunicationFactory.RZX2.RZX2_TEMPLATE_SET_CreateTables(ctTemplate, itBlobData _
                                                      , itBlobInfo, itTemplate, etMessage _
                                                      )
            If rfcRC <> 0 Then
                HandleSubRc(rfcRC, mTitle, abort)
                If abort Then GoTo abortOn
            End If

            ipTemplate.TMPLID = iTechName
            ipTemplate.FILENAME = iFullFilename
            ' Overwriting sends IS_NEW as a blank; otherwise IIfString yields 'X', because
            ' iOverwrite is False in that branch.
            If iOverwrite Then
                ipTemplate.IS_NEW = " "
            Else
                ipTemplate.IS_NEW = IIfString(iOverwrite = False, "X", " ")
            End If
            ' SafeR3String sends Nothing or an empty role or node as a single blank.
            ipTemplate.ROLE = SafeR3String(iRole)
            ipTemplate.NODE = SafeR3String(iNode)
            'As empty string in communication to R/3 results in a bad error, send " "
            ipTemplate.DEQUEUE_MODE = " "
            If ipTemplate.DEQUEUE_MODE = String.Empty Then
                ipTemplate.DEQUEUE_MODE = " "
            End If
            ' IIfString with a constant False always gives a blank, so role-reference-only saving
            ' here and the item-library flag below are both off for uploads.
            ipTemplate.SAVEROLEREFONLY = IIfString(False, "X", " ")
            ipTemplate.ENQUEUE_MODE = " "
            ctTemplate.Add(ipTemplate)

            'Parameter Table 
            Dim eTmpl As RSZW_TEMPLATE = New RSZW_TEMPLATE
            eTmpl.TMPLID = iTechName
            eTmpl.TEXT = iTxtLG
            eTmpl.TYPE = "00"
            eTmpl.ITEMLIB = IIfString(False, "X", " ")
            eTmpl.VARIABLESCREEN = " "
            eTmpl.STATELESS = " "   'ATTENTION THIS FIELD DOES NOT EXIST IN ABAP-STRUCTURE, BUT IS NECESSARY FOR UPLOAD TO WORK
            itTemplate.Add(eTmpl)

            ' The version is compared as text, so any version string sorting below '30A03' calls
            ' SAPGUI2front first. That function always returns True, so the upload runs in both
            ' cases and OrElse only decides whether the GUI is brought forward.
            If CommunicationFactory.SAPConnection.ServerVersion >= "30A03" OrElse SAPGUI2front() Then

                ' The whole file is read into one string and sent as the template's HTML.
                Dim mHTMLText As String = BExFileServices.FileToStringFN(iFullFilename)

                CommunicationFactory.RZX2.RZX2_TEMPLATE_SET(mHTMLText, rfcRC _
                                , ctTemplate, itBlobData, itBlobInfo _
                                , itTemplate, etMessage _
                                )

                ' On those older servers the GUI made visible above is hidden again right after
                ' the call, before the return code is examined.
                If CommunicationFactory.SAPConnection.ServerVersion < "30A03" Then SAPGUI2invisible()

                If rfcRC <> 0 Then
                    HandleSubRc(rfcRC, mTitle, abort)
                    If abort Then GoTo abortOn
                End If
                ' Reached when the call succeeded or HandleSubRc chose not to abort, so a nonzero
                ' code without an abort still counts as a successful upload.
                Return True
            End If

        End If
        'End: =======================================================================================================================================================================
abortOn:


        Return False
    End Function

    ''' <summary>
    ''' Probes the lock by trying to take it: the template is enqueued as object type 'HT' with the
    ''' given mode, and if that succeeds the lock is released at once and False is returned. Any
    ''' nonzero enqueue code, whatever its cause, is read as 'locked' and gives True.
    ''' </summary>
    Public Shared Function TemplateIsLocked(ByVal iTemplateName As String, ByVal iLockType As String) As Boolean
        Dim rfcRC As Integer
        Dim ctTemplate As RSZW_IPAR_OBJENQUEUETable, ipTemplate As RSZW_IPAR_OBJENQUEUE
        CommunicationFactory.RZX2.RZX2_OBJECT_ENQUEUE_CreateTables(ctTemplate)
        ipTemplate = New RSZW_IPAR_OBJENQUEUE
        ipTemplate.ENQUEUE_MODE = iLockType
        ipTemplate.OBJTYPE = "HT"
        ipTemplate.OBJID = iTemplateName
        ctTemplate.Add(ipTemplate)
        State.ServerCall("RZX2.RZX2_OBJECT_ENQUEUE", Nothing)
        CommunicationFactory.RZX2.RZX2_OBJECT_ENQUEUE(rfcRC, ctTemplate)
        State.Free()

        If rfcRC = 0 Then
            'Send DEQUEUE_MODE: if nothing is sent, whole template table will not be deleted !?
            'lds info for user: nicer would be to react diferent here, depending on error message
            'which might be displayed in future
            Dim iRSZW_IPAR_OBJDEQUEUETable As RSZW_IPAR_OBJDEQUEUETable
            Dim ipDequeue As RSZW_IPAR_OBJDEQUEUE

            CommunicationFactory.RZX2.RZX2_OBJECT_DEQUEUE_CreateTables(iRSZW_IPAR_OBJDEQUEUETable)
            ipDequeue = New RSZW_IPAR_OBJDEQUEUE
            ipDequeue.DEQUEUE_MODE = iLockType
            ipDequeue.OBJTYPE = "HT"
            ipDequeue.OBJID = iTemplateName
            iRSZW_IPAR_OBJDEQUEUETable.Add(ipDequeue)

            State.ServerCall("RZX2.RZX2_OBJECT_DEQUEUE", Nothing)
            CommunicationFactory.RZX2.RZX2_OBJECT_DEQUEUE(rfcRC, iRSZW_IPAR_OBJDEQUEUETable)
            State.Free()

            ' A failed release only raises a trace failure; the result stays False because the
            ' enqueue itself succeeded.
            If rfcRC <> 0 Then
                Trace.Fail("why can the lock not be released anymore?", "")
            End If

            Return False
        Else
            Return True
        End If
    End Function

    'Release all necessary template locks for a shared template
    Public Shared Sub ReleaseLocks(ByVal iTemplate As WebTemplate35, ByVal iLockType As String)
        Dim iRSZW_IPAR_OBJDEQUEUETable As RSZW_IPAR_OBJDEQUEUETable
        Dim rfcRC As Integer
        Dim ipTemplate As RSZW_IPAR_OBJDEQUEUE = New RSZW_IPAR_OBJDEQUEUE
        Dim abort As Boolean
        ' Releases the template's 'HT' lock of the given mode; nothing happens for a template
        ' unknown to the backend or when there is no connection.
        If iTemplate.BEKnown AndAlso CommunicationFactory.Connected() Then
            SetBusyState(True, WADR3Text.R3Text("ID_DLG_PUB_STATUS_RELEASING_LOCKS", "Releasing locks ..."))
            Dim mTitle As String = WADR3Text.R3Text("ID_DLG_PUB_MSG_TITLE_UNLOCK_OBJECT", "Unlock Object")

            ' This ServerCall/Free pair wraps only the table creation; the dequeue call below gets
            ' its own pair.
            State.ServerCall("RZX2.RZX2_OBJECT_DEQUEUE", Nothing)
            CommunicationFactory.RZX2.RZX2_OBJECT_DEQUEUE_CreateTables(iRSZW_IPAR_OBJDEQUEUETable)
            State.Free()
            If rfcRC <> 0 Then
                HandleSubRc(rfcRC, mTitle, abort)
                If abort Then GoTo abortOn
            End If
            ipTemplate.OBJID = iTemplate.TechName
            ipTemplate.OBJTYPE = "HT"
            ipTemplate.DEQUEUE_MODE = iLockType
            iRSZW_IPAR_OBJDEQUEUETable.Add(ipTemplate)

            State.ServerCall("RZX2.RZX2_OBJECT_DEQUEUE", Nothing)
            CommunicationFactory.RZX2.RZX2_OBJECT_DEQUEUE(rfcRC, iRSZW_IPAR_OBJDEQUEUETable)
            State.Free()
            If rfcRC <> 0 Then
                HandleSubRc(rfcRC, mTitle, abort)
                If abort Then GoTo abortOn
            End If
            ' On success the status bar shows the release message and Exit Sub leaves before the
            ' abortOn label, so SetBusyState(False) runs only on the abort path.
            BExSBMgr.SetStatusBarWAD( _
            EnumBEXSBState.eOK, _
            WADR3Text.R3Text("ID_DLG_PUB_STATUS_LOCKS_RELEASED", "Locks were released.") _
            )
            Exit Sub
abortOn:
            Call SetBusyState(False)
        End If
    End Sub
#End Region

#Region "HelperFunctions"

    Private Shared Sub SetBusyState(ByVal iBusyFlag As Boolean, Optional ByVal iText As String = "")
        ' Start and stop both use BExTrace.APPPrefix as key; iText is shown only when busy is
        ' switched on.
        If iBusyFlag Then
            BExSBMgr.StartBusy(BExTrace.APPPrefix)
            BExSBMgr.SetStatusBar(EnumBEXSBState.eBusy, iText)
        Else
            BExSBMgr.StopBusy(BExTrace.APPPrefix)
        End If
    End Sub

    '''<summary>
    ''' Ensures the gui2front
    '''gets called and ensures backward-compatibility to previous versions.
    ''' </summary>
    ''' <returns>True</returns>
    ''' <remarks>Ususally triggers gui screen update</remarks>
    Public Shared Function SAPGUI2front() As Boolean
        ' SPI_SETFOREGROUNDLOCKTIME with 0 sets the Windows foreground lock timeout to zero, so a
        ' window can be brought to the foreground without waiting.
        GlobFuncDef.SystemParametersInfo(GlobFuncDef.SPI_SETFOREGROUNDLOCKTIME, 0, 0, 0)

        CommunicationFactory.RSAH.RSAH_ENSURE_GUI_VISIBLE("X")
        ' Always True, so it can sit inside the OrElse condition in UploadTemplate35Int without
        ' changing its outcome.
        Return True
    End Function

    '''<summary>
    ''' Hides the GUI again after SAPGUI2front
    '''for servers older than 30A03, see UploadTemplate35Int.
    ''' </summary>
    ''' <returns>True</returns>
    ''' <remarks>Ususally triggers gui screen update</remarks>
    Private Shared Function SAPGUI2invisible() As Boolean
        ' The blank flag is the counterpart of the 'X' sent by SAPGUI2front.
        CommunicationFactory.RSAH.RSAH_ENSURE_GUI_VISIBLE(" ")
        Return True
    End Function

    Private Shared Function SafeR3String(ByVal iStr As String) As String
        ' Maps Nothing and the empty string to a single blank; any other value, including a string
        ' of blanks, passes through unchanged.
        If iStr Is Nothing OrElse iStr = String.Empty Then
            Return " "
        Else
            Return iStr
        End If
    End Function
#End Region

End Class
