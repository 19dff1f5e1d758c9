Namespace Global.com.sap.bi.et.wad.wadconst

    Public Class GlobalConst
        ''' <summary>This is the 7.0 designer: the open/save service dialogs are used.</summary>
        Public Const TrueWAD70 As Boolean = True
        ''' <summary>The 3.x dialogs are no more available.</summary>
        Public Const MayBe30Handling As Boolean = False
        Public Const AppTitle As String = "Web Template Designer"

        Public Enum PromptSaveTemplateResult
            NOCHANGES
            NO
            CANCELED
            YES
            YES_SAVEFAILED
        End Enum
    End Class

    ''' <summary>
    ''' Whether this front end runs against a BW/4 system; this designer does not.
    ''' </summary>
    Public Class B4Handling
        Public Const B4HAllowedLimited As Boolean = False
        Public Const B4HStandard As Boolean = False
    End Class

    ''' <summary>
    ''' Texts of the designer: the default text of a text ID with its placeholders &amp;1, &amp;2 ...
    ''' replaced by the arguments.
    ''' </summary>
    Public Class WADR3Text
        Public Const cOK As String = "OK"
        Public Const cCANCEL As String = "Cancel"

        Public Shared Function R3Text(ByVal iTextID As String, ByVal iDefault As String, ByVal ParamArray iArgs() As String) As String
            Dim lText As String = iDefault
            For i As Integer = iArgs.Length To 1 Step -1
                lText = lText.Replace("&" & i, iArgs(i - 1))
            Next
            Return lText
        End Function

        Public Shared Function WADText(ByVal iTextNumber As String, ByVal iDefault As String) As String
            Return R3Text(iTextNumber, iDefault)
        End Function
    End Class

    ''' <summary>One entry of an F4 (value help) list.</summary>
    Public Class F4Help
        Public TechName As String
        Public Description As String
    End Class

    Public Class WADDialogStarter
        ''' <summary>Shows the dialog modally, owned by the parent form when there is one.</summary>
        Public Shared Function ShowDialog(ByVal iDialog As Form, ByVal iParent As Form, _
                                          Optional ByVal iReserved1 As Object = Nothing, _
                                          Optional ByVal iReserved2 As Object = Nothing) As DialogResult
            If iParent Is Nothing Then Return iDialog.ShowDialog()
            Return iDialog.ShowDialog(iParent)
        End Function
    End Class

End Namespace
