Imports System.IO
Imports com.sap.bi.et.common
Imports com.sap.bi.et.wad.pageobjects

''' <summary>
''' Upload and save of templates on the server. Saving stores the template's current XML under its
''' name through the same server call as an upload.
''' </summary>
Public Class WADBackendTemplateServices

    Public Shared Function UploadTemplate(ByVal iFullFileName As String, ByVal iTSC As WADObjectSaveContext) As Boolean
        Return WADBackendTemplate35Services.UploadTemplate35(iFullFileName, iTSC)
    End Function

    ''' <summary>Stores the template under the name, text, role and node of the save context.</summary>
    Public Shared Function SaveTemplateAs(ByVal iTemplate As WebTemplate, ByVal iTSC As WADObjectSaveContext) As Boolean
        If Not StoreTemplate(iTemplate, iTSC.Overwrite, iTSC.TechName, iTSC.Text, iTSC.Role, iTSC.Node, True) Then Return False
        iTemplate.TechName = iTSC.TechName
        iTemplate.TxtLG = iTSC.Text
        Return True
    End Function

    ''' <summary>Stores the template under its own name and text.</summary>
    Public Shared Function SaveTemplate(ByVal iTemplate As WebTemplate, ByVal iTSC As WADObjectSaveContext, _
                                        ByVal iDequeueMode As String, ByVal iWithStatus As Boolean) As Boolean
        Return StoreTemplate(iTemplate, iTSC.Overwrite, iTemplate.TechName, iTemplate.TxtLG, iTSC.Role, iTSC.Node, iWithStatus)
    End Function

    Private Shared Function StoreTemplate(ByVal iTemplate As WebTemplate, ByVal iOverwrite As Boolean, _
                                          ByVal iTechName As String, ByVal iText As String, _
                                          ByVal iRole As String, ByVal iNode As String, ByVal iWithStatus As Boolean) As Boolean
        Dim lFile As String = Path.GetTempFileName()
        BExFileServices.StringToFileFN(lFile, iTemplate.CurrentBestXML)
        Dim lOK As Boolean = WADBackendTemplate35Services.UploadTemplate35(iOverwrite, iTechName, iText, iRole, iNode, lFile, iWithStatus)
        File.Delete(lFile)
        If lOK Then
            iTemplate.BEKnown = True
            iTemplate.IsNew = False
        End If
        Return lOK
    End Function

End Class
