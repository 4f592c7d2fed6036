<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VerificationResultsView
    Inherits TALMEBEX.Infrastructure.Layout.BaseClass_Form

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
        Dim WICLinkData1 As TALMEBEX.Infrastructure.Control.WICLinkRichTextBox.LinkData = New TALMEBEX.Infrastructure.Control.WICLinkRichTextBox.LinkData
        Me.txtResults = New TALMEBEX.Infrastructure.Control.WICLinkRichTextBox
        Me.hlpHelp = New System.Windows.Forms.HelpProvider
        Me.SuspendLayout()
        '
        'txtResults
        '
        Me.txtResults.DetectUrls = False
        Me.txtResults.Location = New System.Drawing.Point(29, 57)
        WICLinkData1.HyperLinkData = Nothing
        WICLinkData1.LinkText = Nothing
        WICLinkData1.SupplementLinkData1 = Nothing
        WICLinkData1.SupplementLinkData2 = Nothing
        WICLinkData1.Type = 0
        Me.txtResults.MyLinkData = WICLinkData1
        Me.txtResults.Name = "txtResults"
        Me.txtResults.Size = New System.Drawing.Size(743, 369)
        Me.txtResults.TabIndex = 402
        Me.txtResults.Text = ""
        '
        'hlpHelp
        '
        Me.hlpHelp.HelpNamespace = "TALMEBEX_Help.chm"
        '
        'VerificationResultsView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = False
        Me.ClientSize = New System.Drawing.Size(800, 500)
        Me.Controls.Add(Me.txtResults)
        Me.HeaderText = "Verification Results"
        Me.hlpHelp.SetHelpKeyword(Me, "/Food_Management_Panels/Verification_Results_Panel.htm")
        Me.hlpHelp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "VerificationResultsView"
        Me.hlpHelp.SetShowHelp(Me, True)
        Me.Text = "VerificationResultsView"
        Me.Controls.SetChildIndex(Me.txtResults, 0)
        Me.Controls.SetChildIndex(Me.lblmodifiedDate, 0)
        Me.Controls.SetChildIndex(Me.lblModifiedUser, 0)
        Me.Controls.SetChildIndex(Me.txtFocus, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtResults As TALMEBEX.Infrastructure.Control.WICLinkRichTextBox
    Friend WithEvents hlpHelp As System.Windows.Forms.HelpProvider

End Class
