Imports com.sap.bi.et.BExOpenSaveServices

''' <summary>
''' Holds the name, title, description and portal role and catalog paths used to save a template.
''' The constructor copies its seven arguments unchanged, so any Nothing passed in stays Nothing.
''' The attribute allows instances to be serialized.
''' </summary>
<Serializable()>
Public Class WADTemplatePortalSaveContext
    Public Name As String
    Public TemplateTechName As String
    Friend Title As String
    Friend Description As String
    Friend PortalRolePath As String
    Friend CatalogPath As String
    Friend Codelink As String
    ''' <summary>
    ''' Starts as True, and no constructor here changes it, so a new context asks to overwrite
    ''' unless a caller clears it.
    ''' </summary>
    Friend Overwrite As Boolean = True
    Friend SaveAS As Boolean

    Public Sub New(ByVal iName As String, _
                   ByVal iTemplateName As String, _
                   ByVal iText As String, _
                   ByVal iPortalRolePath As String, _
                   ByVal iPortalCatalogPath As String, _
                   ByVal iDescription As String, _
                   ByVal iCodelink As String)

        Name = iName
        TemplateTechName = iTemplateName
        Title = iText
        PortalRolePath = iPortalRolePath
        CatalogPath = iPortalCatalogPath
        Codelink = iCodelink
        Description = iDescription


    End Sub
    Public Overrides Function ToString() As String
        ' Leaves out Description, Codelink and SaveAS; a field that is Nothing joins the text as
        ' an empty string.
        Return "Name=" & Name & " TechName=" & TemplateTechName & " Title=" & Title & " PRP=" & PortalRolePath & _
            " CP=" & CatalogPath & " Overwrite=" & Overwrite.ToString
    End Function

End Class
<Serializable()>
Public Class WADObjectSaveContext
    Friend ObjType As String
    Public TechName As String
    ''' <summary>
    ''' This default survives only in the IWebTemplate and (Role, Node) constructors, because the
    ''' other constructors assign Text.
    ''' </summary>
    Public Text As String = "Select Template For Upload"
    Friend Role As String
    Friend RoleViewID As String
    Friend CatalogPath As String
    Friend Node As String
    Friend Overwrite As Boolean = True
    Friend SaveAS As Boolean

#Region "Constructor"


    Public Sub New(ByVal iTechName As String, _
                   ByVal iText As String, _
                   ByVal iRole As String, _
                   ByVal iNode As String, _
                   ByVal iOverwrite As Boolean)
        ' Fixes the object type to "HT" and turns a Nothing Role, Text or Node into "". TechName
        ' is stored as given.
        ObjType = "HT"
        TechName = iTechName
        Role = iRole
        If Role Is Nothing Then Role = ""
        Text = iText
        If Text Is Nothing Then Text = ""
        Node = iNode
        If Node Is Nothing Then Node = ""
        Overwrite = iOverwrite
    End Sub
    Public Sub New(ByVal piSaveResult As OSSaveAsNewResult)
        With piSaveResult
            ' ToOSSaveAsNewResult uses the matching reverse conversion, so a type string read here
            ' can be turned back into an object type.
            ObjType = Common.BExObjects.BExObjectConversions.ObjType2ObjTypeString(.ObjectInfo.ObjType)
            TechName = .ObjectInfo.ObjKey
            ' The key wins, and the technical name is the fallback. In Visual Basic a Nothing
            ' string equals "", so a key of Nothing with tech name "X" gives TechName "X".
            If TechName = "" Then TechName = .ObjectInfo.ObjTechName

            Role = .SelectedFolderInfo.FolderID
            If Role Is Nothing Then Role = ""
            RoleViewID = .SelectedFolderInfo.FolderViewID
            If RoleViewID Is Nothing Then RoleViewID = ""
            Text = .ObjectInfo.ObjText
            If Text Is Nothing Then Text = ""
            Node = .SelectedFolderInfo.FolderObjID
            If Node Is Nothing Then Node = ""
            Overwrite = .ObjectSelectedForOverwrite
        End With
    End Sub
    Public Sub New(ByVal iTechName As String, _
                   ByVal iText As String, _
                   ByVal iPortalRolePath As String, _
                   ByVal iPortalCatalogPath As String)
        ' ObjType, Node and RoleViewID stay Nothing here, and Overwrite stays True.
        TechName = iTechName
        Text = iText
        Role = iPortalRolePath
        CatalogPath = iPortalCatalogPath

    End Sub
    Public Sub New(ByVal iObjType As String, _
                   ByVal iTechName As String, _
                   ByVal iText As String, _
                   ByVal iRole As String, _
                   ByVal iNode As String, _
                   ByVal iOverwrite As Boolean)
        ' Nothing values are kept as they are; ToOSSaveAsNewResult later swaps Nothing for "" in
        ' Role, Text and Node.
        ObjType = iObjType
        TechName = iTechName
        Role = iRole
        Text = iText
        Node = iNode
        Overwrite = iOverwrite
    End Sub
    Public Sub New(ByVal iWebTemplate As WADConst.IWebTemplate)
        ' Only the technical name is taken from the template; Role, Node and Text keep their
        ' defaults.
        Common.appl.Log.Debug.Assert(iWebTemplate.BEknown, "No information provided", "")
        TechName = iWebTemplate.TechName
        Overwrite = True
        SaveAS = False
    End Sub
    Public Sub New(ByVal iRole As String, ByVal iNode As String)
        Role = iRole
        Node = iNode
    End Sub
    Public Overrides Function ToString() As String
        Return "ObjType=" & ObjType & " TechName=" & TechName & " Text=" & Text & _
            " Role=" & Role & " Node=" & Node & " Overwrite=" & Overwrite.ToString
    End Function

#End Region

    ''' <summary>
    ''' Both ObjKey and ObjTechName receive TechName. So if the object this context was read from
    ''' had a key different from its technical name, both now carry the key. Nothing in RoleViewID,
    ''' Role, Text and Node becomes "", but ObjType and TechName are passed without that check.
    ''' </summary>
    Public Function ToOSSaveAsNewResult() As OSSaveAsNewResult
        Dim fret As New OSSaveAsNewResult()
        With fret
            .ObjectInfo.ObjType = Common.BExObjects.BExObjectConversions.ObjTypeString2ObjectType(ObjType)
            .ObjectInfo.ObjKey = TechName
            .ObjectInfo.ObjTechName = TechName
            If Role Is Nothing Then
                .SelectedFolderInfo.FolderID = ""
            Else
                .SelectedFolderInfo.FolderID = Role
            End If

            If RoleViewID Is Nothing Then
                .SelectedFolderInfo.FolderViewID = ""
            Else
                .SelectedFolderInfo.FolderViewID = RoleViewID
            End If

            If Text Is Nothing Then
                .ObjectInfo.ObjText = ""
            Else
                .ObjectInfo.ObjText = Text
            End If


            If Node Is Nothing Then
                .SelectedFolderInfo.FolderObjID = ""
            Else
                .SelectedFolderInfo.FolderObjID = Node
            End If

            .ObjectSelectedForOverwrite = Overwrite
        End With

        Return fret
    End Function
    
    Public Function GetTechName() As String
        Return TechName
    End Function
End Class


''' <summary>
''' Describes one error found while parsing edited HTML, with its text, kind and character range.
''' </summary>
Public Class ParseErrorMsg
    Public ErrorText, ErrorDetails As String
    Public ErrorType As EnumHTMLEditErrType
    Public PosStart, PosEnd As Short
    Public BWTag As Object

    Public Enum EnumHTMLEditErrType
        eWarning
        eBWObjTag
        ePureHTML
        eUndefined
    End Enum

    ''' <summary>
    ''' Called from New so that every new instance starts unclassified, with a default text and no
    ''' position.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ErrorText = WADConst.WADR3Text.R3Text("ID_WP_ERR_UNCLASSIFIED_ERROR", "Unclassified Error")
        ErrorType = EnumHTMLEditErrType.eUndefined
        ' A value of -1 for both positions marks that no range in the source is known.
        PosStart = -1
        PosEnd = -1
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
Module GlobFuncDef
    ''' <summary>
    ''' Action code passed as uAction to SystemParametersInfo below.
    ''' </summary>
    Public Const SPI_SETFOREGROUNDLOCKTIME As Integer = &H2001

    ''' <summary>
    ''' This binds to the ANSI entry point, and every parameter is an Integer passed by value.
    ''' lpvParam therefore carries a number directly, not a pointer.
    ''' </summary>
    Public Declare Function SystemParametersInfo Lib "USER32" Alias "SystemParametersInfoA" (ByVal uAction As Integer, _
    ByVal uParam As Integer, ByVal lpvParam As Integer, ByVal fuWinIni As Integer) As Integer

End Module

Structure OptionList
    Dim IconId As Short
    Dim Text As String
    Dim REQUESTED_TREE As Short
    Dim GUID_COLINDEX As Short
    Dim PRESELECTED As String
    Dim SUBTREE_FILTER As String
End Structure
