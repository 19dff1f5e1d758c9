' Shared user-interface helpers for a web template designer: saving, uploading and deleting
' templates behind confirmation dialogs, building unique time-stamped names, converting RGB
' colours to and from text, and launching help, documentation, queries and views through backend
' calls. Saving runs from the prompt methods into DoSaveTemplateInt, which checks the template's
' XML, gets a save context from a dialog or from the template itself, and hands the work to
' WADBackendTemplateServices before clearing the modified state. UniqueNameWithDate keeps the last
' timestamp it issued in shared state, so successive names in one process never share a timestamp.
' Most members are Shared; the help, documentation, F4 lookup and one HandleGetDocHTMLError
' overload need an instance.
Option Explicit On
Option Strict Off

Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.wad.wadconst.GlobalConst
Imports com.sap.bi.et.WAD.WADLowLevelServices
Imports System.Windows.Forms
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.wad.WADConversion
Imports System.Xml
Imports com.sap.bi.et.wad.pageobjects
Imports com.sap.bi.et.wad.WADLowLevelServices.WADOSDialogues
Imports com.sap.bi.et.common.util

Public Class WADBackendUIServices

    Private Const gcVirtualIIDPrefix As String = "!IID_"
    Private Const gcMaxCounter As Integer = 1

    Private Shared psInitialized As Boolean
    Private Shared gIIDCounter As String
    ''' <summary>
    ''' Backing store for DnDObject; being Shared, it holds one drag-and-drop object for the whole
    ''' process, not one per instance.
    ''' </summary>
    Protected Shared oDnDObject As Object


    '#23486 Convert all local date time values to UTC date time values and append in object name.
    'Bug  978334  Max length  = Max length allowed by repository field - #_yyyy1234_hh1234
    Private Shared datePrevBTMP As Date

    ''' <summary>
    ''' Asks for a source file with the html filter, then uploads it under a technical name chosen
    ''' in the save dialog; an empty technical name is passed as the dialog's starting value.
    ''' </summary>
    Public Shared Sub DoUploadTemplate(ByVal iForm As Form)
        Dim loFileName As String
        Dim loTitle As String
        Dim laTemplateTechname As String = ""

        loTitle = WADR3Text.R3Text("ID_WP_MNU_TMPL_UPLOAD", "Upload file to server...")

        If GetSourceFilename(loFileName, loTitle, "html", Nothing, iForm) Then

            DoUI_UploadTemplateFromFile_OS(loFileName, laTemplateTechname, iForm)

        End If

    End Sub

    ''' <summary>
    ''' Returns False when the save dialog is cancelled, which is signalled by a Nothing context;
    ''' otherwise the upload result decides the return value.
    ''' </summary>
    Public Shared Function DoUI_UploadTemplateFromFile_OS(ByVal iFullFileName As String, _
            ByRef aTemplateTechname As String, ByVal iForm As Form) As Boolean
        'aSaveContext

        Dim laSaveContext As WADObjectSaveContext
        Dim laTemplateID As String
        laTemplateID = aTemplateTechname

        laSaveContext = CallSaveDialogForTemplate(laTemplateID, "Select Template For Upload", iForm, False)

        If laSaveContext Is Nothing Then
            'Cancelled
            DoUI_UploadTemplateFromFile_OS = False
            Exit Function
        End If


        ' Copies the local ID back into the caller's ByRef argument only after the dialog was
        ' confirmed, so a cancel leaves the caller's value untouched.
        aTemplateTechname = laTemplateID

        DoUI_UploadTemplateFromFile_OS = WADBackendTemplateServices.UploadTemplate(iFullFileName, laSaveContext)

    End Function

    '' --> use the iForceQuestion when calling this explicitly
    Public Shared Function PromptSaveTemplateIfNecessary(ByVal iTemplate As IWebTemplate, _
            Optional ByVal iForm As Form = Nothing, _
            Optional ByVal iForceQuestion As Boolean = False) As GlobalConst.PromptSaveTemplateResult

        ' Asks only when the stored XML has changed, unless iForceQuestion is set, in which case
        ' the question is shown even for an unchanged template.
        Return PromptSaveTemplateInternal(iTemplate, iForceQuestion, iForm)

    End Function

    Public Shared Function PromptSaveTemplateAlways( _
            ByVal iTemplate As IWebTemplate, _
            Optional ByVal iForm As Form = Nothing) _
            As GlobalConst.PromptSaveTemplateResult

        ' Same as PromptSaveTemplateIfNecessary with the forced flag fixed to True, so the user is
        ' always asked.
        Return PromptSaveTemplateInternal(iTemplate, True, iForm)

    End Function

    ''' <summary>
    ''' Maps the Yes/No/Cancel answer to PromptSaveTemplateResult: No gives NO, Cancel gives
    ''' CANCELED so callers can stop closing, Yes saves and gives YES or YES_SAVEFAILED, and no
    ''' change without forcing gives NOCHANGES without any dialog.
    ''' </summary>
    Private Shared Function PromptSaveTemplateInternal( _
            ByVal iTemplate As IWebTemplate, _
            Optional ByVal iForcedPrompt As Boolean = False, _
            Optional ByVal iForm As Form = Nothing) _
            As GlobalConst.PromptSaveTemplateResult

        'Bug 1294402- either the user is asked to save ,if wadp/wadd is opened or the user is asked to save if any edit is done in template.
        If iTemplate.isStoredXmlHasChanged() Or iForcedPrompt Then

            Select Case Message.MsgBox( _
                    WADR3Text.R3Text("ID_WP_SAVE_CHANGES_TO_TEMPLATE", _
                    "Do you want to save changes to Web Template '&1'?", _
                    iTemplate.TechText()) _
                    , Microsoft.VisualBasic.MsgBoxStyle.YesNoCancel, GlobalConst.AppTitle)

                Case Microsoft.VisualBasic.MsgBoxResult.No
                    '' --> dont save changes, fine!
                    Return PromptSaveTemplateResult.NO

                Case Microsoft.VisualBasic.MsgBoxResult.Cancel
                    '' --> dont save changes and dont close application!!
                    Return PromptSaveTemplateResult.CANCELED

                ' Saves in place (iSaveAs False); a new template still gets a save dialog inside
                ' DoSaveTemplateInt. Option Strict Off lets the IWebTemplate be passed where
                ' WebTemplate is expected, converted at run time.
                Case Microsoft.VisualBasic.MsgBoxResult.Yes

                    '' --> save changes, user pressed Yes
                    If DoSaveTemplateInt(iTemplate, False, iForm) Then
                        '' --> template was saved sucessfully
                        Return PromptSaveTemplateResult.YES

                    Else
                        '' --> template could not be saved fine
                        Return PromptSaveTemplateResult.YES_SAVEFAILED

                    End If

            End Select

        Else
            Return PromptSaveTemplateResult.NOCHANGES

        End If

        Return False

    End Function

    ''' <summary>
    ''' Saves a template and returns True on success. A Nothing template counts as success; an
    ''' invalid or non-accepted XML state, or a cancelled dialog, returns False before anything is
    ''' written.
    ''' </summary>
    Public Shared Function DoSaveTemplateInt( _
            ByVal iTemplate As WebTemplate, _
            ByVal iSaveAs As Boolean, _
            ByVal iForm As Form) _
            As Boolean

        Dim loIId As String = ""
        Dim loTxtLG As String = ""
        Dim loSaveContext As WADObjectSaveContext
        Dim lRet As Boolean
        Dim lPostProcessSaveAsNew As Boolean

        With iTemplate

            If iTemplate Is Nothing Then
                Return True
            End If

            ''check state
            If Not .ObtainValidAcceptedXMLState() Then
                Return False
            End If

            ' Reads as (Not XMLValid) Or XMLAbout, so a template is rejected when its XML is
            ' invalid or when it is in the XMLAbout state.
            If Not .TemplateState.XMLValid Or .TemplateState.XMLAbout Then
                Log.Push("Abandoning DoSaveTemplateInt due to non-xml-format!")
                Return False
            End If

            With iTemplate

                loIId = .TechName
                loTxtLG = .TxtLG

                ' New templates always go through the save dialog, seeded with a unique BTMP name;
                ' its description seed swaps the BTMP prefix for the localized Web Template text,
                ' giving for example that text, a space, then _ and the 15-character timestamp.
                If .IsNew Then
                    Dim lName As String
                    Dim lDescriptionSeed As String

                    '' use current timestamp in UTC to prevent the same name for different BLs for the same user in the same second (which is quite easy if using coreprototype or excel frontend)

                    lName = UniqueNameWithDate("BTMP")
                    lDescriptionSeed = lName.Replace("BTMP", WADR3Text.WADText("021", "Web Template") & " ")

                    loSaveContext = CallSaveDialogForTemplate(lName, lDescriptionSeed, iForm, True)

                    If loSaveContext Is Nothing Then
                        'Cancelled
                        Return False
                    End If

                    lPostProcessSaveAsNew = True

                Else

                    If iSaveAs Then

                        ' Save As seeds the dialog with the current technical name and long text
                        ' so the user edits a copy of them.
                        loSaveContext = CallSaveDialogForTemplate(.TechName, .TxtLG, iForm, True)

                        If loSaveContext Is Nothing Then
                            'Cancelled
                            Return False
                        End If

                        lPostProcessSaveAsNew = True

                    Else
                        ' Plain save of an existing template builds the context straight from the
                        ' template, with no dialog.
                        loSaveContext = New WADObjectSaveContext(iTemplate)

                    End If

                End If

                If Not loSaveContext Is Nothing Then

                    ' Both new and Save As paths use SaveTemplateAs; only an existing template
                    ' saved in place uses SaveTemplate.
                    If (.IsNew Or iSaveAs) Then
                        lRet = WADBackendTemplateServices.SaveTemplateAs(iTemplate, loSaveContext)
                    Else
                        lRet = WADBackendTemplateServices.SaveTemplate(iTemplate, loSaveContext, " ", True)
                    End If

                    ' Post-processing runs only for contexts that came from the save dialog and
                    ' only after the backend save succeeded.
                    If lRet And lPostProcessSaveAsNew Then
                        WADOSDialogues.PostProcessSaveAsNew(loSaveContext)
                    End If

                    If lRet Then
                        ' Records the saved XML as the stored baseline and clears the modified
                        ' flag, so later checks see the template as unchanged.
                        .LastStoredXml = .CurrentBestXML
                        .IsModified = False
                    End If

                    Return lRet

                Else
                    Return lRet

                End If

            End With

        End With

    End Function

    ''' <summary>
    ''' Returns the prefix, an underscore and a UTC timestamp in yyyyMMdd_HHmmss form, kept within
    ''' 40 characters. The timestamp is 15 characters, so the prefix is cut to 40 - 15 - 1 = 24
    ''' characters; BTMP gives a 20-character name.
    ''' </summary>
    Public Shared Function UniqueNameWithDate(ByVal iPrefix As String) As String
        Dim lLastLenName As Integer
        '' use current timestamp in UTC to prevent the same name for different BLs for the same user in the same second (which is quite easy if using coreprototype or excel frontend)
        Dim tmpDate As Date = Date.UtcNow
        ' Never goes back behind the last issued timestamp, even if the clock moved backwards.
        If tmpDate < datePrevBTMP Then
            tmpDate = datePrevBTMP
        End If
        ' Two calls within the same second would give the same name, so the second is pushed one
        ' second past the previous value; each issued timestamp is therefore at least one second
        ' later than the one before.
        If tmpDate < datePrevBTMP.AddSeconds(1) Then
            tmpDate = tmpDate.AddSeconds(1)
        End If
        ' Shared across all callers of this method, whatever prefix they pass, so the one-second
        ' spacing applies to every name it makes.
        datePrevBTMP = tmpDate
        UniqueNameWithDate = tmpDate.ToString("yyyyMMdd_HHmmss")

        lLastLenName = 40 - Len(UniqueNameWithDate) - 1

        UniqueNameWithDate = Left(iPrefix, lLastLenName) & _
                "_" & UniqueNameWithDate

    End Function

    ''' <summary>
    ''' Only tells the user and writes a log entry; closing the template is left to the caller.
    ''' </summary>
    Public Shared Sub HandleGetDocHTMLError(ByVal iTemplate As WebTemplate)
        '' html stuff could not be inferred from page
        Message.MsgBox(WADR3Text.R3Text("ID_WP_DHTML_ERR", _
                "An internal error occurred when parsing the template's HTML code.") _
                & vbCrLf & WADR3Text.R3Text("ID_WP_CLOSE_TMPL_WO_SAVE", "The template will be closed without changes."), _
                MsgBoxStyle.OkOnly, GlobalConst.AppTitle)
        '' template's html could not be read -- display error message, and abandon current template
        Log.Push("Template '" & iTemplate.TechName & "'closed because HTML could not be read from DHTML control.")

    End Sub

    ''' <summary>
    ''' Process-wide slot for the object being dragged; setting it replaces any previous value.
    ''' </summary>
    Public Shared Property DnDObject() As Object
        Get
            Return oDnDObject
        End Get
        Set(ByVal Value As Object)
            oDnDObject = Value
        End Set
    End Property

    Public ReadOnly Property EventsLocked() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A Nothing template returns True without asking; otherwise True only when the user answers
    ''' Yes.
    ''' </summary>
    Public Shared Function PromptTemplateDelete(ByVal iTemplate As IWebTemplate) As Boolean
        If iTemplate Is Nothing Then
            Return True

        Else
            Return Message.MsgBox( _
                    WADR3Text.R3Text("ID_WP_DEL_TEMPLATE", _
                    "Do you really want to delete template '&1'?", _
                    iTemplate.TechText()), _
                    MsgBoxStyle.YesNo, GlobalConst.AppTitle) = MsgBoxResult.Yes

        End If

    End Function

    ''' <summary>
    ''' Same rule as PromptTemplateDelete: Nothing returns True without a dialog, otherwise True
    ''' only on Yes. The item's name is read from the XML element through WebLibItem.TechName.
    ''' </summary>
    Public Shared Function PromptItemDelete(ByVal iItem As XmlElement) As Boolean
        If iItem Is Nothing Then
            Return True

        Else
            Return Message.MsgBox( _
                    WADR3Text.R3Text("ID_WP_DEL_ITEM", _
                    "Do you really want to delete IWeb item '&1'?", _
                    WebLibItem.TechName(iItem)), _
                    MsgBoxStyle.YesNo, GlobalConst.AppTitle) = MsgBoxResult.Yes

        End If

    End Function

    ''' <summary>
    ''' Returns the context from the new-item dialog, or Nothing when the dialog was cancelled;
    ''' iWithMessage is not read here.
    ''' </summary>
    Public Shared Function CreateNewWebLibItemXXXyz(ByVal iWithMessage As Boolean, Optional ByVal iForm As Form = Nothing) As WADObjectSaveContext
        Dim lSaveContext As WADObjectSaveContext
        lSaveContext = CallSaveDialogforNewWebLibItem(iForm)
        If lSaveContext Is Nothing Then
            Return Nothing
        Else
            Return lSaveContext
        End If

    End Function

    Private Function Str2Byte(ByRef s As String) As Byte
        If Len(s) = 0 Then
            Str2Byte = 0
        Else
            Str2Byte = "&H" + s
        End If


    End Function

    ''' <summary>
    ''' Sends a single-row launch request with TLOGO !HLP and the help ID as object name through the
    ''' RSZX_BDN_LAUNCH backend call.
    ''' </summary>
    Public Sub DisplayHelp(Optional ByVal iHelpId As String = "1A456A3BADC1B315E10000000A114084")
        Dim lImportTable As Communication.RZX0.RSZX_IPAR_BDN_LAUNCHTable
        Dim lExportTable As Communication.RZX0.RSZX_EPAR_BDN_LAUNCHTable
        Dim lSError As Integer
        Dim lImportEntry As New Communication.RZX0.RSZX_IPAR_BDN_LAUNCH


        lImportTable = New Communication.RZX0.RSZX_IPAR_BDN_LAUNCHTable
        lImportEntry.TLOGO = "!HLP"
        lImportEntry.OBJECT_NAME = iHelpId
        lImportTable.Add(lImportEntry)

        ' Bidirectional call function module 'RSZX_BDN_LAUNCH_iPAR1'
        Communication.CommunicationFactory.RZX0.rszxBDNLaunch(lImportTable, lExportTable, lSError)

    End Sub

    Public Sub DisplayDocumentation(ByVal iTlogoId As String, ByVal iObjectId As String, Optional ByVal iReadOnly As Boolean = False)
        Dim lImportTable As Communication.RZX0.RSZX_IPAR_BDN_LAUNCHTable
        Dim lExportTable As Communication.RZX0.RSZX_EPAR_BDN_LAUNCHTable
        Dim lSError As Integer
        Dim lImportEntry As New Communication.RZX0.RSZX_IPAR_BDN_LAUNCH


        lImportTable = New Communication.RZX0.RSZX_IPAR_BDN_LAUNCHTable
        lImportEntry.TLOGO = iTlogoId
        lImportEntry.OBJECT_NAME = iObjectId

        ' Uses the X / blank convention for the flag: X when read-only, a single space otherwise.
        lImportEntry.READ_ONLY = IIf(iReadOnly, "X", " ")
        lImportTable.Add(lImportEntry)

        ' Bidirectional call function module 'RSZX_BDN_LAUNCH_iPAR1'
        Communication.CommunicationFactory.RZX0.rszxBDNLaunch(lImportTable, lExportTable, lSError)

    End Sub

    ''' <summary>
    ''' Instance overload for IWebTemplate; it shows the same message and writes the same log entry
    ''' as the Shared WebTemplate overload.
    ''' </summary>
    Public Sub HandleGetDocHTMLError(ByVal iTemplate As IWebTemplate)
        '' html stuff could not be inferred from page
        Message.MsgBox(WADR3Text.R3Text("ID_WP_DHTML_ERR", _
                "An internal error occurred when parsing the template's HTML code.") _
                & vbCrLf & WADR3Text.R3Text("ID_WP_CLOSE_TMPL_WO_SAVE", "The template will be closed without changes."), _
                MsgBoxStyle.OkOnly, GlobalConst.AppTitle)
        '' template's html could not be read -- display error message, and abandon current template
        Log.Push("Template '" & iTemplate.TechName & "'closed because HTML could not be read from DHTML control.")
    End Sub

    ''' <summary>
    ''' Splits a colour integer whose low byte is red, the next byte green and the third blue, and
    ''' writes it as RGB(r,g,b). Example: 33023 gives r = 33023 Mod 256 = 255, g = 128 Mod 256 =
    ''' 128, b = 0, so the result is RGB(255,128,0).
    ''' </summary>
    Public Shared Function RGBColor2Text(ByVal iRGBColor As Integer) As String

        Dim r, g, b As Byte

        r = iRGBColor Mod 256
        ' Integer division binds tighter than Mod, so this is (iRGBColor \ 256) Mod 256, the
        ' second byte.
        g = iRGBColor \ 256 Mod 256
        b = iRGBColor \ 65536 Mod 256

        RGBColor2Text = "RGB(" & r & "," & g & "," & b & ")"

    End Function

    ''' <summary>
    ''' Reverses RGBColor2Text: RGB(255,128,0) splits into 255, 128 and 0, and RGB() packs them back
    ''' into 255 + 128*256 = 33023. Any malformed input shows a syntax message and returns the
    ''' Integer default 0.
    ''' </summary>
    Public Shared Function RetrieveRGBValue(ByRef iRGBString As String) As Integer
        Dim relpos As Short
        Dim br, bg, bb As String

        If InStr(iRGBString, "RGB(") > 0 Then
            ' Parsing starts right after the first four characters, so the text is expected to
            ' begin with RGB(.
            relpos = Len("RGB(") + 1
            ' get the red value
            Dim p As Short = InStr(relpos, iRGBString, ",")
            ' InStr returns 0 when the separator is missing; a zero position ends parsing and
            ' falls through to the syntax message.
            If p Then
                br = Mid(iRGBString, relpos, p - relpos)
                relpos = p + 1
                ' get green value
                p = InStr(relpos, iRGBString, ",")
                If p Then
                    bg = Mid(iRGBString, relpos, p - relpos)
                    relpos = p + 1
                    ' get blue value
                    p = InStr(relpos, iRGBString, ")")

                    If p Then
                        bb = Mid(iRGBString, relpos, p - relpos)
                        RetrieveRGBValue = RGB(CShort(br), CShort(bg), CShort(bb))
                        Exit Function
                    End If
                End If
            End If
        End If
        Message.MsgBox("Syntax: RGB(RedValue, GreenValue, BlueValue)" & vbCrLf &
                           "Value range: 0 - 255", MsgBoxStyle.OkOnly, Nothing)
    End Function

    ''' <summary>
    ''' Fills in whichever of text and value is missing from the F4 list. An empty text is looked up
    ''' by technical name, otherwise the value is looked up by description; the first match wins.
    ''' </summary>
    Public Sub GetF4TechNameOrDesc(ByVal iF4List As Microsoft.VisualBasic.Collection, ByRef eText As String, ByRef eValue As String, ByRef iDropDown As Boolean)

        Dim loEntry As F4Help

        If eText = "" Then
            For Each loEntry In iF4List
                If loEntry.TechName = eValue Then
                    eText = loEntry.Description
                    Exit For
                End If
            Next
            ' Outside a drop-down, an unmatched lookup copies the known field into the empty one
            ' so neither stays blank.
            If Not iDropDown Then
                If eText = "" Then
                    eText = eValue
                End If
            End If
        Else
            Log.Push("Internal Warning: Des is feil net eindeutig!!  GetF4NameOrDesc")
            For Each loEntry In iF4List
                If loEntry.Description = eText Then
                    eValue = loEntry.TechName
                    Exit For
                End If
            Next
            If Not iDropDown Then
                If eValue = "" Then
                    eValue = eText
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a query (QU) or a view and opens it in the browser; returns True only
    ''' when no error code is set, and False on a cancelled dialog through the Boolean default.
    ''' </summary>
    Public Shared Function CallOpenDialogAndLaunchViewSaveWebDialogFor(iObjType As String, iForm As System.Windows.Forms.Form) As Boolean
        Dim lName, lLongText, lInfoProvider, lSourceQuery As String
        Dim lRfcReturnCode As Integer = 0
        Dim lSMesg As String = ""
        Dim lMessageTable As Communication.RSWAD.BICS_PROV_T_MESSAGE = New com.sap.bi.et.Communication.RSWAD.BICS_PROV_T_MESSAGE
        If WADOSDialogues.SelectQueryOrViewFromOpenDialog(WADOSDialogues.String2ObjType(iObjType), lName, lSourceQuery, lInfoProvider, iForm) Then

            ' A query needs both its name and its InfoProvider; a view needs only its name.
            If iObjType = "QU" Then
                If lName.Length = 0 Or lInfoProvider.Length = 0 Then
                    Message.MsgBox("Internal error: Name of Query and/or InfoProvider is empty.", MsgBoxStyle.OkOnly, Nothing)
                    Return False
                End If
                Try
                    com.sap.bi.et.Communication.BExURLServices.LaunchObjectInBrowser(BExObjects.BExObjectType.Query, lName, "", 0, "", Nothing)

                Catch ex As Exception
                    wad.WADServices.WADRFCMessageDisplay.ProcessRFCException(ex, lRfcReturnCode, "RSWAD_URL_GET")

                End Try
                ' Backend messages are processed only when handling an exception has left a
                ' nonzero return code.
                If lRfcReturnCode <> 0 Then
                    wad.WADServices.WADRFCMessageDisplay.processRFCResult(lMessageTable, lRfcReturnCode, lSMesg, "RSWAD_URL_GET")
                End If

                ' ViewObj = Query is not saved to technical name yet!!
            Else
                If lName.Length = 0 Then
                    Message.MsgBox("Internal error: Name of Query view is empty.", MsgBoxStyle.OkOnly, Nothing)
                    Return False
                End If
                ' Which name unique?  Not clear at this moment we use lName of the view as name of the new view.
                Try
                    com.sap.bi.et.Communication.BExURLServices.LaunchObjectInBrowser(BExObjects.BExObjectType.View, lName, "", 0, "", Nothing)
                Catch ex As Exception
                    wad.WADServices.WADRFCMessageDisplay.ProcessRFCException(ex, lRfcReturnCode, "RSWAD_URL_GET")

                End Try
                If lRfcReturnCode <> 0 Then
                    wad.WADServices.WADRFCMessageDisplay.processRFCResult(lMessageTable, lRfcReturnCode, lSMesg, "RSWAD_URL_GET")
                End If
            End If
            Return lRfcReturnCode = 0
        End If

    End Function

End Class
