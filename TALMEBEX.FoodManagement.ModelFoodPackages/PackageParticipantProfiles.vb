' Lets the user pick a model food package from a combo box and move participant profiles between
' an available list and a selected list, passing every data change to the presenter. The presenter
' is injected, and it is handed this view back. OnLoad formats the controls and calls the
' presenter's OnViewReady; OnShown then applies the unit access rights. Changing the package,
' adding profiles and removing profiles all end in ProtectAutoSwitch, which reloads the selected
' list and marks the presenter's auto-switch items as deleted.
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface

''' <summary>
''' This form is used for Package Participant Profiles Panel
''' </summary>
<Microsoft.Practices.CompositeUI.SmartParts.SmartPart()> _
Public Class PackageParticipantProfiles
    Inherits TALMEBEX.Infrastructure.Layout.BaseClass_Form
    Implements IPackageParticipantProfiles

#Region " Windows Form Designer generated code "

#End Region

#Region "Presenter"
    Private _presenter As PackageParticipantProfilesPresenter = Nothing

    <Microsoft.Practices.ObjectBuilder.CreateNew()> _
  Public WriteOnly Property Presenter() As PackageParticipantProfilesPresenter
        Set(ByVal value As PackageParticipantProfilesPresenter)
            _presenter = value
            ' OnLoad, OnShown and every handler call _presenter, so this injection must happen
            ' before the form loads.
            _presenter.View = Me
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Turning off TopLevel lets the form be hosted inside another container.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.TopLevel = False
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Format form
        FormatInitialView()

        ' Bind data to presenter
        _presenter.OnViewReady()

        MyBase.OnLoad(e)

        ' This check runs after OnViewReady, so the combo box is already bound; with no package to
        ' attach profiles to, the selector is locked.
        If cboModelFoodPackage.Items.Count < 1 Then
            selPackagePartProfiles.Readonly = True
        End If

    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        ' Get the security setting based on UnitOfWork, role and view
        Dim uaUnitAccess As IUnitAccess = _presenter.SetSecurity(ViewName)

        ' When there is no access record, all three rights are denied.
        If uaUnitAccess IsNot Nothing Then
            _canAdd = uaUnitAccess.CanAdd
            _canEdit = uaUnitAccess.CanEdit
            _canDelete = uaUnitAccess.CanDelete

        Else ' No Access
            _canAdd = False
            _canEdit = False
            _canDelete = False
        End If

        ' Only the edit right affects the selector here, and it can only lock it, never unlock it.
        If Not _canEdit Then
            selPackagePartProfiles.Readonly = True
        End If

        MyBase.OnShown(e)

    End Sub

    Public Sub BindData() Implements IPackageParticipantProfiles.BindData
        ' SelectedMRx takes priority over InModelRxID. When both are empty, the ID stays
        ' Guid.Empty and the combo box keeps whatever selection binding gives it.
        Dim inModelRXID As Guid = Guid.Empty

        If _presenter.SelectedMRx IsNot Nothing Then
            inModelRXID = _presenter.SelectedMRx.ID

        ElseIf _presenter.InModelRxID <> Guid.Empty Then
            inModelRXID = _presenter.InModelRxID
        End If

        With selPackagePartProfiles.fromSelectionListListBox
            .ValueMember = "ID"
            .DisplayMember = "DisplayName"
            .DataSource = _presenter.ActiveParticipantProfiles
        End With

        With cboModelFoodPackage
            .ValueMember = "ID"
            .DisplayMember = "Name"
            .DataSource = _presenter.ModelRXs

            ' Setting SelectedValue fires SelectedIndexChanged, which updates the presenter and
            ' refreshes the selected list.
            If inModelRXID <> Guid.Empty Then
                .SelectedValue = inModelRXID
            End If

        End With

    End Sub

    Private Sub FormatInitialView()
        ' Format the List Boxes
        selPackagePartProfiles.BorderStyle = BorderStyle.None
        selPackagePartProfiles.ShowAdded = True

        ' Protect the currently displayed information
        ShowAutoSwitch = True

    End Sub

    Public Sub SetFocus() Implements IPackageParticipantProfiles.SetFocus
        txtFocus.Focus()
    End Sub

    Private Sub PopulateLatestLabels(ByVal values As Hashtable)

        Dim dtDate As Date = CDate(values.Item("Date"))
        Dim strDate As String = String.Empty

        ' Date.MinValue leaves the label blank; any other date is shown as month/day/four-digit
        ' year.
        If dtDate <> Date.MinValue Then
            strDate = dtDate.ToString("MM/dd/yyyy")
        End If
        lblmodifiedDate.Text = strDate
        lblModifiedUser.Text = values.Item("User").ToString

    End Sub

    Private Sub cboModelFoodPackage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboModelFoodPackage.SelectedIndexChanged
        ' The handler relies on every combo box item being a cModelRx, because binding uses
        ' _presenter.ModelRXs.
        _presenter.SelectedMRx = CType(cboModelFoodPackage.SelectedItem, cModelRx)

        With selPackagePartProfiles.toSelectionListListBox
            .ValueMember = "ID"
            .DisplayMember = "DisplayNameSelected"
        End With


        ProtectAutoSwitch()

    End Sub

    Private Sub AddButtonClick(ByVal sender As System.Object, ByVal e As TALMEBEX.Infrastructure.Control.ListChangingEventArgs) Handles selPackagePartProfiles.ItemsAdding
        ' The presenter is called once for each highlighted available profile, using the package
        ' ID from the combo box.
        For Each profile As cParticipantProfile In selPackagePartProfiles.fromSelectionListListBox.SelectedItems
            _presenter.CreateModelRXPartProfiles(DirectCast(cboModelFoodPackage.SelectedValue, Guid), profile.ID)
        Next

        ProtectAutoSwitch()
    End Sub

    Private Sub RemoveButtonClick(ByVal sender As System.Object, ByVal e As TALMEBEX.Infrastructure.Control.ListChangingEventArgs) Handles selPackagePartProfiles.ItemsRemoving
        For Each profile As cParticipantProfile In selPackagePartProfiles.toSelectionListListBox.SelectedItems

            ' A link is removed only if it matches both the package and the profile. Default links
            ' are skipped, so they stay in place. At most one link is removed per profile.
            For Each mrxPartProfile As cModRxPartProfile In _presenter.SelectedMRx.cModRXPartProfileList
                If mrxPartProfile.MRx_ID = DirectCast(cboModelFoodPackage.SelectedValue, Guid) And mrxPartProfile.PPro_ID = profile.ID Then
                    If mrxPartProfile.DefaultModelIn Then
                        Exit For
                    End If

                    _presenter.RemoveModelRXPartProfiles(mrxPartProfile)
                    Exit For
                End If
            Next

        Next

        ProtectAutoSwitch()

    End Sub

    ' Show the changes on the selection list
    Public Property ShowAutoSwitch() As Boolean
        Get
            Return selPackagePartProfiles.toSelectionListListBox.ShowDeleted
        End Get

        Set(ByVal value As Boolean)
            selPackagePartProfiles.toSelectionListListBox.ShowDeleted = value

        End Set
    End Property
    Public Sub ProtectAutoSwitch()
        selPackagePartProfiles.ToDataSource = _presenter.SelectedParticipantProfiles(_presenter.SelectedMRx)
        ' The earlier deleted marks are cleared first, so marks from a previously shown package do
        ' not carry over to the new list.
        selPackagePartProfiles.toSelectionListListBox.ResetDeleted()
        selPackagePartProfiles.toSelectionListListBox.MarkDeleted(_presenter.AutoSwitchItems, "ID")

    End Sub

End Class
