''' <summary>
''' Contract that lets a presenter rebind this view's data and move focus to it.
''' </summary>
Public Interface IPackageParticipantProfiles

    Sub BindData()

    Sub SetFocus()

End Interface
