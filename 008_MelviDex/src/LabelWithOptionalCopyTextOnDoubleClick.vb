''' <summary>
''' A Label whose double-click leaves the clipboard as it was, unless CopyTextOnDoubleClick is set:
''' the Windows label copies its text to the clipboard on a double-click, which would overwrite what
''' the user copied. Double-click handlers still run.
''' </summary>
Public Class LabelWithOptionalCopyTextOnDoubleClick
    Inherits Label

    Private Const WM_LBUTTONDBLCLK As Integer = &H203
    Private clipboardText As String

    <System.ComponentModel.DefaultValue(False)>
    Property CopyTextOnDoubleClick As Boolean

    Protected Overrides Sub WndProc(ByRef m As Message)
        If Not CopyTextOnDoubleClick AndAlso m.Msg = WM_LBUTTONDBLCLK Then
            Try
                If Clipboard.ContainsText() Then clipboardText = Clipboard.GetText()
            Catch ex As Exception
            End Try
        End If
        MyBase.WndProc(m)
    End Sub

    Protected Overrides Sub OnDoubleClick(e As EventArgs)
        If Not String.IsNullOrEmpty(clipboardText) Then
            Try
                Clipboard.SetText(clipboardText)
            Catch ex As Exception
            End Try
        End If
        clipboardText = Nothing
        MyBase.OnDoubleClick(e)
    End Sub
End Class
