Namespace PictureButtons
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class PictureButton
    Inherits System.Windows.Forms.PictureBox

    'Component overrides dispose to clean up the component list
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal e As Boolean)
        If Not (Me.normalIcon Is Nothing) Then
            Me.normalIcon.Dispose()
            Me.normalIcon = Nothing
        End If
        If Not (Me.disabledIcon Is Nothing) Then
            Me.disabledIcon.Dispose()
            Me.disabledIcon = Nothing
        End If
        If e Then
            If Not (Me.components Is Nothing) Then
                components.Dispose()
                GC.SuppressFinalize(Me)
            End If
        End If
        MyBase.Dispose(e)
    End Sub

    'Required by the Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.Name = StringTable.GetString(52494)
        Me.ResumeLayout(False)
    End Sub

End Class
End Namespace
