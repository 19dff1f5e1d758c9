Imports System.Windows.Forms

''' <summary>
''' Answers the next dialog the way a person would: a WinForms timer, started before the call that
''' opens the dialog, finds it in Application.OpenForms, lets the test fill its fields and sets its
''' DialogResult.
''' </summary>
Public Class DialogAnswer
    Private WithEvents mTimer As New Timer With {.Interval = 200}
    Private mFill As Action(Of Form)
    Private mResult As DialogResult
    ''' <summary>The caption of the dialog that was answered.</summary>
    Public Caption As String
    ''' <summary>The text of all labels of the dialog.</summary>
    Public Shown As String

    Public Sub New(ByVal iResult As DialogResult, Optional ByVal iFill As Action(Of Form) = Nothing)
        mResult = iResult
        mFill = iFill
        mTimer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        For Each lForm As Form In Application.OpenForms
            If lForm.Visible AndAlso lForm.Modal Then
                mTimer.Stop()
                Caption = lForm.Text
                Shown = String.Join(vbLf, AllControls(lForm).Select(Function(c) c.Text))
                If mFill IsNot Nothing Then mFill(lForm)
                lForm.DialogResult = mResult
                Return
            End If
        Next
    End Sub

    Public Shared Function AllControls(ByVal iParent As Control) As IEnumerable(Of Control)
        Return iParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>The control of that name on the dialog.</summary>
    Public Shared Function Find(Of T As Control)(ByVal iForm As Form, ByVal iName As String) As T
        Return CType(iForm.Controls.Find(iName, True)(0), T)
    End Function
End Class
