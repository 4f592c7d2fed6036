' Stand-in for TALMEBEX.Infrastructure.Control's WICLinkRichTextBox and HyperLinkClickedEventargs, the
' host's rich text box with clickable links: only the members that the module calls.
Namespace TALMEBEX.Infrastructure.Control

    ''' <summary>
    ''' A rich text box into which InsertLink writes MyLinkData.LinkText as an underlined blue link. Each
    ''' link keeps its own copy of MyLinkData and its range of characters; a click inside that range
    ''' raises HyperLinkClicked with the copy. Links are forgotten when the text is cleared.
    ''' </summary>
    Public Class WICLinkRichTextBox
        Inherits RichTextBox

        Public Enum LinkType
            gModelRx = 0
            gContainer
            gFoodRule
        End Enum

        ''' <summary>What a link shows and points to.</summary>
        Public Class LinkData
            Public Property HyperLinkData() As Object
            Public Property LinkText() As String
            Public Property SupplementLinkData1() As Object
            Public Property SupplementLinkData2() As Object
            Public Property Type() As LinkType

            Friend Function Copy() As LinkData
                Return DirectCast(MemberwiseClone(), LinkData)
            End Function
        End Class

        Private ReadOnly _links As New List(Of (Start As Integer, Finish As Integer, Data As LinkData))

        Public Event HyperLinkClicked As EventHandler(Of HyperLinkClickedEventargs)

        ''' <summary>The data of the next link that InsertLink writes.</summary>
        Public Property MyLinkData() As LinkData = New LinkData

        ''' <summary>Writes MyLinkData.LinkText at the caret as a link holding a copy of MyLinkData.</summary>
        Public Sub InsertLink()
            Dim start As Integer = SelectionStart
            Dim oldFont As Font = If(SelectionFont, Font)
            Dim oldColor As Color = SelectionColor
            SelectedText = MyLinkData.LinkText
            Dim finish As Integer = SelectionStart
            ' The inserted text is styled afterwards: Mono ignores a style set at a bare caret.
            [Select](start, finish - start)
            SelectionFont = New Font(oldFont, oldFont.Style Or FontStyle.Underline)
            SelectionColor = Color.Blue
            [Select](finish, 0)
            SelectionColor = oldColor
            SelectionFont = oldFont
            _links.Add((start, finish, MyLinkData.Copy()))
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            If TextLength = 0 Then _links.Clear()
            MyBase.OnTextChanged(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button <> MouseButtons.Left OrElse SelectionLength > 0 Then Return
            Dim index As Integer = GetCharIndexFromPosition(e.Location)
            For Each link In _links
                If index >= link.Start AndAlso index < link.Finish Then
                    RaiseEvent HyperLinkClicked(Me, New HyperLinkClickedEventargs(link.Data))
                    Return
                End If
            Next
        End Sub
    End Class

    Public Class HyperLinkClickedEventargs
        Inherits EventArgs

        Public Sub New(ByVal linkData As WICLinkRichTextBox.LinkData)
            Me.LinkData = linkData
        End Sub

        ''' <summary>The clicked link's own copy of the link data.</summary>
        Public ReadOnly Property LinkData() As WICLinkRichTextBox.LinkData
    End Class

End Namespace
