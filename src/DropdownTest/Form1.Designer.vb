Namespace DropdownTest
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.lstValues = New Infragistics.Win.UltraWinGrid.UltraCombo
        CType(Me.lstValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lstValues
        '
        Me.lstValues.CheckedListSettings.CheckStateMember = ""
        Me.lstValues.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
        Me.lstValues.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Appearance6.BorderColor = System.Drawing.SystemColors.Control
        Me.lstValues.DisplayLayout.Override.RowAppearance = Appearance6
        Me.lstValues.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
        Me.lstValues.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.lstValues.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.lstValues.DropDownWidth = 383
        Me.lstValues.Location = New System.Drawing.Point(40, 56)
        Me.lstValues.Name = "lstValues"
        Me.lstValues.PreferredDropDownSize = New System.Drawing.Size(0, 0)
        Me.lstValues.Size = New System.Drawing.Size(544, 22)
        Me.lstValues.TabIndex = 4
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(625, 358)
        Me.Controls.Add(Me.lstValues)
        Me.Name = "Form1"
        Me.Text = "Form1"
        CType(Me.lstValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstValues As Infragistics.Win.UltraWinGrid.UltraCombo
End Class
End Namespace
