Imports System.Xml
Imports com.sap.bi.et.wad.wadconst

Namespace Global.com.sap.bi.et.wad.pageobjects

    ''' <summary>A data provider element of a template: &lt;dataprovider id=".." type=".." name=".."/&gt;.</summary>
    Public Class WebDataProvider
        Implements IWebDataProvider

        Private mElement As XmlElement

        Public Sub New(ByVal iElement As XmlElement)
            mElement = iElement
        End Sub

        Public ReadOnly Property ID() As String Implements IWebDataProvider.ID
            Get
                Return mElement.GetAttribute("id")
            End Get
        End Property

        Public ReadOnly Property TechnicalName() As String Implements IWebDataProvider.TechnicalName
            Get
                Return mElement.GetAttribute("name")
            End Get
        End Property

        ''' <summary>The type attribute; a missing or unknown one reads as a data source.</summary>
        Public ReadOnly Property InitialStateType() As IWebDataProvider.EnumDataDPInitialStateType Implements IWebDataProvider.InitialStateType
            Get
                Dim lType As IWebDataProvider.EnumDataDPInitialStateType
                [Enum].TryParse(mElement.GetAttribute("type"), True, lType)
                Return lType
            End Get
        End Property

        Public ReadOnly Property ViewIsInitialized() As Boolean Implements IWebDataProvider.ViewIsInitialized
            Get
                Return mElement.GetAttribute("viewinitialized") = "X"
            End Get
        End Property

        ''' <summary>Drops the initial state's technical name.</summary>
        Public Sub Clear() Implements IWebDataProvider.Clear
            mElement.RemoveAttribute("name")
        End Sub

    End Class

    ''' <summary>An item tag: &lt;item name=".."&gt;&lt;libitem name=".."/&gt;&lt;/item&gt;.</summary>
    Public Class WebItemTag
        ''' <summary>The library item of an item tag, Nothing when it has none.</summary>
        Public Shared Function LibItem(ByVal iItemTag As XmlElement) As XmlElement
            Return iItemTag("libitem")
        End Function
    End Class

    Public Class WebLibItem
        ''' <summary>The name attribute of an item or library item; "" for Nothing.</summary>
        Public Shared Function TechName(ByVal iElement As XmlElement) As String
            If iElement Is Nothing Then Return ""
            Return iElement.GetAttribute("name")
        End Function
    End Class

End Namespace
