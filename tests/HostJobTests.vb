Imports System.Reflection
Imports TALMEBEX.FoodManagement.ModelFoodPackages
Imports TALMEBEX.FoodManagementProxyService
Imports TALMEBEX.Services.FoodManagement.BusinessObjects

''' <summary>
''' The module's jobs, each done as a user does it in the example host (stubs/Shell): nodes are
''' selected in its tree, the screens' controls are found by name and edited, message boxes are
''' answered by clicking their buttons; the tests read what the user sees and, after a save, the server.
''' </summary>
Public Class HostJobTests

    ''' <summary>
    ''' IDs of two seeded packages, used to read those packages back from the host's server after a
    ''' save.
    ''' </summary>
    Private Shared ReadOnly ChildStandard As New Guid("a0000000-0000-0000-0000-000000000001")
    Private Shared ReadOnly ChildExtraMilk As New Guid("a0000000-0000-0000-0000-000000000003")

#Region "Helpers"

    ''' <summary>Lets the host handle what is queued (node selections are posted).</summary>
    Private Shared Sub Pump()
        ' A fixed number of passes rather than a wait for idle: work that a handler posts during
        ' one pass, such as a node selection made through BeginInvoke, only runs in a later pass,
        ' and chained selections need several.
        For i As Integer = 1 To 20
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Each call builds its own host on a fresh copy of the seed data unless the test passes edited
    ''' data, so a save in one test is not seen by another. The form is shown before the node is
    ''' selected, since focus and Leave events only work on visible controls; the caller disposes
    ''' the host.
    ''' </summary>
    Private Shared Function Open(Optional ByVal node As String = "nodeModelFoodPackage", Optional ByVal data As XDocument = Nothing) As Shell.ShellForm
        Dim host As New Shell.ShellForm(If(data, Stubs.SeedData.Load()))
        host.Show()
        Pump()
        Go(host, node)
        Return host
    End Function

    Private Shared Sub Go(ByVal host As Shell.ShellForm, ByVal node As String)
        ' Setting SelectedNode raises the tree's BeforeSelect and AfterSelect as a user's click
        ' does, so the host's close question and the node's event topic both run; Single fails the
        ' test when the name is missing or doubled.
        host.Tree.SelectedNode = host.Tree.Nodes.Find(node, True).Single()
        Pump()
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal host As Shell.ShellForm, ByVal name As String) As T
        ' Only the workspace is searched, through all nesting levels, so the control must belong
        ' to the screen now shown and its name must be unique there; DirectCast throws when the
        ' control is of another type.
        Return DirectCast(host.Workspace.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Sub Click(ByVal host As Shell.ShellForm, ByVal name As String)
        ' PerformClick raises Click only on a button that can be selected, and first validates the
        ' control holding the focus, as a real click would, so an edit just typed is checked
        ' before the click's own work.
        Find(Of Button)(host, name).PerformClick()
        Pump()
    End Sub

    ''' <summary>Types into a box, as the user does after clicking into it.</summary>
    Private Shared Sub Type(ByVal host As Shell.ShellForm, ByVal name As String, ByVal text As String)
        Dim box As Control = Find(Of Control)(host, name)
        ' Focusing first makes the box the active control, so moving the focus away later
        ' (LeaveHeader, or a click's validation) raises its Leave and Validating events; setting
        ' Text raises TextChanged as typing does.
        box.Focus()
        box.Text = text
    End Sub

    ''' <summary>Moves the focus out of the package header, which checks the header.</summary>
    Private Shared Sub LeaveHeader(ByVal host As Shell.ShellForm)
        ' Any header box holding the focus loses it here and runs its checks; the pumping lets the
        ' messages they publish reach the host's list.
        Find(Of Control)(host, "cboPackage").Focus()
        Pump()
    End Sub

    Private Shared Sub Pick(ByVal host As Shell.ShellForm, ByVal name As String, ByVal text As String)
        Dim combo As ComboBox = Find(Of ComboBox)(host, name)
        ' FindStringExact gives -1 when no item matches, and index -1 clears the selection instead
        ' of failing, so a misspelled text only shows up in later assertions. Setting
        ' SelectedIndex raises SelectedIndexChanged as a user's choice does.
        combo.SelectedIndex = combo.FindStringExact(text)
        Pump()
    End Sub

    Private Shared Function Items(ByVal list As ListControl) As String
        ' ComboBox and ListBox keep their items in different collection types, so the list is cast
        ' by its kind; any other ListControl fails the cast. GetItemText applies the display
        ' member, giving the text the user reads; a blank entry becomes an empty segment, so the
        ' new package's list starts with a bar.
        Dim entries As IList = If(TypeOf list Is ComboBox, CType(CType(list, ComboBox).Items, IList), CType(list, ListBox).Items)
        Return String.Join("|", entries.Cast(Of Object)().Select(Function(o) list.GetItemText(o)))
    End Function

    Private Shared Function Messages(ByVal host As Shell.ShellForm) As String
        ' The host fills this list with each message's PublicErrorDc in the order they were
        ' published; no messages give an empty string.
        Return String.Join("|", host.Messages.Items.Cast(Of Object)())
    End Function

    ''' <summary>The grid's lines: food item and the three quantities.</summary>
    Private Shared Function Lines(ByVal host As Shell.ShellForm) As String
        ' Each row gives its food item, then its Qty, 2/3 Qty and 1/3 Qty cells as formatted on
        ' screen, joined by spaces, and rows are joined by bars; a blank new row reads " 0 0 0".
        Return String.Join("|", Find(Of DataGridView)(host, "dgvFoods").Rows.Cast(Of DataGridViewRow)().Select(
            Function(r) String.Join(" ", From c In {"colFoodItem", "colQty", "colQty2", "colQty1"} Select r.Cells(c).FormattedValue)))
    End Function

    Private Shared Function Screen(ByVal host As Shell.ShellForm) As String
        ' The names of the workspace's top-level controls tell which screen is shown; an empty
        ' string means no screen is open.
        Return String.Join(",", host.Workspace.Controls.Cast(Of Control)().Select(Function(c) c.Name))
    End Function

    Private Shared Function Server(ByVal host As Shell.ShellForm, ByVal id As Guid) As ModelRx
        ' Reads the models from the server service the host registered, not from the screen, so
        ' the result shows what a save stored; Single fails when the ID is not on the server.
        Return host.RootWorkItem.Services.Get(Of IFoodManagementProxyService)().GetModels().ModelRxList.Single(Function(m) m.ID = id)
    End Function

    ''' <summary>Clicks the host's Save button and returns the status line texts shown meanwhile.</summary>
    Private Shared Function Save(ByVal host As Shell.ShellForm) As String
        ' Every status text set while saving is recorded, so the result shows the whole sequence;
        ' a save that never starts changes nothing and returns an empty string. The handler is
        ' removed afterwards so a later save records only its own texts.
        Dim shown As New List(Of String)
        Dim record As EventHandler = Sub(sender, e) shown.Add(host.StatusLine.Text)
        AddHandler host.StatusLine.TextChanged, record
        ' Items.Find matches tool strip items by Name, here only at the strip's top level; Single
        ' requires exactly one Save item.
        host.Tools.Items.Find("Save", False).Single().PerformClick()
        Pump()
        RemoveHandler host.StatusLine.TextChanged, record
        Return String.Join("|", shown)
    End Function

    ''' <summary>A click on a link of the results box: the box's MouseUp over the link's text.</summary>
    Private Shared Sub ClickLink(ByVal host As Shell.ShellForm, ByVal text As String)
        Dim box As RichTextBox = Find(Of RichTextBox)(host, "txtResults")
        ' RichTextBox.Find gives the index of the first occurrence, so the link clicked is the
        ' first place the text appears in the results.
        Dim index As Integer = box.Find(text)
        box.Select(index, 0)
        ' The point of the second character, moved one pixel further in, lies inside the link
        ' rather than on its edge.
        Dim at As Point = box.GetPositionFromCharIndex(index + 1)
        ' OnMouseUp is protected, so it is reached through reflection; invoking the method
        ' declared on Control still runs any override of the box, and it raises MouseUp for the
        ' screen's handler as the release of a real click does.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(
            box, {New MouseEventArgs(MouseButtons.Left, 1, at.X + 1, at.Y + 1, 0)})
        Pump()
    End Sub

#End Region

#Region "Jobs"

    <Fact>
    Public Sub OpenShowsTheCurrentPackagesWithTheFirstOnesLines()
        ' Using disposes its resources in reverse order, so the answerer is still in place while
        ' the host closes.
        Ui.Run(Sub()
                   Using ok As New MessageBoxAnswerer("OK"), host As Shell.ShellForm = Open()
                       ' Only current packages are listed, sorted by name, and the first one is
                       ' bound: its name fills the header, its lines fill the grid, and the
                       ' category and food item boxes show its first line.
                       Assert.Equal("Child Extra Milk|Child Standard|Infant Formula 0-3 Months", Items(Find(Of ComboBox)(host, "cboPackage")))
                       Assert.Equal("Child Extra Milk", Find(Of TextBox)(host, "txtName").Text)
                       Assert.Equal("Milk Whole 1 gal 6 4 2|Cereal 36 oz 1 1 1", Lines(host))
                       Assert.Equal("Milk", Find(Of ComboBox)(host, "cboCategory").Text)
                       Assert.Equal("Milk Whole 1 gal", Find(Of ComboBox)(host, "cboFoodItem").Text)
                       ' The module adds exactly one item, named Save, to the tool strip the host
                       ' registered as a service.
                       Assert.Equal("Save", host.Tools.Items.Cast(Of ToolStripItem)().Single().Name)
                       Assert.Empty(ok.Answered)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub FilterAndMoveBetweenPackages()
        Ui.Run(Sub()
                   Using host As Shell.ShellForm = Open()
                       Dim packages As ComboBox = Find(Of ComboBox)(host, "cboPackage")
                       ' The Expired filter leaves one package, which is bound at once, so the
                       ' grid already shows its lines.
                       Pick(host, "cboFilter", "Expired")
                       Assert.Equal("Child Standard 2019", Items(packages))
                       Assert.Equal("Milk Whole 1 gal 4 3 1|Juice 64 oz 1 1 1", Lines(host))
                       ' All packages keep the bound one.
                       Pick(host, "cboFilter", "All")
                       Assert.Equal("Child Extra Milk|Child Standard|Child Standard 2019|Infant Formula 0-3 Months", Items(packages))
                       Assert.Equal("Child Standard 2019", Find(Of TextBox)(host, "txtName").Text)
                       ' Choosing a package from the list rebinds the header, the formula fields
                       ' and the grid to it.
                       Pick(host, "cboPackage", "Infant Formula 0-3 Months")
                       Assert.Equal("Infant Formula 0-3 Months", Find(Of TextBox)(host, "txtName").Text)
                       Assert.Equal("1", Find(Of TextBox)(host, "txtFormulaFull").Text)
                       Assert.Equal("Infant Formula Powder 12.4 oz 9 6 3", Lines(host))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub NewPackageAndHeaderEditsShowTheirMessages()
        Ui.Run(Sub()
                   Using host As Shell.ShellForm = Open()
                       ' A new package appears as a blank first entry in the list and starts with
                       ' no lines.
                       Click(host, "btnNew")
                       Assert.Equal("|Child Extra Milk|Child Standard|Infant Formula 0-3 Months", Items(Find(Of ComboBox)(host, "cboPackage")))
                       Assert.Equal("", Lines(host))
                       LeaveHeader(host)
                       ' Leaving the blank header lists its required fields first, then the rule
                       ' that a package needs a food item.
                       Assert.Equal("Name is required.|Sort Order is required.|A food package must have at least one food item.", Messages(host))

                       Type(host, "txtName", "Child Standard")
                       Type(host, "txtSortOrder", "5")
                       LeaveHeader(host)
                       ' Once a name and a sort order are filled, the required messages go;
                       ' reusing an existing package's name adds the uniqueness message after the
                       ' food item one.
                       Assert.Equal("A food package must have at least one food item.|The ModelRx name must be unique.", Messages(host))

                       Type(host, "txtName", "Child Plus")
                       Dim ending As DateTimePicker = Find(Of DateTimePicker)(host, "dtpEnd")
                       ending.Focus()
                       ' An end date equal to the effective date is refused; the picker is focused
                       ' first so that leaving the header checks it.
                       ending.Value = Find(Of DateTimePicker)(host, "dtpEffective").Value
                       LeaveHeader(host)
                       Assert.Equal("The End Date must be later than the Effective Date.|A food package must have at least one food item.", Messages(host))
                       ' The list entry of the new package follows the name typed into the header.
                       Assert.Equal("Child Plus", Find(Of ComboBox)(host, "cboPackage").Text)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub FoodLinesAreAddedCheckedDerivedAndRemoved()
        Ui.Run(Sub()
                   Using ok As New MessageBoxAnswerer("OK"), yes As New MessageBoxAnswerer("Yes"), host As Shell.ShellForm = Open()
                       Pick(host, "cboPackage", "Child Standard")
                       ' Child Standard has three lines, so the first click adds a blank fourth
                       ' row.
                       Click(host, "btnAddLine")
                       ' Only the categories active on the package's effective date (juice ended in 2019).
                       Assert.Equal("Milk|Breakfast Cereal|Fruits and Vegetables|Infant Formula", Items(Find(Of ComboBox)(host, "cboCategory")))
                       ' A blank line may not be left.
                       Click(host, "btnAddLine")
                       ' The second click adds no row while the blank one is unfinished; it checks
                       ' that row instead and lists its three messages.
                       Assert.Equal(4, Find(Of DataGridView)(host, "dgvFoods").RowCount)
                       Assert.Equal("Category is required.|Food Item is required.|Qty or 2/3 Qty or 1/3 Qty must be greater than 0.", Messages(host))

                       Pick(host, "cboCategory", "Milk")
                       ' The food item list holds only the chosen category's items, after a blank
                       ' entry.
                       Assert.Equal("|Milk Lowfat 1/2 gal|Milk Whole 1 gal", Items(Find(Of ComboBox)(host, "cboFoodItem")))
                       Pick(host, "cboFoodItem", "Milk Lowfat 1/2 gal")
                       Type(host, "txtQty", "3")
                       Type(host, "txtStartFI", "1")
                       ' With Qty 3 the screen fills 2/3 Qty with 2 and 1/3 Qty with 1.
                       Assert.Equal("2", Find(Of TextBox)(host, "txtQty2").Text)
                       Assert.Equal("1", Find(Of TextBox)(host, "txtQty1").Text)
                       Click(host, "btnAddLine")
                       Assert.Equal("", Messages(host))
                       ' The finished line keeps its place, the messages clear, and another blank
                       ' row is added for the next line.
                       Assert.Equal("Milk Whole 1 gal 4 3 1|Cereal 36 oz 1 1 1|Fruits and Vegetables CVV $1 9 9 9|Milk Lowfat 1/2 gal 3 2 1| 0 0 0", Lines(host))

                       ' The current row is the new blank one, so removing it asks once for
                       ' confirmation, answered Yes, and the four filled lines remain.
                       Click(host, "btnRemoveLine")
                       Assert.Equal({"Delete Confirmation"}, yes.Answered)
                       Assert.Equal("Milk Whole 1 gal 4 3 1|Cereal 36 oz 1 1 1|Fruits and Vegetables CVV $1 9 9 9|Milk Lowfat 1/2 gal 3 2 1", Lines(host))

                       ' Containers not active on the effective date are named when the package is shown.
                       Assert.Empty(ok.Answered)
                       ' The date is set without focusing the picker; the box naming inactive
                       ' containers appears only when Child Standard is bound again after
                       ' switching away.
                       Find(Of DateTimePicker)(host, "dtpEffective").Value = New Date(2014, 1, 1)
                       Pick(host, "cboPackage", "Child Extra Milk")
                       Pick(host, "cboPackage", "Child Standard")
                       Assert.Equal({"Inactive or Expired Product Containers"}, ok.Answered)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub SaveSendsTheEditsThenShowsThemReloaded()
        Ui.Run(Sub()
                   Using yes As New MessageBoxAnswerer("Yes"), host As Shell.ShellForm = Open()
                       Pick(host, "cboPackage", "Child Standard")
                       Type(host, "txtName", "Child Basic")
                       LeaveHeader(host)
                       Dim grid As DataGridView = Find(Of DataGridView)(host, "dgvFoods")
                       ' Making row 1 current makes the Cereal line the one btnRemoveLine removes,
                       ' after a Yes.
                       grid.CurrentCell = grid.Rows(1).Cells("colFoodItem")
                       Click(host, "btnRemoveLine")

                       ' A save that goes through shows its progress text, then Ready.
                       Assert.Equal("Saving Model Packages...|Ready", Save(host))
                       Dim saved As ModelRx = Server(host, ChildStandard)
                       Assert.Equal("Child Basic", saved.Name)
                       ' The server kept the first and third lines in their order and no longer
                       ' has the removed Cereal line.
                       Assert.Equal({"a1000000-0000-0000-0000-000000000001", "a1000000-0000-0000-0000-000000000003"}, saved.ModProdContainerList.Select(Function(l) l.ID.ToString()))
                       Assert.Equal("Child Basic", Find(Of TextBox)(host, "txtName").Text)
                       ' After the reload the renamed package sorts first in the list and stays
                       ' bound.
                       Assert.Equal("Child Basic|Child Extra Milk|Infant Formula 0-3 Months", Items(Find(Of ComboBox)(host, "cboPackage")))
                       Assert.Equal("Milk Whole 1 gal 4 3 1|Fruits and Vegetables CVV $1 9 9 9", Lines(host))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub VerifyOnePassingThenOneFailingPackage()
        Ui.Run(Sub()
                   Using ok As New MessageBoxAnswerer("OK"), host As Shell.ShellForm = Open()
                       Pick(host, "cboPackage", "Child Standard")
                       Click(host, "btnVerify")
                       ' A passing package gets one OK box, and the package screen stays.
                       Assert.Equal({"Model Verification"}, ok.Answered)
                       Assert.Equal("ModelFoodPackageView", Screen(host))

                       Pick(host, "cboPackage", "Child Extra Milk")
                       Click(host, "btnVerify")
                       ' A failing package switches the tree to the results node and opens its
                       ' screen.
                       Assert.Equal("nodeVerificationResults", host.Tree.SelectedNode.Name)
                       Assert.Equal("VerificationResultsView", Screen(host))
                       ' With blank lines left out, the results give the package, then the
                       ' profile, then the rule with the amounts over its maximum.
                       Assert.Equal({"Child Extra Milk", "Child - 12 to 59 months",
                                     "Milk - Women and Children  Food rule Milk - Women and Children is exceeded by Milk Whole 1 gal: the maximum is 16.00 qt, the package gives 24.00 qt."},
                                    Find(Of RichTextBox)(host, "txtResults").Lines.Where(Function(l) l <> ""))
                       ' The failing verification added no box.
                       Assert.Single(ok.Answered)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub VerifyAllListsOnlyTheFailingPackage()
        Ui.Run(Sub()
                   Using ok As New MessageBoxAnswerer("OK"), host As Shell.ShellForm = Open()
                       ' Verify All runs from the opening screen; only failing packages are listed
                       ' and no box is shown.
                       Click(host, "btnVerifyAll")
                       Assert.Equal("VerificationResultsView", Screen(host))
                       Dim results As String = Find(Of RichTextBox)(host, "txtResults").Text
                       Assert.StartsWith("Child Extra Milk", results)
                       Assert.DoesNotContain("Child Standard", results)
                       Assert.DoesNotContain("Infant Formula 0-3", results)
                       Assert.Empty(ok.Answered)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub VerifyAllTakesTheFallbackProfileWhenItIsOn()
        ' The formula package goes to the 6-11 months infant, whose fallback is the 0-3 months profile:
        ' its 810 fl oz pass that profile's 870, not the 6-11 months' 624 and 32 extra.
        Dim data As XDocument = Stubs.SeedData.Load()
        ' XML axis properties edit the seed before the host is built from it: the fallback
        ' parameter is turned on and the formula package's profile row is pointed at another
        ' profile.
        data.Root.Element("SystemParameters").Elements().Single(Function(e) e.@Name = "Food.Profile.Fallback").@CharacterValue = "YES"
        data.Root.Element("Server").Elements("ModelRx").Single(Function(e) e.@Name = "Infant Formula 0-3 Months").Element("ModRXPartProfile").@PPro_ID = "f0000000-0000-0000-0000-000000000003"
        Ui.Run(Sub()
                   Using ok As New MessageBoxAnswerer("OK"), host As Shell.ShellForm = Open(data:=data)
                       Click(host, "btnVerifyAll")
                       Dim results As String = Find(Of RichTextBox)(host, "txtResults").Text
                       Assert.StartsWith("Child Extra Milk", results)
                       ' With the fallback on, the formula package passes and only Child Extra
                       ' Milk fails.
                       Assert.DoesNotContain("Infant Formula 0-3", results)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub PackageLinkOpensThatPackage()
        Ui.Run(Sub()
                   Using host As Shell.ShellForm = Open()
                       ' Another package is bound first, so seeing Child Extra Milk after the link
                       ' proves that the link chose it.
                       Pick(host, "cboPackage", "Infant Formula 0-3 Months")
                       Click(host, "btnVerifyAll")
                       ClickLink(host, "Child Extra Milk")
                       Assert.Equal("nodeModelFoodPackage", host.Tree.SelectedNode.Name)
                       Assert.Equal("ModelFoodPackageView", Screen(host))
                       Assert.Equal("Child Extra Milk", Find(Of TextBox)(host, "txtName").Text)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ProfilesAreAddedRemovedAndSaved()
        Ui.Run(Sub()
                   Using host As Shell.ShellForm = Open("nodePackageParticipantProfiles")
                       ' The selector's two list boxes are told apart by their order among its
                       ' controls: first the available profiles, last the assigned ones.
                       Dim profiles As Control = Find(Of Control)(host, "selPackagePartProfiles")
                       Dim available As ListBox = profiles.Controls.OfType(Of ListBox)().First()
                       Dim assigned As ListBox = profiles.Controls.OfType(Of ListBox)().Last()
                       Dim press As Action(Of String) = Sub(text)
                                                            ' Buttons are matched by text without the ampersand
                                                            ' that marks an access key.
                                                            profiles.Controls.OfType(Of Button)().Single(Function(b) b.Text.Replace("&", "") = text).PerformClick()
                                                            Pump()
                                                        End Sub
                       ' A click on an entry selects it alone.
                       Dim choose As Action(Of ListBox, String) = Sub(list, text)
                                                                      ' Clearing first stops a list that allows several
                                                                      ' selections from adding to an earlier choice.
                                                                      list.ClearSelected()
                                                                      list.SetSelected(list.FindStringExact(text), True)
                                                                  End Sub
                       Assert.Equal("Child Extra Milk|Child Standard|Infant Formula 0-3 Months", Items(Find(Of ComboBox)(host, "cboModelFoodPackage")))
                       Assert.Equal("Breastfeeding Woman - BF Full|Child - Age 12-59|Infant - BF None - Age 0-3|Infant - BF None - Age 6-11|Infant - BF Partial - Age 0-3|Postpartum Woman", Items(available))

                       Pick(host, "cboModelFoodPackage", "Child Standard")
                       ' The package's default profile carries the "Auto Switch" mark.
                       Assert.Equal("Child - Age 12-59 - Auto Switch", Items(assigned))
                       choose(available, "Postpartum Woman")
                       press("Add")
                       Assert.Equal("Child - Age 12-59 - Auto Switch|Postpartum Woman", Items(assigned))
                       ' The default profile stays.
                       choose(assigned, "Child - Age 12-59 - Auto Switch")
                       press("Remove")
                       Assert.Equal("Child - Age 12-59 - Auto Switch|Postpartum Woman", Items(assigned))

                       Pick(host, "cboModelFoodPackage", "Child Extra Milk")
                       Assert.Equal("Child - Age 12-59", Items(assigned))
                       choose(assigned, "Child - Age 12-59")
                       press("Remove")
                       ' A profile that is not the default can be removed, leaving the package
                       ' with none.
                       Assert.Equal("", Items(assigned))

                       ' One save stores both packages' profile changes.
                       Assert.Equal("Saving Model Packages...|Ready", Save(host))
                       Assert.Equal({"f0000000-0000-0000-0000-000000000006", "f0000000-0000-0000-0000-000000000005"},
                                    Server(host, ChildStandard).ModRXPartProfileList.Select(Function(p) p.PPro_ID.ToString()))
                       Assert.Empty(Server(host, ChildExtraMilk).ModRXPartProfileList)
                       ' After the reload the selector keeps the package chosen last.
                       Assert.Equal("Child Extra Milk", Find(Of ComboBox)(host, "cboModelFoodPackage").Text)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub LeavingAsksOnlyOutsideTheModule()
        Ui.Run(Sub()
                   Using host As Shell.ShellForm = Open()
                       Type(host, "txtName", "Child Milk")
                       LeaveHeader(host)
                       ' Between the module's own screens the edits are kept without a question.
                       Go(host, "nodePackageParticipantProfiles")
                       Assert.Equal("Child Milk", Find(Of ComboBox)(host, "cboModelFoodPackage").Text)
                       Go(host, "nodeModelFoodPackage")
                       Assert.Equal("Child Milk", Find(Of TextBox)(host, "txtName").Text)

                       Using no As New MessageBoxAnswerer("No")
                           ' The root node lies outside the module, so the close question comes;
                           ' No drops the edits and closes the screen, and reopening shows the
                           ' server's unchanged name.
                           Go(host, "nodeFoodManagement")
                           Assert.Equal({"Save Confirmation"}, no.Answered)
                       End Using
                       Assert.Equal("", Screen(host))
                       Go(host, "nodeModelFoodPackage")
                       Assert.Equal("Child Extra Milk", Find(Of TextBox)(host, "txtName").Text)

                       Type(host, "txtName", "Child Milk")
                       LeaveHeader(host)
                       Using yes As New MessageBoxAnswerer("Yes")
                           ' Yes saves before the screen closes, so the server holds the new name.
                           Go(host, "nodeFoodManagement")
                           Assert.Equal({"Save Confirmation"}, yes.Answered)
                       End Using
                       Assert.Equal("", Screen(host))
                       Assert.Equal("Child Milk", Server(host, ChildExtraMilk).Name)
                   End Using
               End Sub)
    End Sub

#End Region

#Region "Error paths"

    <Fact>
    Public Sub SaveIsBlockedWhileMessagesStandAndARemovedLineTakesItsOwnAlong()
        Ui.Run(Sub()
                   Using ok As New MessageBoxAnswerer("OK"), yes As New MessageBoxAnswerer("Yes"), host As Shell.ShellForm = Open()
                       ' An empty name fails the header check when the focus leaves.
                       Type(host, "txtName", "")
                       LeaveHeader(host)
                       Assert.Equal("Name is required.", Messages(host))
                       ' Checking another line keeps the package's message standing.
                       Dim grid As DataGridView = Find(Of DataGridView)(host, "dgvFoods")
                       grid.CurrentCell = grid.Rows(1).Cells("colFoodItem")
                       Pump()
                       Assert.Equal("Name is required.", Messages(host))
                       ' A blocked save never changes the status line; it shows an Information
                       ' box, leaves the server as it was and keeps the screen editable.
                       Assert.Equal("", Save(host))
                       Assert.Equal({"Information"}, ok.Answered)
                       Assert.Equal("Child Extra Milk", Server(host, ChildExtraMilk).Name)
                       Assert.True(Find(Of Control)(host, "txtName").Enabled)

                       Type(host, "txtName", "Child Milk")
                       LeaveHeader(host)
                       Click(host, "btnAddLine")
                       ' A line saved as soon as it is added is checked first, and blocks the save.
                       Assert.Equal("", Save(host))
                       Assert.StartsWith("Category is required.", Messages(host))
                       ' Removing the unfinished line clears its messages, and the save then goes
                       ' through with the package's two stored lines.
                       Click(host, "btnRemoveLine")
                       Assert.Equal("", Messages(host))
                       Assert.Equal("Saving Model Packages...|Ready", Save(host))
                       Assert.Equal("Child Milk", Server(host, ChildExtraMilk).Name)
                       Assert.Equal(2, Server(host, ChildExtraMilk).ModProdContainerList.Length)
                       ' Each blocked save showed one Information box.
                       Assert.Equal({"Information", "Information"}, ok.Answered)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub CancelKeepsTheScreenAndTheMainWindow()
        Ui.Run(Sub()
                   Using cancel As New MessageBoxAnswerer("Cancel"), host As Shell.ShellForm = Open()
                       Type(host, "txtName", "Child Milk")
                       LeaveHeader(host)
                       ' Cancel makes the host cancel the tree's selection change, so the node and
                       ' the edits stay.
                       Go(host, "nodeFoodManagement")
                       Assert.Equal("nodeModelFoodPackage", host.Tree.SelectedNode.Name)
                       Assert.Equal("Child Milk", Find(Of TextBox)(host, "txtName").Text)
                       ' Closing the main window asks the same question through the CloseYourView
                       ' topic; Cancel there cancels the closing, so the window stays visible.
                       host.Close()
                       Pump()
                       Assert.True(host.Visible)
                       Assert.Equal("Child Milk", Find(Of TextBox)(host, "txtName").Text)
                       Assert.Equal({"Save Confirmation", "Save Confirmation"}, cancel.Answered)
                       ' Neither cancel saved anything.
                       Assert.Equal("Child Extra Milk", Server(host, ChildExtraMilk).Name)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub LinkToAnotherModulesScreenStoresItsIDAndLeavesTheTree()
        Ui.Run(Sub()
                   Using host As Shell.ShellForm = Open()
                       ' Verify runs on the opening package, Child Extra Milk, which fails, so the
                       ' results screen opens with its rule link.
                       Click(host, "btnVerify")
                       ClickLink(host, "Milk - Women and Children")
                       ' The rule link stores its ID in the root work item's State under
                       ' ManufacturerID.
                       Assert.Equal(New Guid("b0000000-0000-0000-0000-000000000001"), host.RootWorkItem.State("ManufacturerID"))
                       ' The tree and results screen stay as they were: the host's tree holds only
                       ' this module's nodes, and OnSelectTreenodeByName leaves a name it cannot
                       ' find alone.
                       Assert.Equal("nodeVerificationResults", host.Tree.SelectedNode.Name)
                       Assert.Equal("VerificationResultsView", Screen(host))
                   End Using
               End Sub)
    End Sub

#End Region

End Class
