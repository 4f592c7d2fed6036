' Stand-in for TALMEBEX.Infrastructure.Layout.BaseClass_Form, the host's base form of the module's
' screens: a borderless form with a header, the last-modified labels and a focus sink.
Namespace TALMEBEX.Infrastructure.Layout

    ''' <summary>
    ''' Base of the screens. The header shows HeaderText at the top; lblmodifiedDate and lblModifiedUser
    ''' sit at the bottom; txtFocus lies outside the visible area and only takes the focus. The controls
    ''' are direct children of the form, so derived designers may reorder them with SetChildIndex.
    ''' </summary>
    Public Class BaseClass_Form
        Inherits Form

        Protected _canAdd As Boolean
        Protected _canEdit As Boolean
        Protected _canDelete As Boolean

        Protected WithEvents lblmodifiedDate As New Label()
        Protected WithEvents lblModifiedUser As New Label()
        Protected WithEvents txtFocus As New TextBox()
        Private ReadOnly lblHeader As New Label()

        Public Sub New()
            SuspendLayout()
            FormBorderStyle = FormBorderStyle.None
            ClientSize = New Size(800, 500)
            lblHeader.Dock = DockStyle.Top
            lblHeader.Height = 30
            lblHeader.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
            lblHeader.TextAlign = ContentAlignment.MiddleLeft
            lblHeader.Padding = New Padding(6, 0, 0, 0)
            lblmodifiedDate.SetBounds(6, 478, 200, 16)
            lblmodifiedDate.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            lblModifiedUser.SetBounds(594, 478, 200, 16)
            lblModifiedUser.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            lblModifiedUser.TextAlign = ContentAlignment.TopRight
            txtFocus.SetBounds(-100, -100, 10, 20)
            txtFocus.TabStop = False
            Controls.AddRange(New System.Windows.Forms.Control() {lblHeader, lblmodifiedDate, lblModifiedUser, txtFocus})
            ResumeLayout(False)
        End Sub

        ''' <summary>The screen's header, shown at its top.</summary>
        Public Property HeaderText() As String
            Get
                Return lblHeader.Text
            End Get
            Set(ByVal value As String)
                lblHeader.Text = value
            End Set
        End Property

        ''' <summary>The screen's name, as the security service knows it.</summary>
        Public Property ViewName() As String

    End Class

End Namespace
