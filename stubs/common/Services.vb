' Stand-in for the front-end framework's trace, helper, message box, settings and file services (com.sap.bi.et.common).
Imports Microsoft.Win32

Namespace com.sap.bi.et.common

    Public Class BExTrace

        Public Const APPPrefix As String = "WAD"

        Public Shared Sub TraceLog(ByVal iText As String)
            Console.Out.WriteLine("[trace] " & iText)
        End Sub

    End Class

    ''' <summary>The framework's global data; the library only keeps a field of this type.</summary>
    Public Class BExGlobal
    End Class

    Public Class HelperFunctions

        Public Shared Function IIfString(ByVal iCond As Boolean, ByVal iTrue As String, ByVal iFalse As String) As String
            If iCond Then Return iTrue
            Return iFalse
        End Function

        ''' <summary>Shows a server return code; below 8 a warning (go on), from 8 an error (abort).</summary>
        Public Shared Sub HandleSubRc(ByVal iRc As Integer, ByVal iTitle As String, ByRef eAbort As Boolean)
            eAbort = iRc >= 8
            If eAbort Then
                Message.MsgBox("Error: return code " & iRc & ". The action is stopped.", MsgBoxStyle.Critical, iTitle)
            Else
                Message.MsgBox("Warning: return code " & iRc & ".", MsgBoxStyle.Exclamation, iTitle)
            End If
        End Sub

    End Class

    Public Class BExRegistryServices

        ''' <summary>
        ''' Reads the user's setting HKEY_CURRENT_USER\Software\com.sap.bi.et\(section)\(key), a number or
        ''' a member name of iEnumType; gives iDefault when unset or not a member.
        ''' </summary>
        Public Shared Function RegistryGetEnum(ByVal iSection As String, ByVal iKey As String, _
                                               ByVal iEnumType As Type, ByVal iDefault As Object) As Object
            Dim lValue As Object = Nothing
            Using lRegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\com.sap.bi.et\" & iSection)
                If lRegKey IsNot Nothing Then lValue = lRegKey.GetValue(iKey)
            End Using
            If lValue Is Nothing Then Return iDefault
            Dim lText As String = lValue.ToString().Trim()
            For Each lMember As Object In [Enum].GetValues(iEnumType)
                If lMember.ToString() = lText OrElse Convert.ToInt64(lMember).ToString() = lText Then
                    Return [Enum].ToObject(iEnumType, lMember)
                End If
            Next
            Return iDefault
        End Function

    End Class

    Public Class BExFileServices

        Public Shared Sub StringToFileFN(ByVal iFile As String, ByVal iText As String)
            System.IO.File.WriteAllText(iFile, iText, New System.Text.UTF8Encoding(False))
        End Sub

        Public Shared Function FileToStringFN(ByVal iFile As String) As String
            Return System.IO.File.ReadAllText(iFile, System.Text.Encoding.UTF8)
        End Function

    End Class

End Namespace
