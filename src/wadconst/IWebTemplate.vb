Imports System.Xml

Namespace Global.com.sap.bi.et.wad.wadconst

    ''' <summary>
    ''' A web template as the back-end services see it: its names, its item tags, its property tag
    ''' and its data providers.
    ''' </summary>
    Public Interface IWebTemplate
        Property TechName() As String
        Property BEKnown() As Boolean
        ReadOnly Property ItemTags() As IEnumerable(Of XmlElement)
        ReadOnly Property PropertyTagNode() As XmlElement
        ReadOnly Property DataProvider() As IEnumerable(Of IWebDataProvider)
        Function GetItem(ByVal iName As String) As XmlElement
        Function TechText() As String
        Function isStoredXmlHasChanged() As Boolean
    End Interface

    ''' <summary>
    ''' A data provider of a template: its ID, the technical name of its initial state and the kind
    ''' of that state.
    ''' </summary>
    Public Interface IWebDataProvider
        Enum EnumDataDPInitialStateType
            datasrction
            query
            infocube
            queryview
        End Enum

        ReadOnly Property ID() As String
        ReadOnly Property TechnicalName() As String
        ReadOnly Property InitialStateType() As EnumDataDPInitialStateType
        ReadOnly Property ViewIsInitialized() As Boolean
        Sub Clear()
    End Interface

End Namespace
