' Builds an iView XML description for a Web template and writes it to a file. GenerateiViewFile
' assembles PhysicalService parameter elements through oneParamTag, which nests PropertyAttribute
' blocks built by oneParamAttribute. All of them rely on multiLineTag and oneLineTag, which indent
' with tabs and wrap values in CDATA. The finished string is wrapped in an iView element carrying
' channel and title lines and is handed to IViewSave, which writes it to the given path.
Option Explicit On
Option Strict Off

Imports com.sap.bi.et.common.appl.Log
Imports com.sap.bi.et.common.stringFunctions
Imports com.sap.bi.et.common.BExKeys
Imports com.sap.bi.et.wad.PageObjects
Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.common.BExFileServices

Friend Class WADIViewGenerator
    ''' <summary>
    ''' Written as the channel element of every generated iView.
    ''' </summary>
    Private Const cChannelName = "BI Web Applications"

    '~COMMENTS
    '******************************************************************************************************
    '**PURPOSE
    '**
    '**   IViewGenerator is used to create a new iView into the Post Office Folder, for the new Web Template
    '******************************************************************************************************
    '******************************************************************************************************
    '**VARIABLES
    '******************************************************************************************************
    Private Shared mparamTagsBuffer As String
    '** Name of the XML iView file
    Private Shared mXMLFile As String
    Private Shared mURL As String
    '~END

    Friend Shared Sub GenerateiViewFile(ByVal iUrl As String, ByVal iTemplate As WebTemplate, ByVal iFullFilename As String)
        ' Receives the full document: an iView element at indent 0, with name set to the
        ' template's technical name and type Java. Channel and title sit at indent 1 and
        ' params/PhysicalService at indents 1 and 2. Its five parameter elements sit at indent 4,
        ' and only LAF_ThemePart and SAP_BWReport carry the extended attributes.
        Dim lwholeIView As String

        'parametertags
        Dim lparamTags As String = _
        oneParamTag("System", _
                    CommunicationFactory.SAPConnection.BWLogSystemName, "no-dialog", "non-final", False) & _
        oneParamTag("LAF_ThemePart", _
                    "BIReports30", "none", "non-final", "select[sapbwreports,BIReports30]", _
                    "Look and Feel Theme Part for BW " & _
                    "Reports (""sapbwreports"" for  BW 2.0, ""BIRports30"" for BW 3.0)", _
                    "false", True) & _
        oneParamTag("SAP_BWReport", _
                    "cmd=ldoc&TEMPLATE_ID=" _
                    & iTemplate.TechName, "no-dialog", "non-final", "string", _
                    "BW Report Id (Key Property)", "false", True) & _
        oneParamTag("Description", iTemplate.TxtLG, "no-dialog", _
                    "non-final", False) & _
        oneParamTag("MasterLink", _
                    "global/services/installed/SAPApplication.BWReport", "no-dialog", "non-final", False)

        'main part
        lwholeIView = multiLineTag("iView", _
        oneLineTag("channel", cChannelName, 1) & _
        oneLineTag("title", iTemplate.TxtLG, 1) & _
        multiLineTag("params", multiLineTag("PhysicalService", _
                                            lparamTags, 2), 1), 0, _
                                  "name=""" & iTemplate.TechName & _
                                  """ type=""Java""")

        ' Only the path and the XML text reach the file; the height argument does not change what
        ' is written.
        IViewSave(iFullFilename, lwholeIView, 450)
    End Sub

    Private Shared Sub IViewSave(ByRef iFullFilename As String, ByRef iXMLFile As String, _
      Optional ByRef iViewHeight As Short = 500)


        BExFileServices.StringToFileFN(iFullFilename, iXMLFile)

    End Sub

    Private Shared Function getServer(ByVal iUrl As String) As String
        Dim lOut As String
        Dim lPre As String

        lPre = Right(iUrl, Len(iUrl) - InStr(1, iUrl, "//") - 1)

        lOut = Left(lPre, InStr(1, lPre, "/") - 1)

        getServer = lOut
    End Function

    ''' <summary>
    ''' Builds one property element of type SimplePropertyType at indent 4, holding a Value line at
    ''' indent 5 followed by PropertyAttribute blocks. With iMoreInfo set it emits type,
    ''' personalization, inheritance, plainDescription and isDefinedByMaster attributes. Otherwise
    ''' it emits only personalization and inheritance, so paramType, paramDescription and
    ''' paramDefMaster have no effect.
    ''' </summary>
    Private Shared Function oneParamTag(ByRef paramName As String, ByRef paramValue As String, _
    ByRef paramPersonalization As String, ByRef paramInheritance As String, _
    Optional ByRef paramType As String = "", Optional ByRef paramDescription As String = "", _
    Optional ByRef paramDefMaster As String = "", Optional ByRef iMoreInfo As Boolean = False) As String

        'return string
        Dim lOut As String
        'temporary buffer for strings
        Dim lPartial1 As String
        Dim lPartial2 As String

        If iMoreInfo Then 'if you need type, description etc

            'param value one line tag
            lPartial1 = oneLineTag("Value", paramValue, 5) + _
            "" + oneParamAttribute("""type""", paramType) + _
            oneParamAttribute("""personalization""", paramPersonalization) + _
            oneParamAttribute("""inheritance""", paramInheritance) + _
            oneParamAttribute("""plainDescription""", paramDescription) + _
            oneParamAttribute("""isDefinedByMaster""", paramDefMaster)


            lOut = multiLineTag(paramName, lPartial1, 4, " type=""SimplePropertyType""")

        Else 'if you need just valuem and inheritance

            'param value one line tag
            lPartial1 = oneLineTag("Value", paramValue, 5) + _
            oneParamAttribute("""personalization""", paramPersonalization) + _
            oneParamAttribute("""inheritance""", paramInheritance)

            lOut = multiLineTag(paramName, lPartial1, 4, " type=""SimplePropertyType""")

        End If

        oneParamTag = lOut
    End Function

    ''' <summary>
    ''' Wraps a value into a PropertyAttribute element at indent 5 with its Value at indent 6, and
    ''' final is always written as false. lName is inserted as is, so callers pass it with the
    ''' surrounding quote characters already included.
    ''' </summary>
    Private Shared Function oneParamAttribute(ByRef lName As String, ByRef lValue As String)
        oneParamAttribute = multiLineTag("PropertyAttribute", oneLineTag("Value", lValue, 6), 5, _
        " name=" & lName & " final=""false""")
    End Function

    '&&DMAF_TARGET_MODULE
    '&&D_GEN_CODE_FRAGGEN_TAGS
    '&&R_TAG_MULTI_LINE
    Private Shared Function multiLineTag(ByRef tagName As String, ByRef tagValue As String, ByRef tagIndent As Byte, _
    Optional ByRef tagParam As String = "") As String
        ' Emits an opening tag at tagIndent tabs, with the attribute text after a space only when
        ' it is non-empty, then a line break. The already formatted child text follows unchanged,
        ' then the closing tag at the same indent. Children must supply their own deeper
        ' indentation and trailing line breaks. For params at indent 1 without attributes the
        ' result is a tab, <params>, newline, the children, a tab, </params>, newline.
        multiLineTag = New String(ControlChars.Tab, tagIndent) + "<" + tagName + IIf(Len(tagParam) <> 0, " ", "") + _
        tagParam + ">" + vbNewLine + tagValue + New String(ControlChars.Tab, tagIndent) + "</" + tagName + ">" + vbNewLine
    End Function
    '&&A
    '&&DMAF_TARGET_MODULE
    '&&D_GEN_CODE_FRAGGEN_TAGS
    '&&R_TAG_ONE_LINE
    Private Shared Function oneLineTag(ByRef tagName As String, ByRef tagValue As String, ByRef tagIndent As Byte) As String
        ' Places the value in a CDATA section so characters such as < and & in names or
        ' descriptions need no escaping.
        oneLineTag = New String(ControlChars.Tab, tagIndent) & "<" & tagName & "><![CDATA[" & tagValue & "]]></" & tagName & ">" & vbNewLine
    End Function
    '&&A
End Class
