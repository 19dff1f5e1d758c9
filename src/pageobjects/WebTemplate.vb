Imports System.Xml
Imports com.sap.bi.et.wad.wadconst

Namespace Global.com.sap.bi.et.wad.pageobjects

    ''' <summary>Creates templates for the loaders; the 3.x loader builds its templates itself.</summary>
    Public Interface IWebTemplateFactory
    End Interface

    ''' <summary>
    ''' State of the template's text: XMLValid when it is well-formed XML, XMLAbout when there is no
    ''' text at all (a blank page).
    ''' </summary>
    Public Class TemplateState
        Public XMLValid As Boolean
        Public XMLAbout As Boolean = True
    End Class

    ''' <summary>
    ''' A web template held as an XML document (see README, "Template format"): item tags
    ''' (&lt;item name=".."&gt; with a &lt;libitem name=".."/&gt;), the property tag (&lt;properties&gt;) and
    ''' data providers (&lt;dataprovider id=".." type=".." name=".."/&gt;).
    ''' </summary>
    Public MustInherit Class WebTemplate
        Implements IWebTemplate

        Protected mDocument As New XmlDocument
        Protected mText As String = ""

        Public Property TechName As String = "" Implements IWebTemplate.TechName
        Public Property BEKnown As Boolean Implements IWebTemplate.BEKnown
        Public TxtLG As String = ""
        Public IsNew As Boolean
        Public IsModified As Boolean
        ''' <summary>The XML as last stored on the server.</summary>
        Public LastStoredXml As String
        Public TemplateState As New TemplateState

        ''' <summary>The document's XML when the text is valid, else the text as it is.</summary>
        Public ReadOnly Property CurrentBestXML() As String
            Get
                If TemplateState.XMLValid Then Return mDocument.OuterXml
                Return mText
            End Get
        End Property

        ''' <summary>
        ''' The state is kept up to date with the text whenever the text is set, so it can always be
        ''' obtained; whether it is valid tells TemplateState.
        ''' </summary>
        Public Function ObtainValidAcceptedXMLState() As Boolean
            Return True
        End Function

        ''' <summary>Changed by the user and different from what was last stored.</summary>
        Public Function isStoredXmlHasChanged() As Boolean Implements IWebTemplate.isStoredXmlHasChanged
            Return IsModified AndAlso CurrentBestXML <> LastStoredXml
        End Function

        Public Function TechText() As String Implements IWebTemplate.TechText
            If TxtLG = "" Then Return TechName
            Return TxtLG & " (" & TechName & ")"
        End Function

        Public ReadOnly Property ItemTags() As IEnumerable(Of XmlElement) Implements IWebTemplate.ItemTags
            Get
                Return mDocument.GetElementsByTagName("item").Cast(Of XmlElement)().ToList()
            End Get
        End Property

        Public ReadOnly Property PropertyTagNode() As XmlElement Implements IWebTemplate.PropertyTagNode
            Get
                Return CType(mDocument.GetElementsByTagName("properties").Item(0), XmlElement)
            End Get
        End Property

        Public ReadOnly Property DataProvider() As IEnumerable(Of IWebDataProvider) Implements IWebTemplate.DataProvider
            Get
                Return mDocument.GetElementsByTagName("dataprovider").Cast(Of XmlElement)() _
                    .Select(Function(e) CType(New WebDataProvider(e), IWebDataProvider)).ToList()
            End Get
        End Property

        ''' <summary>The item tag of that name, Nothing when the template has none.</summary>
        Public Function GetItem(ByVal iName As String) As XmlElement Implements IWebTemplate.GetItem
            Return ItemTags.FirstOrDefault(Function(e) WebLibItem.TechName(e) = iName)
        End Function

    End Class

    ''' <summary>A 3.x web template, as the server stores it.</summary>
    Public Class WebTemplate35
        Inherits WebTemplate

        Public IsItemLib As Boolean

        Public Shared Function CreateNewTemplate(ByVal iIsNew As Boolean, ByVal iTechName As String, ByVal iTxtLG As String) As WebTemplate35
            Dim lTemplate As New WebTemplate35
            lTemplate.IsNew = iIsNew
            lTemplate.TechName = iTechName
            lTemplate.TxtLG = iTxtLG
            Return lTemplate
        End Function

        ''' <summary>Sets the template's text and its XML state; the template counts as modified.</summary>
        Public Sub SetDocumentText(ByVal iText As String)
            mText = If(iText, "")
            mDocument = New XmlDocument
            TemplateState.XMLAbout = mText.Trim() = ""
            Try
                mDocument.LoadXml(mText)
                TemplateState.XMLValid = True
            Catch ex As XmlException
                TemplateState.XMLValid = False
            End Try
            IsModified = True
        End Sub

    End Class

End Namespace
