' Stand-in for TALMEBEX.Infrastructure.Control's SelectionList, its list box and ListChangingEventArgs,
' the host's two-list picker: only the members that the module sets and calls.
Namespace TALMEBEX.Infrastructure.Control

    ''' <summary>Raised when the user asks to add or remove the selected items.</summary>
    Public Class ListChangingEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' The available items ("from" list) and the chosen ones ("to" list) side by side, with Add and
    ''' Remove buttons between them. The buttons only raise ItemsAdding and ItemsRemoving: the owner
    ''' changes the data and binds it again.
    ''' </summary>
    Public Class SelectionList
        Inherits UserControl

        Private Const ButtonsWidth As Integer = 100
        Private ReadOnly _from As New SelectionListListBox()
        Private ReadOnly _to As New SelectionListListBox()
        Private ReadOnly _add As New Button()
        Private ReadOnly _remove As New Button()
        Private _readOnly As Boolean

        Public Event ItemsAdding As EventHandler(Of ListChangingEventArgs)
        Public Event ItemsRemoving As EventHandler(Of ListChangingEventArgs)

        Public Sub New()
            _from.IntegralHeight = False
            _to.IntegralHeight = False
            _add.Text = "Add"
            _remove.Text = "Remove"
            AddHandler _add.Click, Sub() RaiseEvent ItemsAdding(Me, New ListChangingEventArgs())
            AddHandler _remove.Click, Sub() RaiseEvent ItemsRemoving(Me, New ListChangingEventArgs())
            Controls.AddRange(New System.Windows.Forms.Control() {_from, _add, _remove, _to})
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            Dim area As Rectangle = ClientRectangle
            Dim listWidth As Integer = Math.Max(0, (area.Width - ButtonsWidth) \ 2)
            _from.SetBounds(0, 0, listWidth, area.Height)
            _to.SetBounds(area.Width - listWidth, 0, listWidth, area.Height)
            _add.SetBounds(listWidth + 10, area.Height \ 2 - 35, ButtonsWidth - 20, 28)
            _remove.SetBounds(listWidth + 10, area.Height \ 2 + 7, ButtonsWidth - 20, 28)
            MyBase.OnLayout(e)
        End Sub

        Public ReadOnly Property fromSelectionListListBox() As SelectionListListBox
            Get
                Return _from
            End Get
        End Property

        Public ReadOnly Property toSelectionListListBox() As SelectionListListBox
            Get
                Return _to
            End Get
        End Property

        ''' <summary>When True the Add and Remove buttons are disabled.</summary>
        Public Property [Readonly]() As Boolean
            Get
                Return _readOnly
            End Get
            Set(ByVal value As Boolean)
                _readOnly = value
                _add.Enabled = Not value
                _remove.Enabled = Not value
            End Set
        End Property

        Public Property CheckBoxed() As Boolean
        Public Property CheckBoxValueMember() As String
        Public Property ShowAdded() As Boolean

        Public Property FromDataSource() As Object
            Get
                Return _from.DataSource
            End Get
            Set(ByVal value As Object)
                _from.DataSource = value
            End Set
        End Property

        Public Property FromDisplayMember() As String
            Get
                Return _from.DisplayMember
            End Get
            Set(ByVal value As String)
                _from.DisplayMember = value
            End Set
        End Property

        Public Property FromValueMember() As String
            Get
                Return _from.ValueMember
            End Get
            Set(ByVal value As String)
                _from.ValueMember = value
            End Set
        End Property

        Public Property ToDataSource() As Object
            Get
                Return _to.DataSource
            End Get
            Set(ByVal value As Object)
                _to.DataSource = value
            End Set
        End Property

        Public Property ToDisplayMember() As String
            Get
                Return _to.DisplayMember
            End Get
            Set(ByVal value As String)
                _to.DisplayMember = value
            End Set
        End Property

        Public Property ToValueMember() As String
            Get
                Return _to.ValueMember
            End Get
            Set(ByVal value As String)
                _to.ValueMember = value
            End Set
        End Property

        Public Property Text4AddButton() As String
            Get
                Return _add.Text
            End Get
            Set(ByVal value As String)
                _add.Text = value
            End Set
        End Property

        Public Property Text4RemoveButton() As String
            Get
                Return _remove.Text
            End Get
            Set(ByVal value As String)
                _remove.Text = value
            End Set
        End Property

        Public Property Image4AddButton() As Image
            Get
                Return _add.Image
            End Get
            Set(ByVal value As Image)
                _add.Image = value
            End Set
        End Property

        Public Property Image4RemoveButton() As Image
            Get
                Return _remove.Image
            End Get
            Set(ByVal value As Image)
                _remove.Image = value
            End Set
        End Property

        Public Property ImageAlign4AddButton() As ContentAlignment
            Get
                Return _add.ImageAlign
            End Get
            Set(ByVal value As ContentAlignment)
                _add.ImageAlign = value
            End Set
        End Property

        Public Property ImageAlign4RemoveButton() As ContentAlignment
            Get
                Return _remove.ImageAlign
            End Get
            Set(ByVal value As ContentAlignment)
                _remove.ImageAlign = value
            End Set
        End Property

        Public Property ImageList4AddButton() As ImageList
            Get
                Return _add.ImageList
            End Get
            Set(ByVal value As ImageList)
                _add.ImageList = value
            End Set
        End Property

        Public Property ImageList4RemoveButton() As ImageList
            Get
                Return _remove.ImageList
            End Get
            Set(ByVal value As ImageList)
                _remove.ImageList = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A list box that can mark items as deleted, by the value of a named member, and then shows the
    ''' marked items in grey italics while ShowDeleted is True.
    ''' </summary>
    Public Class SelectionListListBox
        Inherits ListBox

        Private ReadOnly _deleted As New HashSet(Of Object)
        Private _memberName As String
        Private _showDeleted As Boolean

        Public Sub New()
            DrawMode = DrawMode.OwnerDrawFixed
        End Sub

        Public Property ShowDeleted() As Boolean
            Get
                Return _showDeleted
            End Get
            Set(ByVal value As Boolean)
                _showDeleted = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Clears every mark.</summary>
        Public Sub ResetDeleted()
            _deleted.Clear()
            Invalidate()
        End Sub

        ''' <summary>Marks the list's items whose named member has the value of one of the given items.</summary>
        Public Sub MarkDeleted(ByVal items As IEnumerable, ByVal memberName As String)
            _memberName = memberName
            For Each item As Object In items
                _deleted.Add(CallByName(item, memberName, CallType.Get))
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 AndAlso e.Index < Items.Count Then
                Dim item As Object = Items(e.Index)
                Dim marked As Boolean = _showDeleted AndAlso _deleted.Count > 0 AndAlso
                    _deleted.Contains(CallByName(item, _memberName, CallType.Get))
                Dim selected As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected
                Using font As New Font(e.Font, If(marked, FontStyle.Italic, FontStyle.Regular))
                    TextRenderer.DrawText(e.Graphics, GetItemText(item), font, e.Bounds,
                        If(marked AndAlso Not selected, Color.Gray, e.ForeColor), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
                End Using
            End If
            e.DrawFocusRectangle()
            MyBase.OnDrawItem(e)
        End Sub
    End Class

End Namespace
