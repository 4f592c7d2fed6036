' Shows model verification results in a link-capable rich text box and sends clicks on those links
' to the presenter for navigation. The presenter is injected through the Presenter property, whose
' setter points the presenter back at this view. OnLoad calls OnViewReady and then renders the
' presenter's Data.ValidationResults. Each piece of text is formatted by setting the Selection
' properties first and then assigning SelectedText, so the order of those statements decides how
' each piece looks. A clicked link carries a Guid and a link type, and the type selects which
' presenter method receives the Guid.
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Control
Imports TALMEBEX.Infrastructure.Layout
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.CompositeUI.SmartParts
Imports Microsoft.Practices.ObjectBuilder
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.HelperClasses

<SmartPart()> _
Partial Public Class VerificationResultsView
    Inherits BaseClass_Form
    Implements IVerificationResultsView

    Private _presenter As VerificationResultsViewPresenter = Nothing

    Public Sub New()
        InitializeComponent()
        ' With TopLevel set to False, the form can be placed inside another container as a child
        ' control instead of opening as its own window.
        TopLevel = False
    End Sub

    ''' <summary>
    ''' ObjectBuilder builds a new presenter for this attribute and injects it here, and the setter
    ''' gives that presenter a reference back to this view.
    ''' </summary>
    <CreateNew()> _
    Public WriteOnly Property Presenter() As VerificationResultsViewPresenter
        Set(ByVal value As VerificationResultsViewPresenter)
            _presenter = value
            _presenter.View = Me
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' This relies on injection having already set _presenter. OnViewReady runs before
        ' Data.ValidationResults is read for rendering.
        _presenter.OnViewReady()

        Me.DisplayValidationResults(_presenter.Data.ValidationResults)

    End Sub

    ''' <summary>
    ''' Each model gets a blue 12pt link header, followed by its model errors (red, bulleted, indent
    ''' 10) with their items at indent 40, and then its profile errors. An empty list shows
    ''' "Verification Successful" only when the presenter reports that a verification was requested;
    ''' otherwise the box stays empty.
    ''' </summary>
    Public Sub DisplayValidationResults(ByRef models As Infrastructure.Interface.BusinessEntities.ClientList(Of ModelFoodPackages.Interface.HelperClasses.ModelVerifyResults)) Implements IVerificationResultsView.DisplayValidationResults
        txtResults.Clear()
        If models.Count <= 0 Then
            If _presenter.VerificationWasRequested Then
                ' Selection formatting set on an empty selection applies to the text that the next
                ' SelectedText assignment inserts at the caret.
                txtResults.SelectionFont = New Font("Tahoma", 12, FontStyle.Bold)
                txtResults.SelectionColor = Color.Blue
                txtResults.SelectionIndent = 0
                txtResults.SelectionBullet = False
                txtResults.SelectedText = "Verification Successful"
            End If
        Else
            For Each model As ModelVerifyResults In models
                txtResults.SelectionFont = New Font("Tahoma", 12, FontStyle.Bold)
                txtResults.SelectionColor = Color.Blue
                txtResults.SelectionIndent = 0
                txtResults.SelectionBullet = False
                txtResults.MyLinkData.LinkText = model.Description
                txtResults.MyLinkData.HyperLinkData = model.Id
                txtResults.MyLinkData.Type = WICLinkRichTextBox.LinkType.gModelRx
                ' InsertLink uses the MyLinkData values set just above, so the model Id and the
                ' gModelRx type come back to txtResults_HyperLinkClicked when the link is clicked.
                txtResults.InsertLink()
                txtResults.SelectedText = ControlChars.CrLf

                Dim errors As ClientList(Of ModelError) = model.ModelErrors
                For Each err As ModelError In errors
                    txtResults.SelectionFont = New Font("Tahoma", 10, FontStyle.Bold)
                    txtResults.SelectionColor = Color.Red
                    txtResults.SelectionIndent = 10
                    txtResults.SelectionBullet = True
                    txtResults.SelectedText = err.Description & ControlChars.CrLf
                    If err.ModelErrorItems.Count > 0 Then
                        For Each mei As ModelErrorItem In err.ModelErrorItems
                            txtResults.SelectionFont = New Font("Tahoma", 10, FontStyle.Regular)
                            txtResults.SelectionIndent = 40
                            txtResults.SelectionColor = Color.Black
                            txtResults.SelectionBullet = False
                            ' An item whose Id is Guid.Empty has nothing to navigate to, so it is
                            ' written as plain text.
                            If mei.Id.Equals(Guid.Empty) Then
                                txtResults.SelectedText = mei.Description & ControlChars.CrLf
                            Else
                                txtResults.MyLinkData.LinkText = mei.Description
                                txtResults.MyLinkData.HyperLinkData = mei.Id
                                txtResults.MyLinkData.Type = WICLinkRichTextBox.LinkType.gContainer
                                txtResults.InsertLink()
                                ' The item font is applied again after InsertLink so that the line
                                ' break is written in that font, whatever formatting the link
                                ' leaves at the caret.
                                txtResults.SelectionFont = New Font("Tahoma", 10, FontStyle.Regular)
                                txtResults.SelectedText = ControlChars.CrLf
                            End If
                        Next
                    End If
                Next
                Dim profileErrors As ClientList(Of ProfileError) = model.ProfileErrors
                For Each perr As ProfileError In profileErrors
                    txtResults.SelectionFont = New Font("Tahoma", 10, FontStyle.Bold)
                    txtResults.SelectionColor = Color.Red
                    txtResults.SelectionIndent = 10
                    txtResults.SelectionBullet = False
                    txtResults.SelectedText = perr.Description & ControlChars.CrLf
                    If perr.ProfileErrorItems.Count > 0 Then
                        For Each pei As ProfileErrorItem In perr.ProfileErrorItems
                            txtResults.SelectionFont = New Font("Tahoma", 10, FontStyle.Regular)
                            txtResults.SelectionIndent = 40
                            txtResults.SelectionColor = Color.Black
                            ' Profile error items are bulleted, while the profile error lines
                            ' themselves are not. Model errors use the opposite arrangement.
                            txtResults.SelectionBullet = True
                            If pei.Id.Equals(Guid.Empty) Then
                                txtResults.SelectedText = pei.Description & ControlChars.CrLf
                            Else
                                ' For a linked profile item, the link shows Name, and Description
                                ' follows as plain text after two spaces.
                                txtResults.MyLinkData.LinkText = pei.Name
                                txtResults.MyLinkData.HyperLinkData = pei.Id
                                txtResults.MyLinkData.Type = WICLinkRichTextBox.LinkType.gFoodRule
                                txtResults.InsertLink()
                                txtResults.SelectionFont = New Font("Tahoma", 10, FontStyle.Regular)
                                txtResults.SelectedText = "  " & pei.Description & ControlChars.CrLf
                            End If
                        Next
                    End If

                Next
                ' Indent and bullet are reset, and a blank line is written, so the next model's
                ' header starts flush left after a visible gap.
                txtResults.SelectionIndent = 0
                txtResults.SelectionBullet = False
                txtResults.SelectedText = ControlChars.CrLf
            Next

        End If

    End Sub


    Private Sub txtResults_HyperLinkClicked(ByVal sender As Object, ByVal e As TALMEBEX.Infrastructure.Control.HyperLinkClickedEventargs) Handles txtResults.HyperLinkClicked
        ' HyperLinkData is cast back to Guid because every link inserted above stores an Id there.
        ' Link types not listed here are ignored.
        Select Case e.LinkData.Type
            Case WICLinkRichTextBox.LinkType.gModelRx
                Dim modelId As Guid = CType(e.LinkData.HyperLinkData, Guid)
                _presenter.GoToModelRx(modelId)
            Case WICLinkRichTextBox.LinkType.gFoodRule
                Dim foodRuleId As Guid = CType(e.LinkData.HyperLinkData, Guid)
                _presenter.GoToFoodRule(foodRuleId)

            Case WICLinkRichTextBox.LinkType.gContainer
                Dim containerId As Guid = CType(e.LinkData.HyperLinkData, Guid)
                _presenter.GoToContainer(containerId)
        End Select

    End Sub
End Class
