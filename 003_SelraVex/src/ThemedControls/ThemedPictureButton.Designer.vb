Namespace ThemedControls

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Class ThemedPictureButton
        Inherits PictureBox

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(ByVal e As Boolean)
            If mNormalIcon IsNot Nothing Then
                mNormalIcon.Dispose()
                mNormalIcon = Nothing
            End If

            If mHoverIcon IsNot Nothing Then
                mHoverIcon.Dispose()
                mHoverIcon = Nothing
            End If

            If (e) Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                    GC.SuppressFinalize(Me)
                End If
            End If
            MyBase.Dispose(e)
        End Sub

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            SuspendLayout()
            Name = StringTable.GetString(49156)
            ResumeLayout(False)

        End Sub

    End Class
End Namespace
