Imports System.IO
Imports System.Xml
Imports com.sap.bi.et.wad.WADBackend
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.Communication.RRXWS

Public Class OtherJobsTests

    ''' <summary>
    ''' Loads the seeded ZT_SALES template and checks that the generated iView file carries the
    ''' template name, its long text as a CDATA title, the system name, and a launch command built
    ''' from the template id.
    ''' </summary>
    <Fact>
    Public Sub GenerateiViewFile_WritesTheTemplatesIView()
        TestSupport.LogOnFresh()
        Dim lFile As String = Path.GetTempFileName()
        WADIViewGenerator.GenerateiViewFile("", WADBackendTemplate35Services.LoadTemplate35BW("ZT_SALES", "", Nothing, ""), lFile)
        Dim lIView As String = File.ReadAllText(lFile)
        Assert.StartsWith("<iView name=""ZT_SALES"" type=""Java"">", lIView)
        Assert.Contains(vbTab & "<title><![CDATA[Sales report]]></title>", lIView)
        Assert.Contains("<Value><![CDATA[BWDCLNT100]]></Value>", lIView)
        Assert.Contains("<Value><![CDATA[cmd=ldoc&TEMPLATE_ID=ZT_SALES]]></Value>", lIView)
    End Sub

    <Fact>
    Public Sub AddDPToItParams_AddsTheInitialStateOfEachKind()
        WADF4BackendServices.init()
        Dim lDoc As New XmlDocument
        Dim lParams As New RSWEBPUB_T_PARAMETER
        Dim lKey As String = "K"
        ' Of the four provider kinds, only query, infocube and queryview add a parameter row and a
        ' key part. The datasrction kind adds neither, and neither does the element with no type
        ' attribute below.
        For Each lType As String In {"query", "infocube", "queryview", "datasrction"}
            Dim lDP As XmlElement = lDoc.CreateElement("dataprovider")
            lDP.SetAttribute("type", lType)
            lDP.SetAttribute("name", "Z_" & lType)
            WADF4HelpProvider.AddDPToItParams(lDP, lParams, lKey)
        Next
        WADF4HelpProvider.AddDPToItParams(lDoc.CreateElement("dataprovider"), lParams, lKey)
        Assert.Equal({"QUERY=Z_query", "INFOCUBE=Z_infocube", "QUERYVIEWID=Z_queryview"}, lParams.Select(Function(p) p.PARAMETER & "=" & p.VALUE))
        ' The key is updated in place, gaining one ';'-separated part per recognised kind; for
        ' example, K becomes K;QU=Z_query after the first call and then grows by IC= and QV=
        ' parts.
        Assert.Equal("K;QU=Z_query;IC=Z_infocube;QV=Z_queryview", lKey)
    End Sub

End Class
