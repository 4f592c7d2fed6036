' Checks model food packages (cModelRx) against their product containers and the food rules of the
' participant profiles linked to them, and also fills display fields on package lines, sets
' contract formula flags and tracks pending changes. VerifyAllModelFoodPackages or
' VerifyOneModelFoodPackage clears _validationResults and runs VerifyFoodsInModel once per
' package. VerifyFoodsInModel scans the package lines, builds one ModelVerifyResults for the
' package, and then calls VerifyFoodRules once for each linked profile. VerifyFoodRules adds
' profile errors to that package's entry in _validationResults. FoodRulesDataset must be set
' before any verification or profile lookup, and FallbackAges must be set whenever
' UseProfileFallback is True, because both are dereferenced without a null check.
Imports System.Collections.Generic
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.FoodManagement.ModelFoodPackages.[Interface].HelperClasses
Imports System.ComponentModel
Imports TALMEBEX.Infrastructure.[Interface]
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports TALMEBEX.Infrastructure.[Interface].WICExtensions
Namespace BusinessEntities
''' <summary>
''' Holds the package, container and profile lists together with their deleted counterparts, and
''' runs package verification over them; the results stay in ValidationResults until the next verify
''' call clears them.
''' </summary>
Public Class cModelDatsetEntity

#Region "Class Variables"

	''' <summary>
	''' Holds one ModelVerifyResults per package that produced at least one model or profile error;
	''' VerifyFoodRules finds a package's entry by its ID and appends profile errors to it.
	''' </summary>
	Private _validationResults As New ClientList(Of ModelVerifyResults)
	''' <summary>
	''' Container cache keyed by container ID, built by LoadFoodItemSortedList;
	''' PopulateFoodItemAttributes reloads it only when it is empty, so it keeps the containers
	''' present at load time until it is explicitly reloaded.
	''' </summary>
	Private _foodItemSortedList As New SortedList(Of Guid, cProdContainerModel)

	''' <summary>
	''' Supplies the effective food rules and the participant profile list that both
	''' GetParticipantProfile overloads search.
	''' </summary>
	Private _foodRulesDataset As cFoodRulesDatasetEntity
	''' <summary>
	''' When True, VerifyFoodRules may judge an all-formula infant package against the rules of an
	''' alternate profile that has different ages.
	''' </summary>
	Private _useProfileFallback As Boolean
	''' <summary>
	''' Maps a profile's exact (min, max) age-in-months pair to the age pair of its fallback
	''' profile; a pair with no entry gets no fallback.
	''' </summary>
	Private _fallbackAges As Dictionary(Of (Integer, Integer), (fallbackMin As Integer, fallbackMax As Integer))

#End Region

#Region "Properties"

	Public WriteOnly Property UseProfileFallback() As Boolean
		Set(value As Boolean)
			_useProfileFallback = value
		End Set
	End Property

	''' <summary>
	''' The verify methods clear and refill whichever list this property currently holds, so a list
	''' assigned here is emptied by the next verification.
	''' </summary>
	Public Property ValidationResults() As ClientList(Of ModelVerifyResults)
		Get
			Return _validationResults
		End Get
		Set(ByVal value As ClientList(Of ModelVerifyResults))
			_validationResults = value
		End Set
	End Property

	Public WriteOnly Property FoodRulesDataset As cFoodRulesDatasetEntity
		Set(value As cFoodRulesDatasetEntity)
			_foodRulesDataset = value
		End Set
	End Property

	''' <summary>
	''' The tuple element names differ from the field's, but VB tuple names are not part of the
	''' type, so the assignment compiles and keeps the values as they are.
	''' </summary>
	Public WriteOnly Property FallbackAges() As Dictionary(Of (Integer, Integer), (minAge As Integer, maxAge As Integer))
		Set(value As Dictionary(Of (Integer, Integer), (minAge As Integer, maxAge As Integer)))
			_fallbackAges = value
		End Set
	End Property

#End Region

#Region "Public Methods"

	''' <summary>
	''' Rebuilds the cache from cProdContainerModelList; SortedList.Add throws on a repeated key, so
	''' container IDs must be unique in that list.
	''' </summary>
	Public Sub LoadFoodItemSortedList(ByVal FoodDeliveryType As String)
		_foodItemSortedList.Clear()
		For Each prodContainer In cProdContainerModelList
			_foodItemSortedList.Add(prodContainer.ID, prodContainer)
		Next
	End Sub

	''' <summary>
	''' Copies the name, issuance code, FC_ID and CategoryNr of the matching container onto each
	''' package line; lines whose container is not in the cache keep their current values. Each
	''' package is sorted after its lines are updated, so the sort sees the new names and
	''' categories.
	''' </summary>
	Public Sub PopulateFoodItemAttributes(ByVal FoodDeliveryType As String)
		If _foodItemSortedList.Count <= 0 Then
			LoadFoodItemSortedList(FoodDeliveryType)
		End If
		For Each modelRx In cModelRxList
			For Each mpc In modelRx.cModProdContainerList
				If _foodItemSortedList.ContainsKey(mpc.PCon_ID) Then
					Dim pcm = _foodItemSortedList(mpc.PCon_ID)
					' The EBT path takes EBTFoodItemName and every other delivery type takes FIDc.
					If FoodDeliveryType <> "EBT" Then
						mpc.Name = pcm.FIDc
					ElseIf FoodDeliveryType = "EBT" Then
						mpc.Name = pcm.EBTFoodItemName
					End If
					mpc.DecimalBasedIssuanceCd = pcm.DecimalBasedIssuanceCd
					mpc.FC_ID = pcm.FC_ID
					mpc.CategoryNr = pcm.CategoryNr
				End If
			Next
			modelRx.SortContainerFoodItems()
		Next
	End Sub

	''' <summary>
	''' Returns True once any package or any of its lines is new or changed.
	''' </summary>
	Public Function HasChanges() As Boolean
		Dim ReturnVal As Boolean = False
		For Each Model In cModelRxList
			If Model.isNew OrElse Model.isChanged Then
				ReturnVal = True
				Exit For
			End If
			For Each pc In Model.cModProdContainerList
				If pc.isNew OrElse pc.isChanged Then
					ReturnVal = True
					' This exit only leaves the line loop; the ReturnVal check below is what stops
					' the package loop.
					Exit For
				End If
			Next
			If ReturnVal Then
				Exit For
			End If
		Next
		Return ReturnVal
	End Function

	''' <summary>
	''' Sets ContractFormula as a tri-state. It stays Nothing when no line uses a formula or
	''' medical-food container, becomes True at the first such container, and turns False as soon as
	''' one of them has no rebate rates. Example: line A is formula with 2 rates and line C is
	''' formula with 0 rates, so A sets True and C sets False and stops the scan.
	''' </summary>
	Public Sub DetermineContractFormulaFI(ByRef modelRx As cModelRx)
		modelRx.ContractFormula = Nothing
		Dim foundFormula As Boolean = False
		For Each mpc In modelRx.cModProdContainerList
			Dim containerID = mpc.PCon_ID
			' Linear scan of all containers for the matching ID; it continues past a match unless
			' a False result stops it.
			For Each pc In cProdContainerModelList
				If pc.ID = containerID Then
					' A MedicalFoodIn value of Nothing counts as not medical food.
					If pc.FormulaIn OrElse (pc.MedicalFoodIn.HasValue AndAlso pc.MedicalFoodIn.Value) Then
						If Not foundFormula Then
							foundFormula = True
							modelRx.ContractFormula = True
						End If
						If pc.cFIRebateRateModelList.Count <= 0 Then
							modelRx.ContractFormula = False
							' This exit only leaves the container scan; the check after the inner
							' loop stops the line loop once the result is False.
							Exit For
						End If
					End If
				End If
			Next
			If modelRx.ContractFormula.HasValue AndAlso Not modelRx.ContractFormula.Value Then
				Exit For
			End If
		Next
	End Sub

	''' <summary>
	''' Same tri-state as the FI variant, but a formula container counts as covered only when it has
	''' at least one detail product and every detail product has at least one UPC rebate rate.
	''' </summary>
	Public Sub DetermineContractFormulaEBT(ByRef modelRx As cModelRx)
		modelRx.ContractFormula = Nothing
		Dim foundFormula As Boolean = False
		For Each mpc In modelRx.cModProdContainerList
			Dim containerID = mpc.PCon_ID
			For Each pc In cProdContainerModelList
				If pc.ID = containerID Then
					If pc.FormulaIn OrElse (pc.MedicalFoodIn.HasValue AndAlso pc.MedicalFoodIn.Value) Then
						If Not foundFormula Then
							foundFormula = True
							modelRx.ContractFormula = True
						End If
						If pc.cDetailProductModelList.Count <= 0 Then
							modelRx.ContractFormula = False
							Exit For
						Else
							For Each dpm As cDetailProductModel In pc.cDetailProductModelList
								If dpm.cUPCRebateRateModelList.Count <= 0 Then
									modelRx.ContractFormula = False
									' This leaves the detail-product loop; the two checks that
									' follow carry the False result out of the container loop and
									' the line loop.
									Exit For
								End If
							Next
							If modelRx.ContractFormula.HasValue AndAlso Not modelRx.ContractFormula.Value Then
								Exit For
							End If
						End If
					End If
				End If
			Next
			If modelRx.ContractFormula.HasValue AndAlso Not modelRx.ContractFormula.Value Then
				Exit For
			End If
		Next
	End Sub

	''' <summary>
	''' Recomputes ContractFormula for every package, including packages whose status is D.
	''' </summary>
	Public Sub DetermineAllContractFormulaFI()
		For Each modelRx In cModelRxList
			DetermineContractFormulaFI(modelRx)
		Next
	End Sub

	Public Sub DetermineAllContractFormulaEBT()
		For Each modelRx In cModelRxList
			DetermineContractFormulaEBT(modelRx)
		Next
	End Sub

	''' <summary>
	''' Verifies only the given package. Because the result list is cleared first, it holds only
	''' this package's errors afterwards. Unlike the all-packages variant, this one does not skip
	''' packages with status D, so the status-D checks inside VerifyFoodsInModel can apply here.
	''' Returns True when no errors were recorded.
	''' </summary>
	Public Function VerifyOneModelFoodPackage(ByRef modelRx As cModelRx, ByVal foodDeliveryType As String, ByVal maxFILinesToPrint As Integer, ByVal maxParticipantFIsPerMonth As Integer, ByVal allowFormulaMixedFIs As String, ByVal InfantExtraOuncesFormulaNoBF As Decimal, ByVal InfantExtraOuncesFormulaPartBF As Decimal) As Boolean
		_validationResults.Clear()
		VerifyFoodsInModel(modelRx, foodDeliveryType, maxFILinesToPrint, maxParticipantFIsPerMonth, allowFormulaMixedFIs, InfantExtraOuncesFormulaNoBF, InfantExtraOuncesFormulaPartBF)
		Return _validationResults.Count = 0
	End Function

	''' <summary>
	''' Verifies every package whose Status is not D and returns True only when no package produced
	''' an error; results accumulate across packages in one list.
	''' </summary>
	Public Function VerifyAllModelFoodPackages(ByVal foodDeliveryType As String, ByVal maxFILinesToPrint As Integer, ByVal maxParticipantFIsPerMonth As Integer, ByVal allowFormulaMixedFIs As String, ByVal infantExtraOuncesFormulaNoBF As Decimal, ByVal infantExtraOuncesFormulaPartBF As Decimal) As Boolean
		_validationResults.Clear()
		For Each modelRx In cModelRxList
			If modelRx.Status <> "D" Then
				VerifyFoodsInModel(modelRx, foodDeliveryType, maxFILinesToPrint, maxParticipantFIsPerMonth, allowFormulaMixedFIs, infantExtraOuncesFormulaNoBF, infantExtraOuncesFormulaPartBF)
			End If
		Next
		Return _validationResults.Count = 0
	End Function

#End Region

#Region "Private Methods"

	''' <summary>
	''' Works in three stages. First it scans every line, collecting per-line error items, tracking
	''' the largest quantity in each column, and counting lines per FI slot. Next it turns these
	''' into flags and adds ModelErrors to one result in a fixed order, and the result joins
	''' _validationResults only if it has errors. Last it runs food rule checks for each linked
	''' profile, which can add the result later.
	''' </summary>
	Private Sub VerifyFoodsInModel(ByRef modelRx As cModelRx, ByVal foodDeliveryType As String, ByVal maxFILinesToPrint As Integer, ByVal maxParticipantFIsPerMonth As Integer, ByVal allowFormulaMixedFIs As String, ByVal infantExtraOuncesFormulaNoBF As Decimal, ByVal infantExtraOuncesFormulaPartBF As Decimal)
		' Keyed by the line's own ID and holding its container; VerifyFoodRules skips any line
		' missing from it. Hashtable.Add throws on a repeated key, so line IDs must be unique
		' within a package.
		Dim processedContainers As New Hashtable
		' Each list collects (container ID, FIDc) items for offending lines, and each non-empty
		' list becomes one ModelError that carries those items.
		Dim repeatedErrors As New ClientList(Of ModelErrorItem)
		Dim emptyErrors As New ClientList(Of ModelErrorItem)
		Dim qtyOverallSurpassErrors As New ClientList(Of ModelErrorItem)
		Dim qtyCheckSurpassErrors As New ClientList(Of ModelErrorItem)
		Dim formulaSurpassErrors As New ClientList(Of ModelErrorItem)
		Dim deletedErrors As New ClientList(Of ModelErrorItem)
		' Collects every auto-split line; its count is used only in the delivery type slot check
		' after the scan.
		Dim autoSplitErrors As New ClientList(Of ModelErrorItem)
		' Names of auto-split non-cash lines that count with the regular checks (fullFormulas) or
		' with the separate formula checks (partialFormulas).
		Dim fullFormulas As New ArrayList
		Dim partialFormulas As New ArrayList
		Dim missingContainerError As Boolean = False
		Dim emptyPackageError As Boolean = False
		Dim deliveryTypeCheckEBTError As Boolean = False
		Dim deliveryTypeCheckFIError As Boolean = False
		Dim modelRxAutoSplitError As Boolean = False
		Dim modelRxAutoSplitFullShort As Boolean = False
		Dim modelRxAutoSplitFormulaFullShort As Boolean = False
		Dim modelRxMultipleFullChecks As Boolean = False
		Dim modelRxMultipleFormulaFullChecks As Boolean = False
		Dim modelRxAutoSplitPartial2Short As Boolean = False
		Dim modelRxAutoSplitFormulaPartial2Short As Boolean = False
		Dim modelRxMultiplePartial2Checks As Boolean = False
		Dim modelRxMultipleFormulaPartial2Checks As Boolean = False
		Dim modelRxAutoSplitPartial1Short As Boolean = False
		Dim modelRxAutoSplitFormulaPartial1Short As Boolean = False
		Dim modelRxMultiplePartial1Checks As Boolean = False
		Dim modelRxMultipleFormulaPartial1Checks As Boolean = False
		Dim modelUsingCombineAndAverage As Boolean = False
		' Largest quantity seen per column: the plain counters take lines with calculateChecks
		' set, and the Formula counters take formulaEligible lines.
		Dim modelRxFullItemQtCount As Short = 0
		Dim modelRxPartial2ItemQtCount As Short = 0
		Dim modelRxPartial1ItemQtCount As Short = 0
		Dim modelRxFullFormulaItemQtCount As Short = 0
		Dim modelRxPartial2FormulaItemQtCount As Short = 0
		Dim modelRxPartial1FormulaItemQtCount As Short = 0
		Dim modelRxCashValueItemCount As Short = 0
		Dim modelRxFormulaMixedCount As Short = 0
		' Sum of full and full-formula check counts, with Nothing counted as 0; for example, 2 and
		' 1 give 3.
		Dim totalAssignedFISlots As Integer = 0

		If modelRx.FullChecksNr IsNot Nothing Then
			totalAssignedFISlots += modelRx.FullChecksNr
		End If
		If modelRx.FullFormulaChecksNr IsNot Nothing Then
			totalAssignedFISlots += modelRx.FullFormulaChecksNr
		End If

		' Highest FI slot number that lines may start on. With proration it is the smallest of the
		' Partial1, Partial2 and Full counts, with Partial1 as the seed, so a Nothing Partial1
		' leaves it at 0. Example: Partial1 3, Partial2 2, Full 4 gives 2. Without proration it is
		' FullChecksNr, or 0.
		Dim maxFIAssigned As Byte = 0
		Dim maxFIChecked As Byte = 0
		If IsEqual(modelRx.AllowProration, "YES") Then
			If modelRx.Partial1ChecksNr IsNot Nothing Then
				maxFIAssigned = modelRx.Partial1ChecksNr
			End If
			If modelRx.Partial2ChecksNr IsNot Nothing AndAlso modelRx.Partial2ChecksNr < maxFIAssigned Then
				maxFIAssigned = modelRx.Partial2ChecksNr
			End If
			If modelRx.FullChecksNr IsNot Nothing AndAlso modelRx.FullChecksNr < maxFIAssigned Then
				maxFIAssigned = modelRx.FullChecksNr
			End If
		Else
			If modelRx.FullChecksNr IsNot Nothing Then
				maxFIAssigned = modelRx.FullChecksNr
			End If
		End If
		' VB array bounds are inclusive, so each array has maxFIAssigned + 1 entries indexed by
		' slot number; the final report loop reads slots 1 and up.
		Dim fullChecks(maxFIAssigned) As Byte
		Dim partial2Checks(maxFIAssigned) As Byte
		Dim partial1Checks(maxFIAssigned) As Byte
		Dim formulaCheckQty As New ArrayList

		' Stays True only when the package has lines and every line has a non-empty ID and
		' resolves to a container that is medical food, exempt infant formula, or formula. Exempt
		' infant formula counts here but not for itemFormula below. The result is passed to
		' VerifyFoodRules as modelAllFormula.
		Dim isAllFormula As Boolean = True

		If modelRx.cModProdContainerList.Count > 0 Then

			For Each mpc In modelRx.cModProdContainerList
				If Not mpc.ID.Equals(System.Guid.Empty) Then
					Dim c = GetContainer(mpc.PCon_ID)
					If c IsNot Nothing Then
						If (c.MedicalFoodIn.HasValue AndAlso c.MedicalFoodIn.Value) OrElse (c.ExemptInfantFormulaIn.HasValue AndAlso c.ExemptInfantFormulaIn.Value) OrElse c.FormulaIn Then
							'do nothing
						Else
							isAllFormula = False
							Exit For
						End If
					Else
						isAllFormula = False
					End If
				Else
					isAllFormula = False
				End If
			Next
		Else
			isAllFormula = False
		End If

		If modelRx.cModProdContainerList.Count > 0 Then
			For Each modProdContainer In modelRx.cModProdContainerList
				' A line with an empty ID sets missingContainerError; a line whose container
				' cannot be found is skipped with no error.
				If Not modProdContainer.ID.Equals(System.Guid.Empty) Then
					Dim containerModel As cProdContainerModel = GetContainer(modProdContainer.PCon_ID)
					If containerModel IsNot Nothing Then
						processedContainers.Add(modProdContainer.ID, containerModel)
						'a orig container is the one that the preferred container the participant
						'is actually getting
						Dim oContainerModel As cProdContainerModel = Nothing
						' The original container is used only in the deleted-status check below.
						If containerModel.OPCon_ID.HasValue AndAlso Not containerModel.OPCon_ID.Equals(System.Guid.Empty) Then
							oContainerModel = GetContainer(containerModel.OPCon_ID)
						End If
						' A repeated line is reported and then skipped by every other check. Both
						' lines of a duplicate pair are flagged, because each finds the other. The
						' call can also switch on modelUsingCombineAndAverage.
						If RepeatedFood(containerModel, modProdContainer, modelRx.cModProdContainerList, modelUsingCombineAndAverage) Then
							repeatedErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
						Else
							formulaCheckQty.Add(containerModel.ID)
							Dim itemFormula As Boolean = False
							If containerModel.FormulaIn OrElse (containerModel.MedicalFoodIn.HasValue AndAlso containerModel.MedicalFoodIn.Value) Then
								itemFormula = True
								' Counts formula or medical-food lines when formula may not share
								' FIs with other foods.
								If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
									modelRxFormulaMixedCount += 1
								End If
							End If
							Dim itemCashValue As Boolean = False
							If containerModel.CashValueVoucherIn.HasValue AndAlso containerModel.CashValueVoucherIn.Value Then
								itemCashValue = True
								modelRxCashValueItemCount += 1
							End If
							' calculateChecks is False for formula lines when mixing is not
							' allowed, and for non-formula cash value lines. formulaEligible
							' marks the formula lines kept apart that are not cash value; only
							' they raise the formula maxima.
							Dim calculateChecks As Boolean = True
							Dim formulaEligible As Boolean = False
							If itemFormula Then
								If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
									calculateChecks = False
									If Not itemCashValue Then
										formulaEligible = True
									End If
								End If
							Else
								If itemCashValue Then
									calculateChecks = False
								End If
							End If
							'auto split across FI functionality changes
							If containerModel.AutoSplitAcrossFIIn Then
								autoSplitErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
							End If

							' Slot bookkeeping runs only for non-EBT delivery and only for lines
							' with a start FI number.
							If foodDeliveryType <> "EBT" Then
								If modProdContainer.StartFINr IsNot Nothing Then
									' A start slot beyond maxFIAssigned has no check to print on.
									If modProdContainer.StartFINr > maxFIAssigned Then
										emptyErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
									End If
									' Records the highest start slot even when it is out of range;
									' the report loop flags empty slots up to this number.
									If modProdContainer.StartFINr > maxFIChecked Then
										maxFIChecked = modProdContainer.StartFINr
									End If
									' Cash value lines and separated formula lines are kept out of
									' the slot counts.
									If calculateChecks AndAlso modProdContainer.StartFINr <= maxFIAssigned Then
										Dim startFIIndex As Byte = modProdContainer.StartFINr
										If modProdContainer.FullItemQt > 0 Then
											fullChecks(startFIIndex) += 1
										End If
										If IsEqual(modelRx.AllowProration, "YES") Then
											If modProdContainer.Partial2ItemQt > 0 Then
												partial2Checks(startFIIndex) += 1
											End If
											If modProdContainer.Partial1ItemQt > 0 Then
												partial1Checks(startFIIndex) += 1
											End If
										End If
										' An auto-split line also occupies each later slot whose
										' number does not exceed the column quantity. Example:
										' start 1, maxFIAssigned 3 and FullItemQt 2 count slots 1
										' and 2 but not 3. The comparison uses the absolute slot
										' number, not the distance from the start slot.
										If containerModel.AutoSplitAcrossFIIn Then
											' When the start slot already equals maxFIAssigned the
											' range is empty and the loop does not run.
											For fiIndex = CByte(startFIIndex + 1) To maxFIAssigned
												If modProdContainer.FullItemQt >= fiIndex Then
													fullChecks(fiIndex) += 1
												End If
												If IsEqual(modelRx.AllowProration, "YES") Then
													If modProdContainer.Partial2ItemQt >= fiIndex Then
														partial2Checks(fiIndex) += 1
													End If
													If modProdContainer.Partial1ItemQt >= fiIndex Then
														partial1Checks(fiIndex) += 1
													End If
												End If
											Next
										End If

									End If
								End If


							End If
							If IsEqual(modelRx.AllowProration, "YES") Then
								' A line with no positive quantity in any column is reported as
								' having no quantity.
								If modProdContainer.FullItemQt <= 0 AndAlso modProdContainer.Partial2ItemQt <= 0 AndAlso modProdContainer.Partial1ItemQt <= 0 Then
									qtyOverallSurpassErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
								Else
									' Each positive column must reach MinimumIssuanceNr; zero
									' columns are ignored. Example: minimum 2 with Full 1 is
									' reported.
									If (modProdContainer.FullItemQt > 0 AndAlso containerModel.MinimumIssuanceNr > modProdContainer.FullItemQt) OrElse (modProdContainer.Partial2ItemQt > 0 AndAlso containerModel.MinimumIssuanceNr > modProdContainer.Partial2ItemQt) OrElse (modProdContainer.Partial1ItemQt > 0 AndAlso containerModel.MinimumIssuanceNr > modProdContainer.Partial1ItemQt) Then
										qtyCheckSurpassErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
									End If
									' With a multiplier above 1, every column must be a multiple
									' of it; a zero column passes because 0 Mod n is 0. Example:
									' multiplier 3, Full 6 and Partial2 4 is reported.
									If containerModel.MultiplierIssuanceNr IsNot Nothing _
										AndAlso containerModel.MultiplierIssuanceNr > 1 Then
										If Not ((modProdContainer.FullItemQt Mod containerModel.MultiplierIssuanceNr = 0) _
											AndAlso (modProdContainer.Partial2ItemQt Mod containerModel.MultiplierIssuanceNr = 0) _
											AndAlso (modProdContainer.Partial1ItemQt Mod containerModel.MultiplierIssuanceNr = 0)) Then
											formulaSurpassErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
										End If
									End If

									' A check-counting line that exceeds the plain maximum updates
									' it. Otherwise the formula maximum is updated, but only for
									' formulaEligible lines, which by construction never count
									' checks. Example: a separated formula line with Full 4 sets
									' the formula maximum to 4, while a regular line with Full 3
									' sets the plain maximum to 3. Convert.ToInt16 throws above
									' 32767.
									If modProdContainer.FullItemQt > modelRxFullItemQtCount AndAlso calculateChecks Then
										modelRxFullItemQtCount = Convert.ToInt16(modProdContainer.FullItemQt)
									ElseIf modProdContainer.FullItemQt > modelRxFullFormulaItemQtCount Then
										If formulaEligible Then
											modelRxFullFormulaItemQtCount = Convert.ToInt16(modProdContainer.FullItemQt)
										End If
									End If
									If modProdContainer.Partial2ItemQt > modelRxPartial2ItemQtCount AndAlso calculateChecks Then
										modelRxPartial2ItemQtCount = Convert.ToInt16(modProdContainer.Partial2ItemQt)
									ElseIf modProdContainer.Partial2ItemQt > modelRxPartial2FormulaItemQtCount Then
										If formulaEligible Then
											modelRxPartial2FormulaItemQtCount = Convert.ToInt16(modProdContainer.Partial2ItemQt)
										End If
									End If
									If modProdContainer.Partial1ItemQt > modelRxPartial1ItemQtCount AndAlso calculateChecks Then
										modelRxPartial1ItemQtCount = Convert.ToInt16(modProdContainer.Partial1ItemQt)
									ElseIf modProdContainer.Partial1ItemQt > modelRxPartial1FormulaItemQtCount Then
										If formulaEligible Then
											modelRxPartial1FormulaItemQtCount = Convert.ToInt16(modProdContainer.Partial1ItemQt)
										End If
									End If
								End If
							Else
								' Without proration only the full column is validated and tracked.
								If modProdContainer.FullItemQt <= 0 Then
									qtyOverallSurpassErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
								Else
									If modProdContainer.FullItemQt > 0 AndAlso containerModel.MinimumIssuanceNr > modProdContainer.FullItemQt Then
										qtyCheckSurpassErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
									End If
									If containerModel.MultiplierIssuanceNr IsNot Nothing _
										AndAlso containerModel.MultiplierIssuanceNr > 1 Then
										If Not (modProdContainer.FullItemQt Mod containerModel.MultiplierIssuanceNr = 0) Then
											formulaSurpassErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
										End If
									End If
									If modProdContainer.FullItemQt > modelRxFullItemQtCount AndAlso calculateChecks Then
										modelRxFullItemQtCount = Convert.ToInt16(modProdContainer.FullItemQt)
									ElseIf modProdContainer.FullItemQt > modelRxFullFormulaItemQtCount Then
										If formulaEligible Then
											modelRxFullFormulaItemQtCount = Convert.ToInt16(modProdContainer.FullItemQt)
										End If
									End If
								End If
							End If
							' With an effective date set, deletion is judged by each container's
							' status on that date; otherwise by its current Status. The original
							' container is checked only when the preferred one is not deleted, and
							' its item pairs the original's ID with the preferred container's
							' FIDc.
							If modelRx.EffectiveDtDate.Date <> DateTime.MinValue Then
								If containerModel IsNot Nothing _
									AndAlso IsEqual(containerModel.StatusUponEffectiveDate(modelRx.EffectiveDtDate.Date), "D") Then
									deletedErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
								ElseIf oContainerModel IsNot Nothing _
									AndAlso IsEqual(oContainerModel.StatusUponEffectiveDate(modelRx.EffectiveDtDate.Date), "D") Then
									deletedErrors.Add(New ModelErrorItem(oContainerModel.ID, containerModel.FIDc))
								End If
							ElseIf modelRx.EffectiveDtDate.Date = DateTime.MinValue Then
								If IsEqual(containerModel.Status, "D") Then
									deletedErrors.Add(New ModelErrorItem(containerModel.ID, containerModel.FIDc))
								ElseIf oContainerModel IsNot Nothing _
									AndAlso IsEqual(oContainerModel.Status, "D") Then
									deletedErrors.Add(New ModelErrorItem(oContainerModel.ID, containerModel.FIDc))
								End If
							End If
							' Any auto-split line that is not cash value turns on the auto-split
							' rules below. It goes to the formula list only when it is formula and
							' mixing is not allowed.
							If containerModel.AutoSplitAcrossFIIn AndAlso (Not itemCashValue) Then
								'this indicates that there is at least one auto split food item
								modelRxAutoSplitError = True
								If Not itemFormula OrElse allowFormulaMixedFIs.Trim().ToLower() = "yes" Then
									fullFormulas.Add(containerModel.FIDc)
								Else
									partialFormulas.Add(containerModel.FIDc)
								End If
							End If
						End If
					End If
				Else
					missingContainerError = True
				End If
			Next
			' Check counts with Nothing read as 0; the partial counts stay 0 without proration.
			Dim modelFullChecks As Byte = 0
			Dim modelPartial2Checks As Byte = 0
			Dim modelPartial1Checks As Byte = 0
			Dim modelFullFormulaChecks As Byte = 0
			Dim modelPartial2FormulaChecks As Byte = 0
			Dim modelPartial1FormulaChecks As Byte = 0
			If modelRx.FullChecksNr IsNot Nothing Then
				modelFullChecks = modelRx.FullChecksNr
			End If
			If IsEqual(modelRx.AllowProration, "YES") Then
				If modelRx.Partial2ChecksNr IsNot Nothing Then
					modelPartial2Checks = modelRx.Partial2ChecksNr
				End If
				If modelRx.Partial1ChecksNr IsNot Nothing Then
					modelPartial1Checks = modelRx.Partial1ChecksNr
				End If
			End If
			If modelRx.FullFormulaChecksNr IsNot Nothing Then
				modelFullFormulaChecks = modelRx.FullFormulaChecksNr
			End If
			If IsEqual(modelRx.AllowProration, "YES") Then
				If modelRx.Partial2FormulaChecksNr IsNot Nothing Then
					modelPartial2FormulaChecks = modelRx.Partial2FormulaChecksNr
				End If
				If modelRx.Partial1FormulaChecksNr IsNot Nothing Then
					modelPartial1FormulaChecks = modelRx.Partial1FormulaChecksNr
				End If
			End If
			' When auto-split lines exist, each column's largest quantity must cover its assigned
			' checks. Example: FullChecksNr 3 with a largest full quantity of 2 is short. Without
			' auto-split lines, more than one check of a kind is flagged instead.
			If fullFormulas.Count > 0 Then
				If modelRxFullItemQtCount < modelFullChecks Then
					modelRxAutoSplitFullShort = True
				End If
				If IsEqual(modelRx.AllowProration, "YES") Then
					If modelRxPartial2ItemQtCount < modelPartial2Checks Then
						modelRxAutoSplitPartial2Short = True
					End If
					If modelRxPartial1ItemQtCount < modelPartial1Checks Then
						modelRxAutoSplitPartial1Short = True
					End If

				End If
			Else
				If modelFullChecks > 1 Then
					modelRxMultipleFullChecks = True
				End If
				If IsEqual(modelRx.AllowProration, "YES") Then
					If modelPartial2Checks > 1 Then
						modelRxMultiplePartial2Checks = True
					End If
					If modelPartial1Checks > 1 Then
						modelRxMultiplePartial1Checks = True
					End If
				End If
			End If
			' Same test for the separate formula checks, driven by the auto-split formula lines.
			If partialFormulas.Count > 0 Then
				If modelRxFullFormulaItemQtCount < modelFullFormulaChecks Then
					modelRxAutoSplitFormulaFullShort = True
				End If
				If IsEqual(modelRx.AllowProration, "YES") Then
					If modelRxPartial2FormulaItemQtCount < modelPartial2FormulaChecks Then
						modelRxAutoSplitFormulaPartial2Short = True
					End If
					If modelRxPartial1FormulaItemQtCount < modelPartial1FormulaChecks Then
						modelRxAutoSplitFormulaPartial1Short = True
					End If
				End If
			Else
				If modelFullFormulaChecks > 1 Then
					modelRxMultipleFormulaFullChecks = True
				End If
				If IsEqual(modelRx.AllowProration, "YES") Then
					If modelPartial2FormulaChecks > 1 Then
						modelRxMultipleFormulaPartial2Checks = True
					End If
					If modelPartial1FormulaChecks > 1 Then
						modelRxMultipleFormulaPartial1Checks = True
					End If
				End If
			End If

			' For non-EBT delivery, a package with no auto-split lines may not span more than one
			' slot, and a package with auto-split lines must have at least one slot. Example:
			' FullChecksNr 2, FullFormulaChecksNr 0 and no auto-split lines sets the first flag.
			If foodDeliveryType <> "EBT" Then
				If autoSplitErrors.Count = 0 Then
					If totalAssignedFISlots > 1 Then
						deliveryTypeCheckEBTError = True
					End If
				Else
					If totalAssignedFISlots <= 0 Then
						deliveryTypeCheckFIError = True
					End If
				End If
			End If
		Else
			emptyPackageError = True
		End If
		' Errors are added below in a fixed order; ModelError takes either a numeric code or
		' literal text.
		Dim result = New ModelVerifyResults(modelRx.ID, modelRx.Name)
		If emptyPackageError Then
			Dim e = New ModelError(30011)
			result.ModelErrors.Add(e)
		End If
		If missingContainerError Then
			Dim e = New ModelError("SYSTEM PROBLEM: No Product Container for ModelProductContainer.")
			result.ModelErrors.Add(e)
		End If
		' A package marked D is still reported if profiles are linked to it or it is used for
		' package switching.
		If modelRx.Status = "D" Then
			If modelRx.cModRXPartProfileList.Count > 0 Then
				Dim e = New ModelError(31013)
				result.ModelErrors.Add(e)
			End If
			If modelRx.UsedForPackageSwitching Then
				Dim e = New ModelError(31014)
				result.ModelErrors.Add(e)
			End If
		End If
		If deliveryTypeCheckFIError Then
			Dim e = New ModelError(31018)
			result.ModelErrors.Add(e)
		End If
		If deliveryTypeCheckEBTError Then
			Dim e = New ModelError(31019)
			result.ModelErrors.Add(e)
		End If
		' The label names the column, with a Non-Formula prefix when formula lines are checked
		' separately.
		If modelRxAutoSplitFullShort Then
			Dim e = New ModelError(31020)
			Dim paramStr As String = "Full Package"
			If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
				paramStr = "Non-Formula " + paramStr
			End If
			e.AddParameter(paramStr)
			result.ModelErrors.Add(e)
		End If
		If IsEqual(modelRx.AllowProration, "YES") Then
			If modelRxAutoSplitPartial2Short Then
				Dim e = New ModelError(31020)
				Dim paramStr As String = "2/3 Package"
				If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
					paramStr = "Non-Formula " + paramStr
				End If
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
			If modelRxAutoSplitPartial1Short Then
				Dim e = New ModelError(31020)
				Dim paramStr As String = "1/3 Package"
				If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
					paramStr = "Non-Formula " + paramStr
				End If
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
		End If
		If modelRxMultipleFullChecks Then
			Dim e = New ModelError(31021)
			Dim paramStr As String = "Full Package"
			If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
				paramStr = "Non-Formula " + paramStr
			End If
			e.AddParameter(paramStr)
			result.ModelErrors.Add(e)
		End If
		If IsEqual(modelRx.AllowProration, "YES") Then
			If modelRxMultiplePartial2Checks Then
				Dim e = New ModelError(31021)
				Dim paramStr As String = "2/3 Package"
				If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
					paramStr = "Non-Formula " + paramStr
				End If
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
			If modelRxMultiplePartial1Checks Then
				Dim e = New ModelError(31021)
				Dim paramStr As String = "1/3 Package"
				If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
					paramStr = "Non-Formula " + paramStr
				End If
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
		End If
		If modelRxAutoSplitFormulaFullShort Then
			Dim e = New ModelError(31020)
			Dim paramStr As String = "Formula Full Package"
			e.AddParameter(paramStr)
			result.ModelErrors.Add(e)
		End If
		If IsEqual(modelRx.AllowProration, "YES") Then
			If modelRxAutoSplitFormulaPartial2Short Then
				Dim e = New ModelError(31020)
				Dim paramStr As String = "Formula 2/3 Package"
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
			If modelRxAutoSplitFormulaPartial1Short Then
				Dim e = New ModelError(31020)
				Dim paramStr As String = "Formula 1/3 Package"
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
		End If
		If modelRxMultipleFormulaFullChecks Then
			Dim e = New ModelError(31021)
			Dim paramStr As String = "Formula Full Package"
			e.AddParameter(paramStr)
			result.ModelErrors.Add(e)
		End If
		If IsEqual(modelRx.AllowProration, "YES") Then
			If modelRxMultipleFormulaPartial2Checks Then
				Dim e = New ModelError(31021)
				Dim paramStr As String = "Formula 2/3 Package"
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
			If modelRxMultipleFormulaPartial1Checks Then
				Dim e = New ModelError(31021)
				Dim paramStr As String = "Formula 1/3 Package"
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
		End If
		' Each per-line error list is attached as the items of one error.
		If repeatedErrors.Count > 0 Then
			Dim e = New ModelError(31005)
			e.ModelErrorItems = repeatedErrors
			result.ModelErrors.Add(e)
		End If
		If emptyErrors.Count > 0 Then
			Dim e = New ModelError(31040)
			e.ModelErrorItems = emptyErrors
			result.ModelErrors.Add(e)
		End If
		If qtyOverallSurpassErrors.Count > 0 Then
			Dim e = New ModelError(31004)
			e.ModelErrorItems = qtyOverallSurpassErrors
			result.ModelErrors.Add(e)
		End If
		If qtyCheckSurpassErrors.Count > 0 Then
			Dim e = New ModelError(31036)
			e.ModelErrorItems = qtyCheckSurpassErrors
			result.ModelErrors.Add(e)
		End If
		If formulaSurpassErrors.Count > 0 Then
			Dim e = New ModelError(31038)
			e.ModelErrorItems = formulaSurpassErrors
			result.ModelErrors.Add(e)
		End If
		If deletedErrors.Count > 0 Then
			Dim e = New ModelError(31006)
			e.ModelErrorItems = deletedErrors
			result.ModelErrors.Add(e)
		End If
		' The check counts are nullable; VB compares a value with Nothing as Nothing, which If
		' treats as False, so a missing count raises nothing here.
		If foodDeliveryType <> "EBT" Then
			If modelRxFullItemQtCount < modelRx.FullChecksNr Then
				Dim e = New ModelError(31007)
				Dim paramStr As String = "Full Package"
				If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
					paramStr = "Non-Formula " + paramStr
				End If
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
			If modelRxFullFormulaItemQtCount < modelRx.FullFormulaChecksNr Then
				Dim e = New ModelError(31007)
				Dim paramStr As String = "Formula Full Package"
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
		End If
		If foodDeliveryType <> "EBT" AndAlso IsEqual(modelRx.AllowProration, "YES") Then
			If modelRxPartial2ItemQtCount < modelRx.Partial2ChecksNr Then
				Dim e = New ModelError(31008)
				Dim paramStr As String = "2/3 Package"
				If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
					paramStr = "Non-Formula " + paramStr
				End If
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
			If modelRxPartial2FormulaItemQtCount < modelRx.Partial2FormulaChecksNr Then
				Dim e = New ModelError(31008)
				Dim paramStr As String = "Formula 2/3 Package"
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
		End If
		If foodDeliveryType <> "EBT" AndAlso IsEqual(modelRx.AllowProration, "YES") Then
			If modelRxPartial1ItemQtCount < modelRx.Partial1ChecksNr Then
				Dim e = New ModelError(31009)
				Dim paramStr As String = "1/3 Package"
				If allowFormulaMixedFIs.Trim().ToLower() <> "yes" Then
					paramStr = "Non-Formula " + paramStr
				End If
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
			If modelRxPartial1FormulaItemQtCount < modelRx.Partial1FormulaChecksNr Then
				Dim e = New ModelError(31009)
				Dim paramStr As String = "Formula 1/3 Package"
				e.AddParameter(paramStr)
				result.ModelErrors.Add(e)
			End If
		End If
		' Spanning more than one slot needs at least one auto-split non-cash line; unlike the slot
		' checks above, this applies to EBT delivery too.
		If totalAssignedFISlots > 1 AndAlso Not modelRxAutoSplitError Then
			Dim e = New ModelError(31010)
			result.ModelErrors.Add(e)
		End If
		If foodDeliveryType <> "EBT" Then
			' For each slot, more lines than maxFILinesToPrint reports the count, the slot and the
			' column, while a slot with no lines is reported only up to maxFIChecked. Example:
			' maxFIAssigned 3, maxFIChecked 2, lines in slot 1 only: slot 2 is reported and slot 3
			' is not. When maxFIAssigned is 0 the loop does not run.
			For fiNumber = 1 To maxFIAssigned
				If fullChecks(fiNumber) > maxFILinesToPrint Then
					Dim e = New ModelError(31041)
					e.AddParameter(fullChecks(fiNumber).ToString())
					e.AddParameter(fiNumber.ToString())
					e.AddParameter("full")
					result.ModelErrors.Add(e)
				ElseIf fullChecks(fiNumber) <= 0 AndAlso fiNumber <= maxFIChecked Then
					Dim e = New ModelError(31042)
					e.AddParameter(fiNumber.ToString())
					e.AddParameter("full")
					result.ModelErrors.Add(e)
				End If
				If IsEqual(modelRx.AllowProration, "YES") Then
					If partial2Checks(fiNumber) > maxFILinesToPrint Then
						Dim e = New ModelError(31041)
						e.AddParameter(partial2Checks(fiNumber).ToString())
						e.AddParameter(fiNumber.ToString())
						e.AddParameter("2/3")
						result.ModelErrors.Add(e)
					ElseIf partial2Checks(fiNumber) <= 0 AndAlso fiNumber <= maxFIChecked Then
						Dim e = New ModelError(31042)
						e.AddParameter(fiNumber.ToString())
						e.AddParameter("2/3")
						result.ModelErrors.Add(e)
					End If
					If partial1Checks(fiNumber) > maxFILinesToPrint Then
						Dim e = New ModelError(31041)
						e.AddParameter(partial1Checks(fiNumber).ToString())
						e.AddParameter(fiNumber.ToString())
						e.AddParameter("1/3")
						result.ModelErrors.Add(e)
					ElseIf partial1Checks(fiNumber) <= 0 AndAlso fiNumber <= maxFIChecked Then
						Dim e = New ModelError(31042)
						e.AddParameter(fiNumber.ToString())
						e.AddParameter("1/3")
						result.ModelErrors.Add(e)
					End If
				End If
			Next
		End If

		If totalAssignedFISlots > maxParticipantFIsPerMonth Then
			Dim e = New ModelError(31012)
			result.ModelErrors.Add(e)
		End If
		If modelRx.cModRXPartProfileList.Count <= 0 Then
			Dim e = New ModelError(32011)
			result.ModelErrors.Add(e)
		End If
		' A result with no model errors is not added here; VerifyFoodRules adds a separate entry
		' if profile errors appear.
		If result.ModelErrors.Count > 0 Then
			_validationResults.Add(result)
		End If

		' Linked profiles that are not in the food rules dataset are skipped silently.
		For Each rxPartProfile In modelRx.cModRXPartProfileList
			Dim profile = GetParticipantProfile(rxPartProfile.PPro_ID)
			If profile IsNot Nothing Then
				VerifyFoodRules(result, foodDeliveryType, modelRx, profile, processedContainers, modelUsingCombineAndAverage, infantExtraOuncesFormulaNoBF, infantExtraOuncesFormulaPartBF, isAllFormula)
			End If
		Next

	End Sub

	''' <summary>
	''' A line counts as repeated when another line (by Equals) uses the same container, unless the
	''' container allows combining and averaging and the two lines have different odd/even codes,
	''' neither being ALL. Example: ODD and EVEN lines pass and set usingCombineandAverage, while
	''' ODD and ODD, or ALL and EVEN, are repeated. The flag is only ever set to True, never
	''' cleared.
	''' </summary>
	Private Function RepeatedFood(ByVal theContainer As cProdContainerModel, ByVal theFood As cModProdContainer, ByVal theFoods As ClientList(Of cModProdContainer), ByRef usingCombineandAverage As Boolean) As Boolean
		Dim IsRepeated As Boolean = False
		Dim ComboAverage = theContainer.CombineAverageIn
		Dim OddEvenPairAllowed As Boolean = False
		For Each otherFood In theFoods
			If Not otherFood.Equals(theFood) AndAlso theFood.PCon_ID = otherFood.PCon_ID Then
				' Select Case True takes the first case that holds, so the combine-average switch
				' is tested before any odd/even code.
				Select Case True
					Case Not ComboAverage
						IsRepeated = True
					Case theFood.OddEvenCd.Trim().ToUpper() = "ALL"
						IsRepeated = True
					Case otherFood.OddEvenCd.Trim().ToUpper() = "ALL"
						'repeated global odd/even flagged as all
						IsRepeated = True
					Case theFood.OddEvenCd.Trim().ToUpper() = otherFood.OddEvenCd.Trim().ToUpper()
						IsRepeated = True
					Case Else
						OddEvenPairAllowed = True
				End Select
			End If
		Next
		' A line with both an allowed pair and a repeat is reported and does not turn on
		' combine-average.
		If Not IsRepeated AndAlso OddEvenPairAllowed Then
			usingCombineandAverage = True
		End If
		Return IsRepeated
	End Function

	''' <summary>
	''' Checks one linked profile. It selects the food rules effective on the package date, may swap
	''' in a fallback profile, and gathers that profile's rule assignments. It then totals each
	''' line's nutritional equivalent per assignment, split into odd and even month totals per
	''' column, and compares the totals against the rule limits. Any errors are attached to the
	''' package's entry in _validationResults under the profile's name.
	''' </summary>
	Private Sub VerifyFoodRules(ByRef model As ModelVerifyResults, ByVal foodDeliveryType As String, ByRef modelRx As cModelRx, ByRef profile As cParticipantProfile, ByRef allProdContainers As Hashtable, ByVal modelUsingCombineAndAverage As Boolean, ByVal infantExtraOuncesFormulaNoBF As Decimal, ByVal infantExtraOuncesFormulaPartBF As Decimal, ByVal modelAllFormula As Boolean)
		Dim profileErrorItems As New ClientList(Of ProfileErrorItem)
		Dim profileError As ProfileErrorItem
		Dim foodRulesCache As New Hashtable
		Dim foodRulePartProfiles As New ClientList(Of cFoodRulePartProfile)
		' The package uses odd/even pairing but this profile does not allow combining and
		' averaging.
		If modelUsingCombineAndAverage AndAlso Not profile.CombineAverageIn Then
			profileError = New ProfileErrorItem(31034)
			profileErrorItems.Add(profileError)
		End If

		Dim date_ = modelRx.EffectiveDtDate

		' A rule applies when the package date lies within its effective and end dates, both
		' inclusive and compared by date only.
		Dim effectiveRules = _foodRulesDataset.cFoodRuleList.FindAll(Function(c As cFoodRule) (c.EffectiveDtDate.Date <= date_.Date AndAlso c.EndDtDate.Date >= date_.Date))
		Dim usingFallbackProfile As Boolean = False
		Dim fallbackProfile As cParticipantProfile = Nothing
		' A fallback is tried only for all-formula packages on infant profiles with PART or NONE
		' breastfeeding. The infant profile must then have both ages set, since .Value throws on
		' Nothing.
		If _useProfileFallback Then
			If modelAllFormula AndAlso IsEqual(profile.ParticipantTypeCd, "I") Then
				If IsEqual(profile.BFLevelCd, "PART") OrElse IsEqual(profile.BFLevelCd, "NONE") Then
					usingFallbackProfile = True

					'Find fallback ages if not exact
					Dim fallbackAge = (-1, -1)
					Dim agePair = (CInt(profile.MinAgeMoNr.Value), CInt(profile.MaxAgeMoNr.Value))
					If _fallbackAges.ContainsKey(agePair) Then
						fallbackAge = _fallbackAges(agePair)
					End If

					If fallbackAge.Item1 >= 0 AndAlso fallbackAge.Item2 >= 0 Then
						fallbackProfile = GetParticipantProfile(profile.ParticipantTypeCd, profile.BFLevelCd, profile.SpecialDietIn, fallbackAge.Item1, fallbackAge.Item2)
					End If
					If fallbackProfile Is Nothing Then
						usingFallbackProfile = False
					End If
				End If
			End If
		End If

		' Only the rule assignments are taken from the fallback profile; the age window and
		' breastfeeding checks below still read the original profile.
		If usingFallbackProfile Then
			For Each rule In effectiveRules
				For Each ruleProfile In rule.cFoodRulePartProfileList
					If ruleProfile.PPro_ID = fallbackProfile.ID Then
						foodRulePartProfiles.Add(ruleProfile)
					End If
				Next
			Next
		Else
			For Each rule In effectiveRules
				For Each ruleProfile In rule.cFoodRulePartProfileList
					If ruleProfile.PPro_ID = profile.ID Then
						foodRulePartProfiles.Add(ruleProfile)
					End If
				Next
			Next
		End If

		If modelRx.cModProdContainerList.Count > 0 Then
			' One counter Hashtable per rule assignment. It holds the rule's Id and Name, the
			' three limits, odd and even totals for each column, the UOM text and the food names.
			Dim modelFoodRulesCache As New Hashtable
			Dim foundEligibleFoodItem As Boolean = False
			For Each mpc In modelRx.cModProdContainerList
				' Reset for each line; set when any assignment's rule lists the line's product.
				foundEligibleFoodItem = False
				'it is possible for the model to have deleted product containers
				If Not allProdContainers.Contains(mpc.ID) Then
					Continue For
				End If
				Dim containerModel As cProdContainerModel = allProdContainers(mpc.ID)
				' A line adds to every assignment whose rule lists its product, so one line can
				' count against several rules.
				For Each profilePart In foodRulePartProfiles
					Dim foundRuleID = False
					Dim foodRule As cFoodRule = Nothing
					'all containers and food rule part profile assignments MUST be defined and may live
					'in multiple food rules so we want to optimize finding the rule to improve performance
					If foodRulesCache.Contains(profilePart.FDR_ID) Then
						foodRule = foodRulesCache(profilePart.FDR_ID)
					Else
						For Each rule In effectiveRules
							If rule.ID = profilePart.FDR_ID Then
								foodRulesCache.Add(rule.ID, rule)
								foodRule = rule
								Exit For
							End If
						Next
					End If

					If foodRule IsNot Nothing Then
						Dim ruleProduct As cFoodRuleProd = Nothing
						' Only the first rule product entry with the container's product ID is
						' used.
						For Each rule As cFoodRuleProd In foodRule.cFoodRuleProdList
							If rule.Prod_ID = containerModel.Prod_ID Then
								foundRuleID = True
								foundEligibleFoodItem = True
								ruleProduct = rule
								Exit For
							End If
						Next
						If foundRuleID Then
							'start building up the check quantities
							Dim ruleCounter As Hashtable
							' A counter that already exists only gains the container's name, once
							' per container.
							If modelFoodRulesCache.Contains(profilePart) Then
								ruleCounter = modelFoodRulesCache(profilePart)
								Dim foods As Hashtable = ruleCounter("Foods")
								If Not foods.ContainsKey(containerModel.ID) Then
									If foodDeliveryType = "EBT" Then
										foods.Add(containerModel.ID, containerModel.EBTFoodItemName)
									Else
										foods.Add(containerModel.ID, containerModel.FIDc)
									End If
								End If
							Else
								' Limits come from the rule's full, 2/3 and 1/3 constraints;
								' Hashtable values are Object, so the arithmetic on them below is
								' late-bound.
								ruleCounter = New Hashtable
								ruleCounter.Add("Id", foodRule.ID)
								ruleCounter.Add("Name", foodRule.Name)
								ruleCounter.Add("MaxUnit", foodRule.MaxConstraintNr)
								ruleCounter.Add("MaxUnit2", foodRule.Partial2ConstraintNr)
								ruleCounter.Add("MaxUnit1", foodRule.Partial1ConstraintNr)
								'additional FOP logic if rule is infant from 6 to 12 months and formula
								If profile.MinAgeMoNr IsNot Nothing _
									AndAlso profile.MinAgeMoNr >= 6 _
									AndAlso profile.MaxAgeMoNr IsNot Nothing _
									AndAlso profile.MaxAgeMoNr <= 12 _
									Then
									'Bug # 5504 - Screen: FOP changes
									'Bug # 5508 - Program exception after implementing bug 5246
									Dim BreastLevel As String = profile.BFLevelCd

									Select Case BreastLevel
										Case "PART"
											' Extra formula ounces are added only when no
											' fallback profile is used: UseProfileFallback is off,
											' or no fallback profile was found for this participant.
											' The 2/3 and 1/3 limits get the matching share.
											' Example: 9 extra ounces add 9, 6 and 3.
											If modelAllFormula AndAlso Not usingFallbackProfile Then
												ruleCounter("MaxUnit") += infantExtraOuncesFormulaPartBF
												ruleCounter("MaxUnit2") += ((infantExtraOuncesFormulaPartBF * 2) / 3)
												ruleCounter("MaxUnit1") += (infantExtraOuncesFormulaPartBF / 3)
											End If
										Case "NONE"
											If modelAllFormula AndAlso Not usingFallbackProfile Then
												ruleCounter("MaxUnit") += infantExtraOuncesFormulaNoBF
												ruleCounter("MaxUnit2") += ((infantExtraOuncesFormulaNoBF * 2) / 3)
												ruleCounter("MaxUnit1") += (infantExtraOuncesFormulaNoBF / 3)
											End If
										Case Else
									End Select
								End If
								' The totals start as Integer 0 and become Decimal at the first
								' late-bound addition.
								ruleCounter.Add("QuantityE", 0)
								ruleCounter.Add("QuantityO", 0)
								ruleCounter.Add("QuantityE2", 0)
								ruleCounter.Add("QuantityO2", 0)
								ruleCounter.Add("QuantityE1", 0)
								ruleCounter.Add("QuantityO1", 0)
								' The UOM label comes from the first container counted for the
								' assignment: i becomes item(s), p becomes pennies, any other code
								' is lowercased, and an empty code becomes oz.
								Dim measure As String = String.Empty
								If Not String.IsNullOrEmpty(containerModel.UOMCd) Then
									measure = containerModel.UOMCd.Trim().ToLower()
									Select Case measure
										Case "i"
											'item
											ruleCounter.Add("UOM", "item(s)")
										Case "p"
											'price
											ruleCounter.Add("UOM", "pennies")
										Case Else
											ruleCounter.Add("UOM", measure)
									End Select
								Else
									ruleCounter.Add("UOM", "oz")
								End If
								Dim foods = New Hashtable()
								If foodDeliveryType = "EBT" Then
									foods.Add(containerModel.ID, containerModel.EBTFoodItemName)
								Else
									foods.Add(containerModel.ID, containerModel.FIDc)
								End If
								ruleCounter.Add("Foods", foods)
								modelFoodRulesCache.Add(profilePart, ruleCounter)
							End If
							' Equivalent size is the prepared size, or else the units per
							' container, times the rule's nutritional equivalent. Example:
							' prepared size 32 with factor 1 and FullItemQt 3 adds 96.
							Dim equivSize As Decimal
							If containerModel.PreparedSizeNr IsNot Nothing Then
								equivSize = containerModel.PreparedSizeNr * ruleProduct.NutritionalEqNr
							Else
								equivSize = containerModel.UnitsPerContainerNr * ruleProduct.NutritionalEqNr
							End If
							' A code equal to EVEN skips the odd totals and a code that trims to
							' ODD skips the even totals, so ALL or blank codes add to both.
							If mpc.OddEvenCd <> "EVEN" Then
								ruleCounter("QuantityO") += mpc.FullItemQt * equivSize
								ruleCounter("QuantityO2") += mpc.Partial2ItemQt * equivSize
								ruleCounter("QuantityO1") += mpc.Partial1ItemQt * equivSize
							End If
							If mpc.OddEvenCd.Trim() <> "ODD" Then
								ruleCounter("QuantityE") += mpc.FullItemQt * equivSize
								ruleCounter("QuantityE2") += mpc.Partial2ItemQt * equivSize
								ruleCounter("QuantityE1") += mpc.Partial1ItemQt * equivSize
							End If
						End If
					End If
				Next
				' A line whose product appears in none of the profile's effective rules is
				' reported by name.
				If Not foundEligibleFoodItem Then
					profileError = New ProfileErrorItem(31016)
					If foodDeliveryType = "EBT" Then
						profileError.AddParameter(containerModel.EBTFoodItemName)
					Else
						profileError.AddParameter(containerModel.FIDc)
					End If
					profileErrorItems.Add(profileError)
				End If
			Next
			For Each rulePartProfile As cFoodRulePartProfile In modelFoodRulesCache.Keys
				Dim ruleCounter As Hashtable = modelFoodRulesCache(rulePartProfile)
				Dim foods As Hashtable = ruleCounter("Foods")
				'Bug # 5649 - Food Rule verification error issue
				Dim roundEvenActual As Decimal = Math.Round(ruleCounter("QuantityE"), 2)
				Dim roundOddActual As Decimal = Math.Round(ruleCounter("QuantityO"), 2)
				Dim roundEvenActual2 As Decimal = Math.Round(ruleCounter("QuantityE2"), 2)
				Dim roundOddActual2 As Decimal = Math.Round(ruleCounter("QuantityO2"), 2)
				Dim roundEvenActual1 As Decimal = Math.Round(ruleCounter("QuantityE1"), 2)
				Dim roundOddActual1 As Decimal = Math.Round(ruleCounter("QuantityO1"), 2)

				' When any column has positive odd and even totals that differ, each column is
				' judged by their average; otherwise each total is judged on its own. Example:
				' even 30, odd 40, limit 36: the average of 35 passes. Even 30, odd 0: not a hit,
				' so 30 is compared directly.
				Dim c_a_RuleHit As Boolean = False
				Dim c_a_RuleViolated As Boolean = False

				Dim c_a_Actual As Decimal = 0

				If ((roundEvenActual > 0 AndAlso roundOddActual > 0 AndAlso roundEvenActual <> roundOddActual)) OrElse ((roundEvenActual2 > 0 AndAlso roundOddActual2 > 0 AndAlso roundEvenActual2 <> roundOddActual2)) OrElse ((roundEvenActual1 > 0 AndAlso roundOddActual1 > 0 AndAlso roundEvenActual1 <> roundOddActual1)) Then
					c_a_RuleHit = True
				End If

				If c_a_RuleHit Then
					If ruleCounter("MaxUnit") < (roundEvenActual + roundOddActual) / 2 Then
						c_a_RuleViolated = True
						c_a_Actual = (roundEvenActual + roundOddActual) / 2
					End If
				Else
					' Without a hit, either total above the limit violates it, and the larger
					' total is reported.
					If ruleCounter("MaxUnit") < roundEvenActual Or ruleCounter("MaxUnit") < roundOddActual Then
						c_a_RuleViolated = True

						If roundOddActual > roundEvenActual Then
							c_a_Actual = roundOddActual
						Else
							c_a_Actual = roundEvenActual
						End If
					End If
				End If

				' Parameters are the rule name, marked ** C&A ** when averaged, the food names
				' joined by semicolons in Hashtable order (which is unspecified), and the limit
				' and actual amount. Both amounts use the format ###.00#, so 36 shows as 36.00 and
				' 0.5 as .50, followed by the UOM.
				If c_a_RuleViolated Then
					profileError = New ProfileErrorItem(31033)
					'Bug # 5646 - Verification window has allergen/FR name missing
					Dim c_a_Name As String = ruleCounter("Name")
					If c_a_RuleHit Then
						c_a_Name += " ** C&A **"
					End If

					Dim foodNames As String = String.Empty
					For Each fi As String In foods.Values
						If foodNames.Length <= 0 Then
							foodNames = fi.Trim()
						Else
							foodNames += "; " + fi.Trim()
						End If
					Next
					Dim maxConst As Decimal = ruleCounter("MaxUnit")
					Dim actual As Decimal = c_a_Actual

					profileError.Id = rulePartProfile.FDR_ID
					profileError.Name = c_a_Name

					profileError.AddParameter(c_a_Name)
					profileError.AddParameter(foodNames)
					profileError.AddParameter(maxConst.ToString("###.00#") + " " & ruleCounter("UOM"))
					profileError.AddParameter(actual.ToString("###.00#") + " " & ruleCounter("UOM"))
					profileErrorItems.Add(profileError)
				End If
				' The 2/3 and 1/3 columns repeat the same test against MaxUnit2 and MaxUnit1,
				' using the same hit decision, with the proration noted after the food names.
				If IsEqual(modelRx.AllowProration, "YES") Then
					c_a_RuleViolated = False
					c_a_Actual = 0
					If c_a_RuleHit Then
						If ruleCounter("MaxUnit2") < (roundEvenActual2 + roundOddActual2) / 2 Then
							c_a_RuleViolated = True
							c_a_Actual = (roundEvenActual2 + roundOddActual2) / 2
						End If
					Else
						If ruleCounter("MaxUnit2") < roundEvenActual2 Or ruleCounter("MaxUnit2") < roundOddActual2 Then
							c_a_RuleViolated = True

							If roundOddActual2 > roundEvenActual2 Then
								c_a_Actual = roundOddActual2
							Else
								c_a_Actual = roundEvenActual2
							End If
						End If
					End If
					If c_a_RuleViolated Then

						profileError = New ProfileErrorItem(31033)
						'Bug # 5646 - Verification window has allergen/FR name missing
						Dim c_a_Name As String = ruleCounter("Name")
						If c_a_RuleHit Then
							c_a_Name += " ** C&A **"
						End If

						Dim foodNames As String = String.Empty
						For Each fi As String In foods.Values
							If foodNames.Length <= 0 Then
								foodNames = fi.Trim()
							Else
								foodNames += "; " + fi.Trim()
							End If
						Next
						foodNames += " for 2/3 proration"
						Dim maxConst As Decimal = ruleCounter("MaxUnit2")
						Dim actual As Decimal = c_a_Actual
						profileError.Id = rulePartProfile.FDR_ID
						profileError.Name = c_a_Name
						profileError.AddParameter(c_a_Name)
						profileError.AddParameter(foodNames)
						profileError.AddParameter(maxConst.ToString("###.00#") + " " & ruleCounter("UOM"))
						profileError.AddParameter(actual.ToString("###.00#") + " " & ruleCounter("UOM"))
						profileErrorItems.Add(profileError)
					End If

					c_a_RuleViolated = False
					c_a_Actual = 0
					If c_a_RuleHit Then
						If ruleCounter("MaxUnit1") < (roundEvenActual1 + roundOddActual1) / 2 Then
							c_a_RuleViolated = True
							c_a_Actual = (roundEvenActual1 + roundOddActual1) / 2
						End If
					Else
						If ruleCounter("MaxUnit1") < roundEvenActual1 Or ruleCounter("MaxUnit1") < roundOddActual1 Then
							c_a_RuleViolated = True

							If roundOddActual1 > roundEvenActual1 Then
								c_a_Actual = roundOddActual1
							Else
								c_a_Actual = roundEvenActual1
							End If
						End If
					End If
					If c_a_RuleViolated Then
						profileError = New ProfileErrorItem(31033)
						'Bug # 5646 - Verification window has allergen/FR name missing
						Dim c_a_Name As String = ruleCounter("Name")
						If c_a_RuleHit Then
							c_a_Name += " ** C&A **"
						End If

						Dim foodNames As String = String.Empty
						For Each fi As String In foods.Values
							If foodNames.Length <= 0 Then
								foodNames = fi.Trim()
							Else
								foodNames += "; " + fi.Trim()
							End If
						Next
						foodNames += " for 1/3 proration"
						Dim maxConst As Decimal = ruleCounter("MaxUnit1")
						Dim actual As Decimal = c_a_Actual
						profileError.Id = rulePartProfile.FDR_ID
						profileError.Name = c_a_Name
						profileError.AddParameter(c_a_Name)
						profileError.AddParameter(foodNames)
						profileError.AddParameter(maxConst.ToString("###.00#") + " " & ruleCounter("UOM"))
						profileError.AddParameter(actual.ToString("###.00#") + " " & ruleCounter("UOM"))
						profileErrorItems.Add(profileError)
					End If
				End If
			Next
		End If
		' Finds the package's entry by ID or creates and adds one, so a package with only profile
		' errors still appears. Later profiles then reuse the entry.
		If profileErrorItems.Count > 0 Then
			Dim profileErrors As New ProfileError(profile.ProfileConcatenation)
			profileErrors.ProfileErrorItems = profileErrorItems
			Dim validationResult As ModelVerifyResults = Nothing
			For Each result In _validationResults
				If result.Id = modelRx.ID Then
					validationResult = result
					Exit For
				End If
			Next
			If validationResult Is Nothing Then
				validationResult = New ModelVerifyResults(modelRx.ID, modelRx.Name)
				_validationResults.Add(validationResult)

			End If
			validationResult.ProfileErrors.Add(profileErrors)
		End If
	End Sub
	''' <summary>
	''' Linear search over this entity's containers; returns the first container with the ID, or
	''' Nothing.
	''' </summary>
	Public Function GetContainer(ByVal id As Guid) As cProdContainerModel
		Dim theContainer As cProdContainerModel = Nothing
		For Each container In _cProdContainerModelList
			If container.ID = id Then
				theContainer = container
				Exit For
			End If
		Next
		Return theContainer
	End Function
	''' <summary>
	''' Searches the food rules dataset's profile list, not this entity's cParticipantProfileList,
	''' and returns the first match or Nothing.
	''' </summary>
	Public Function GetParticipantProfile(ByVal id As Guid) As cParticipantProfile
		Dim participantProfile As cParticipantProfile = Nothing
		For Each profile In _foodRulesDataset.cParticipantProfileList
			If profile.ID = id Then
				participantProfile = profile
				Exit For
			End If
		Next
		Return participantProfile
	End Function
	''' <summary>
	''' Returns the first active (status A) profile matching type and breastfeeding level via
	''' IsEqual, plus exact special diet and ages. A profile with a Nothing age compares as Nothing
	''' and is not matched.
	''' </summary>
	Public Function GetParticipantProfile(ByVal partType As String, ByVal bfLevelCd As String, ByVal specialDietIn As Boolean, ByVal minAge As Integer, ByVal maxAge As Integer) As cParticipantProfile
		Dim participantProfile As cParticipantProfile = Nothing
		For Each profile In _foodRulesDataset.cParticipantProfileList
			If IsEqual(profile.ParticipantTypeCd, partType) AndAlso IsEqual(profile.BFLevelCd, bfLevelCd) AndAlso profile.SpecialDietIn = specialDietIn AndAlso (profile.MinAgeMoNr = minAge) AndAlso (profile.MaxAgeMoNr = maxAge) AndAlso profile.Status = "A" Then
				participantProfile = profile
				Exit For
			End If
		Next
		Return participantProfile
	End Function

#End Region

#Region "Reoccurring code"

	''' <summary>
	''' List of message strings exposed to callers; nothing in this class reads or writes it.
	''' </summary>
	Public Overridable Property cServiceMessages As ClientList(Of String) = New ClientList(Of String)

	Private _cModelRxList As New ClientList(Of cModelRx)
	Public Overridable Property cModelRxList As ClientList(Of cModelRx)
		Get
			Return _cModelRxList
		End Get
		Set(value As ClientList(Of cModelRx))
			_cModelRxList = value
		End Set
	End Property

	''' <summary>
	''' Each entity list has a matching deleted list; CheckIfSaveNeeded treats any entry in a
	''' deleted list as pending work.
	''' </summary>
	Private _cModelRxDeletedList As New ClientList(Of cModelRx)
	Public Overridable Property cModelRxDeletedList As ClientList(Of cModelRx)
		Get
			Return _cModelRxDeletedList
		End Get
		Set(value As ClientList(Of cModelRx))
			_cModelRxDeletedList = value
		End Set
	End Property

	Private _cProdContainerModelList As New ClientList(Of cProdContainerModel)
	Public Overridable Property cProdContainerModelList As ClientList(Of cProdContainerModel)
		Get
			Return _cProdContainerModelList
		End Get
		Set(value As ClientList(Of cProdContainerModel))
			_cProdContainerModelList = value
		End Set
	End Property

	Private _cProdContainerModelDeletedList As New ClientList(Of cProdContainerModel)
	Public Overridable Property cProdContainerModelDeletedList As ClientList(Of cProdContainerModel)
		Get
			Return _cProdContainerModelDeletedList
		End Get
		Set(value As ClientList(Of cProdContainerModel))
			_cProdContainerModelDeletedList = value
		End Set
	End Property

	Private _cParticipantProfileList As New ClientList(Of cParticipantProfile)
	Public Overridable Property cParticipantProfileList As ClientList(Of cParticipantProfile)
		Get
			Return _cParticipantProfileList
		End Get
		Set(value As ClientList(Of cParticipantProfile))
			_cParticipantProfileList = value
		End Set
	End Property

	Private _cParticipantProfileDeletedList As New ClientList(Of cParticipantProfile)
	Public Overridable Property cParticipantProfileDeletedList As ClientList(Of cParticipantProfile)
		Get
			Return _cParticipantProfileDeletedList
		End Get
		Set(value As ClientList(Of cParticipantProfile))
			_cParticipantProfileDeletedList = value
		End Set
	End Property

	''' <summary>
	''' Returns True at the first entity that reports a needed save, or when any deleted list is
	''' non-empty; the later lists are not scanned once the result is True.
	''' </summary>
	Public Overridable Function CheckIfSaveNeeded() As Boolean
		Dim bSaveNeeded As Boolean = False

		If Not bSaveNeeded Then
			For Each entity In _cModelRxList
				bSaveNeeded = entity.CheckIfSaveNeeded
				If bSaveNeeded Then Exit For
			Next
		End If
		bSaveNeeded = bSaveNeeded OrElse _cModelRxDeletedList.Count > 0

		If Not bSaveNeeded Then
			For Each entity In _cProdContainerModelList
				bSaveNeeded = entity.CheckIfSaveNeeded
				If bSaveNeeded Then Exit For
			Next
		End If
		bSaveNeeded = bSaveNeeded OrElse _cProdContainerModelDeletedList.Count > 0

		If Not bSaveNeeded Then
			For Each entity In _cParticipantProfileList
				bSaveNeeded = entity.CheckIfSaveNeeded
				If bSaveNeeded Then Exit For
			Next
		End If
		bSaveNeeded = bSaveNeeded OrElse _cParticipantProfileDeletedList.Count > 0

		Return bSaveNeeded
	End Function

	''' <summary>
	''' Removes and disposes entities whose own RemoveUnchanged returns True, and deleted entries
	''' that are new, since they were never saved. The index advances only when an entity is kept,
	''' because RemoveAt shifts the rest down. Example: [keep, remove, keep] visits indexes 0, 1, 1.
	''' Returns True when no list keeps anything.
	''' </summary>
	Public Overridable Function RemoveUnchanged() As Boolean
		Dim bAllUnchanged As Boolean = True

		Dim i As Integer = 0
		Do While i <= _cModelRxList.Count - 1
			If _cModelRxList(i).RemoveUnchanged Then
				Dim entity = _cModelRxList(i)
				_cModelRxList.RemoveAt(i)
				entity.Dispose()
			Else
				i = i + 1
				bAllUnchanged = False
			End If
		Loop

		i = 0
		Do While i <= _cModelRxDeletedList.Count - 1
			If _cModelRxDeletedList(i).isNew Then
				Dim entity = _cModelRxDeletedList(i)
				_cModelRxDeletedList.RemoveAt(i)
				entity.Dispose()
			Else
				i = i + 1
				bAllUnchanged = False
			End If
		Loop

		i = 0
		Do While i <= _cProdContainerModelList.Count - 1
			If _cProdContainerModelList(i).RemoveUnchanged Then
				Dim entity = _cProdContainerModelList(i)
				_cProdContainerModelList.RemoveAt(i)
				entity.Dispose()
			Else
				i = i + 1
				bAllUnchanged = False
			End If
		Loop

		i = 0
		Do While i <= _cProdContainerModelDeletedList.Count - 1
			If _cProdContainerModelDeletedList(i).isNew Then
				Dim entity = _cProdContainerModelDeletedList(i)
				_cProdContainerModelDeletedList.RemoveAt(i)
				entity.Dispose()
			Else
				i = i + 1
				bAllUnchanged = False
			End If
		Loop

		i = 0
		Do While i <= _cParticipantProfileList.Count - 1
			If _cParticipantProfileList(i).RemoveUnchanged Then
				Dim entity = _cParticipantProfileList(i)
				_cParticipantProfileList.RemoveAt(i)
				entity.Dispose()
			Else
				i = i + 1
				bAllUnchanged = False
			End If
		Loop

		i = 0
		Do While i <= _cParticipantProfileDeletedList.Count - 1
			If _cParticipantProfileDeletedList(i).isNew Then
				Dim entity = _cParticipantProfileDeletedList(i)
				_cParticipantProfileDeletedList.RemoveAt(i)
				entity.Dispose()
			Else
				i = i + 1
				bAllUnchanged = False
			End If
		Loop

		Return bAllUnchanged
	End Function

#End Region

End Class
End Namespace
