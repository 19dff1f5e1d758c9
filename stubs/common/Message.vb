' Stand-in for the front-end framework's message box. It stands in namespace com.sap.bi.et, which
' holds the designer's namespaces, so that the callers' Message.MsgBox is not taken for
' System.Windows.Forms.Message where a file imports both namespaces.
Namespace com.sap.bi.et

    Public Class Message

        ''' <summary>Shows a message box and returns the user's answer.</summary>
        Public Shared Function MsgBox(ByVal iPrompt As String, _
                                      Optional ByVal iStyle As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                                      Optional ByVal iTitle As Object = Nothing) As MsgBoxResult
            Dim lResult As MsgBoxResult = Microsoft.VisualBasic.Interaction.MsgBox(iPrompt, iStyle, iTitle)
            common.appl.Log.Push("[msgbox] " & iPrompt & " -> " & lResult.ToString())
            Return lResult
        End Function

    End Class

End Namespace
