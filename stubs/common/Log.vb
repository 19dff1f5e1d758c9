' Stand-in for the front-end framework's application log, state and trace (com.sap.bi.et.common.appl).
Namespace com.sap.bi.et.common.appl

    Public Enum [Call]
        FrontEnd
    End Enum

    ''' <summary>Writes the log lines to the console a person running the program sees.</summary>
    Public Class Log

        Public Shared Sub Push(ByVal iText As String)
            Console.Out.WriteLine("[log] " & iText)
        End Sub

        ''' <summary>Trace checks: log only, never stop the run.</summary>
        Public Class Trace
            Public Shared Sub Fail(ByVal iMsg As String, Optional ByVal iDetail As String = "")
                Push("[trace fail] " & iMsg & If(String.IsNullOrEmpty(iDetail), "", " (" & iDetail & ")"))
            End Sub

            Public Shared Sub Exception(ByVal iEx As System.Exception, ByVal iMsg As String)
                Push("[trace exception] " & iMsg & ": " & iEx.Message)
            End Sub

            Public Shared Sub Assert(ByVal iCond As Boolean, ByVal iMsg As String)
                If Not iCond Then Push("[trace assert] " & iMsg)
            End Sub
        End Class

        ''' <summary>Debug checks: log only, never stop the run.</summary>
        Public Class Debug
            Public Shared Sub Assert(ByVal iCond As Boolean, ByVal iMsg As String, ByVal iDetail As String)
                If Not iCond Then Push("[debug assert] " & iMsg & If(String.IsNullOrEmpty(iDetail), "", " (" & iDetail & ")"))
            End Sub

            Public Shared Sub Fail(ByVal iMsg As String, Optional ByVal iDetail As String = "")
                Push("[debug fail] " & iMsg & If(String.IsNullOrEmpty(iDetail), "", " (" & iDetail & ")"))
            End Sub

            Public Shared Sub Exception(ByVal iMsg As String, ByVal iEx As System.Exception)
                Push("[debug exception] " & iMsg & ": " & iEx.Message)
            End Sub
        End Class

    End Class

    ''' <summary>The application's state: server call, dialog or free.</summary>
    Public Class State

        Public Shared Sub ServerCall(ByVal iName As String, ByVal iContext As Object)
            Log.Push("[state] server call " & iName)
        End Sub

        Public Shared Sub Free()
            Log.Push("[state] free")
        End Sub

        Public Shared Sub DialogStart(ByVal iCall As [Call])
            Log.Push("[state] dialog " & iCall.ToString())
        End Sub

    End Class

End Namespace
