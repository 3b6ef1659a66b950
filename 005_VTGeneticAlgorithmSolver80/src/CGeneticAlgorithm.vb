Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80

<Serializable()> _
Partial Public Class CGeneticAlgorithm
	Implements System.Runtime.Serialization.ISerializable

	'*****************************************************************************************************************'
	' Purpose: A simple GA that mimics the classic Genetic Algorithm program.													'
	'*****************************************************************************************************************'

	'********************************************************************************************************************
	' Filter and Constraint Member Variables: I decided (after the fact) that it was best to put all filter and constraint
	'																		member variables together.
	'********************************************************************************************************************
	'Declare filter variables '
	' Filters '
	Private mfFilterProfit As Single
	Private mfFilterAPR As Single
	Private mnFilterHits As Integer
	Private mfFilterHitRate As Single
	Private mfFilterStdDev As Single
	Private mnFilterRuleNumber As Integer
	Private mnFilterMinNumActiveGenes As Integer
	Private mfFilterMinExcursion As Single
	Private mfFilterMinWildersRisk As Single
	Private mfFilterMinSNR As Single
	Private mfFilterMaxBarsInTrade As Single 'SPECIAL CASE: Indicates the MAXIMUM number of bars a (trading) rule can be in a trade. "Averge Trade Windows" 
	' enable flags for Filters '
	Private mbFilterProfitEnabled As Boolean
	Private mbFilterAPREnabled As Boolean
	Private mbFilterHitsEnabled As Boolean
	Private mbFilterHitRateEnabled As Boolean
	Private mbFilterStdDevEnabled As Boolean
	Private mbFilterRuleNumberEnabled As Boolean
	Private mbFilterMinNumActiveGenesEnabled As Boolean
	Private mbFilterMinExcursionEnabled As Boolean
	Private mbFilterMinWildersRiskEnabled As Boolean
	Private mbFilterMinSNREnabled As Boolean
	Private mbFilterMaxBarsInTradeEnabled As Boolean

	'Declare constraint variables '
	' Constraints '
	Private mfConstraintMinProfit As Single
	Private mfConstraintMinAPR As Single
	Private mnConstraintMinHits As Integer
	Private mfConstraintMinHitRate As Single
	Private mfConstraintMaxExcursion As Single
	Private mnConstraintMinNumActiveGenes As Integer
	Private mfConstraintMinHRProfit As Single
	Private mfConstraintMinRewardRisk As Single
	' Enable flags for constraints '
	Private mbConstraintMinAPREnabled As Boolean
	Private mbConstraintMinHitsEnabled As Boolean
	Private mbConstraintMinHitRateEnabled As Boolean
	Private mbConstraintMaxExcursionEnabled As Boolean

	Private mafGridShort(,) As Single
	Private mlNumRecs As Integer
	Private manLookUp(,) As System.Collections.ArrayList
	Private manTypeShort() As enuGeneType
	''' <summary>
	''' Number of levels for four-bit genes; drawn values run from 0 to mnDiscretization - 1.
	''' </summary>
	Private mnDiscretization As Short
	Private mbManual As Boolean
	Private msPath As String
	Private msName As String
	Private mnRunFor As enuRunFor
	Private mbAutomatic As Boolean
	''' <summary>
	''' When True, a gene value of -1 marks a don't care, and RandomizeGene can produce it.
	''' </summary>
	Private mbDontCare As Boolean
	Private mbDataPeriod As Boolean
	Private mnBarsPriorTo As Integer
	Private mdLastDate As Date
	Private mnNoOfRules As Short
	Private mnPopulationSize As Short
	''' <summary>
	''' Percent chance per individual, compared with Rnd() * 100 in Evolve.
	''' </summary>
	Private mnMutationRate As Short
	Private mnIterations As Integer
	Private mnReinitialize As Integer
	Private matGoodRules() As CChromosome
	Private mnRulesFound As Integer
	Private mnFitnessType As enuFitnessType
	Private mbRerun As Boolean 'Tells the program whether we want to overlay rules on the chart and re-save or add new data to the existing _STATS or _INTRA table.'
	Public Const DATA_TABLE As String = "_Data"
	Public Const LONG_RULES_TABLE As String = "_Rules-L"
	Public Const SHORT_RULES_TABLE As String = "_Rules-S"
	Public Const LONG_GRID_TABLE As String = "_Grid-L"
	Public Const SHORT_GRID_TABLE As String = "_Grid-S"
	Public Const LONG_INFO_TABLE As String = "_Info-L"
	Public Const SHORT_INFO_TABLE As String = "_Info-S"

	Public Sub New()

	End Sub

	''' <summary>
	''' A GA for the block sUniqueID: its tables are named after it in the strategy database at
	''' sPath, and it starts from the default settings and constraints for nGenes genes.
	''' </summary>
	Public Sub New(ByVal sUniqueID As String, ByVal nGenes As Short, ByVal sPath As String)

		msName = sUniqueID
		mnNumGenes = nGenes
		msPath = sPath
		InitializeSettings(True)

	End Sub

	''' <summary>
	''' Reads back exactly the keys written by GetObjectData. A missing key makes GetValue throw, so
	''' a new field must be added to both methods under the same name; the order of reads does not
	''' matter. The population, good rules, mnRulesFound, msPath, msName, mbAutomatic, mbRerun,
	''' manLookUp, mlNumRecs, mnFilterRuleNumber with its flag, and mfConstraintMinRewardRisk are
	''' not saved and start at their defaults.
	''' </summary>
	Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)

		mnNumGenes = CType(oData.GetValue("mnNumGenes", GetType(Short)), Short)
		manTypeLong = CType(oData.GetValue("manTypeLong", GetType(enuGeneType())), enuGeneType())
		manTypeShort = CType(oData.GetValue("manTypeShort", GetType(enuGeneType())), enuGeneType())
		mafGridLong = CType(oData.GetValue("mafGridLong", GetType(Single(,))), Single(,))
		mafGridShort = CType(oData.GetValue("mafGridShort", GetType(Single(,))), Single(,))
		mnDiscretization = CType(oData.GetValue("mnDiscretization", GetType(Short)), Short)
		mbManual = CType(oData.GetValue("mbManual", GetType(Boolean)), Boolean)
		mnNoOfRules = CType(oData.GetValue("mnNoOfRules", GetType(Short)), Short)
		mnPopulationSize = CType(oData.GetValue("mnPopulationSize", GetType(Short)), Short)
		mnIterations = CType(oData.GetValue("mnIterations", GetType(Integer)), Integer)
		mnReinitialize = CType(oData.GetValue("mnReinitialize", GetType(Integer)), Integer)
		mnRunFor = CType(oData.GetValue("mnRunFor", GetType(CGeneticAlgorithm.enuRunFor)), CGeneticAlgorithm.enuRunFor)
		mbDontCare = CType(oData.GetValue("mbDontCare", GetType(Boolean)), Boolean)
		mbDataPeriod = CType(oData.GetValue("mbDataPeriod", GetType(Boolean)), Boolean)
		mnBarsPriorTo = CType(oData.GetValue("mnBarsPriorTo", GetType(Integer)), Integer)
		mdLastDate = CType(oData.GetValue("mdLastDate", GetType(System.DateTime)), System.DateTime)
		mnMutationRate = CType(oData.GetValue("mnMutationRate", GetType(Short)), Short)
		mnFitnessType = CType(oData.GetValue("mnFitnessType", GetType(CGeneticAlgorithm.enuFitnessType)), CGeneticAlgorithm.enuFitnessType)

		mfConstraintMinProfit = CType(oData.GetValue("mfConstraintMinProfit", GetType(Single)), Single)
		mfConstraintMinAPR = CType(oData.GetValue("mfConstraintMinAPR", GetType(Single)), Single)
		mnConstraintMinHits = CType(oData.GetValue("mnConstraintMinHits", GetType(Integer)), Integer)
		mfConstraintMinHitRate = CType(oData.GetValue("mfConstraintMinHitRate", GetType(Single)), Single)
		mfConstraintMaxExcursion = CType(oData.GetValue("mfConstraintMaxExcursion", GetType(Single)), Single)
		mnConstraintMinNumActiveGenes = CType(oData.GetValue("mnConstraintMinNumActiveGenes", GetType(Integer)), Integer)
		mfConstraintMinHRProfit = CType(oData.GetValue("mfConstraintMinHRProfit", GetType(Single)), Single)
		mbConstraintMinProfitEnabled = CType(oData.GetValue("mbConstraintMinProfitEnabled", GetType(Boolean)), Boolean)
		mbConstraintMinAPREnabled = CType(oData.GetValue("mbConstraintMinAPREnabled", GetType(Boolean)), Boolean)
		mbConstraintMinHitsEnabled = CType(oData.GetValue("mbConstraintMinHitsEnabled", GetType(Boolean)), Boolean)
		mbConstraintMinHitRateEnabled = CType(oData.GetValue("mbConstraintMinHitRateEnabled", GetType(Boolean)), Boolean)
		mbConstraintMaxExcursionEnabled = CType(oData.GetValue("mbConstraintMaxExcursionEnabled", GetType(Boolean)), Boolean)

		mfFilterProfit = CType(oData.GetValue("mfFilterProfit", GetType(Single)), Single)
		mfFilterAPR = CType(oData.GetValue("mfFilterAPR", GetType(Single)), Single)
		mnFilterHits = CType(oData.GetValue("mnFilterHits", GetType(Integer)), Integer)
		mfFilterHitRate = CType(oData.GetValue("mfFilterHitRate", GetType(Single)), Single)
		mnFilterMinNumActiveGenes = CType(oData.GetValue("mnFilterMinNumActiveGenes", GetType(Integer)), Integer)
		mfFilterMinSNR = CType(oData.GetValue("mfFilterMinSNR", GetType(Single)), Single)
		mfFilterMinExcursion = CType(oData.GetValue("mfFilterMinExcursion", GetType(Single)), Single)
		mfFilterMinWildersRisk = CType(oData.GetValue("mfFilterMinWildersRisk", GetType(Single)), Single)
		mfFilterMaxBarsInTrade = CType(oData.GetValue("mfFilterMaxBarsInTrade", GetType(Single)), Single)
		mfFilterStdDev = CType(oData.GetValue("mfFilterStdDev", GetType(Single)), Single)
		mbFilterProfitEnabled = CType(oData.GetValue("mbFilterProfitEnabled", GetType(Boolean)), Boolean)
		mbFilterAPREnabled = CType(oData.GetValue("mbFilterAPREnabled", GetType(Boolean)), Boolean)
		mbFilterHitsEnabled = CType(oData.GetValue("mbFilterHitsEnabled", GetType(Boolean)), Boolean)
		mbFilterHitRateEnabled = CType(oData.GetValue("mbFilterHitRateEnabled", GetType(Boolean)), Boolean)
		mbFilterMinNumActiveGenesEnabled = CType(oData.GetValue("mbFilterMinNumActiveGenesEnabled", GetType(Boolean)), Boolean)
		mbFilterMinSNREnabled = CType(oData.GetValue("mbFilterMinSNREnabled", GetType(Boolean)), Boolean)
		mbFilterMinExcursionEnabled = CType(oData.GetValue("mbFilterMinExcursionEnabled", GetType(Boolean)), Boolean)
		mbFilterMinWildersRiskEnabled = CType(oData.GetValue("mbFilterMinWildersRiskEnabled", GetType(Boolean)), Boolean)
		mbFilterMaxBarsInTradeEnabled = CType(oData.GetValue("mbFilterMaxBarsInTradeEnabled", GetType(Boolean)), Boolean)
		mbFilterStdDevEnabled = CType(oData.GetValue("mbFilterStdDevEnabled", GetType(Boolean)), Boolean)

	End Sub

	''' <summary>
	''' Only callers granted serialization formatter permission may extract the state.
	''' </summary>
	<System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
	  Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

		oData.AddValue("mnNumGenes", mnNumGenes, GetType(Short))
		oData.AddValue("mafGridLong", mafGridLong, GetType(Single(,)))
		oData.AddValue("mafGridShort", mafGridShort, GetType(Single(,)))
		oData.AddValue("manTypeLong", manTypeLong, GetType(enuGeneType()))
		oData.AddValue("manTypeShort", manTypeShort, GetType(enuGeneType()))
		oData.AddValue("mnDiscretization", mnDiscretization, GetType(Short))
		oData.AddValue("mbManual", mbManual, GetType(Boolean))
		oData.AddValue("mnNoOfRules", mnNoOfRules, GetType(Short))
		oData.AddValue("mnPopulationSize", mnPopulationSize, GetType(Short))
		oData.AddValue("mnIterations", mnIterations, GetType(Integer))
		oData.AddValue("mnReinitialize", mnReinitialize, GetType(Integer))
		oData.AddValue("mnRunFor", mnRunFor, GetType(enuRunFor))
		oData.AddValue("mbDontCare", mbDontCare, GetType(Boolean))
		oData.AddValue("mbDataPeriod", mbDataPeriod, GetType(Boolean))
		oData.AddValue("mnBarsPriorTo", mnBarsPriorTo, GetType(Integer))
		oData.AddValue("mdLastDate", mdLastDate, GetType(DateTime))
		oData.AddValue("mnMutationRate", mnMutationRate, GetType(Short))
		oData.AddValue("mnFitnessType", mnFitnessType, GetType(enuFitnessType))

		oData.AddValue("mfConstraintMinProfit", mfConstraintMinProfit, GetType(Single))
		oData.AddValue("mfConstraintMinAPR", mfConstraintMinAPR, GetType(Single))
		oData.AddValue("mnConstraintMinHits", mnConstraintMinHits, GetType(Integer))
		oData.AddValue("mfConstraintMinHitRate", mfConstraintMinHitRate, GetType(Single))
		oData.AddValue("mfConstraintMaxExcursion", mfConstraintMaxExcursion, GetType(Single))
		oData.AddValue("mnConstraintMinNumActiveGenes", mnConstraintMinNumActiveGenes, GetType(Integer))
		oData.AddValue("mfConstraintMinHRProfit", mfConstraintMinHRProfit, GetType(Single))
		oData.AddValue("mbConstraintMinProfitEnabled", mbConstraintMinProfitEnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMinAPREnabled", mbConstraintMinAPREnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMinHitsEnabled", mbConstraintMinHitsEnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMinHitRateEnabled", mbConstraintMinHitRateEnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMaxExcursionEnabled", mbConstraintMaxExcursionEnabled, GetType(Boolean))

		oData.AddValue("mfFilterProfit", mfFilterProfit, GetType(Single))
		oData.AddValue("mfFilterAPR", mfFilterAPR, GetType(Single))
		oData.AddValue("mnFilterHits", mnFilterHits, GetType(Integer))
		oData.AddValue("mfFilterHitRate", mfFilterHitRate, GetType(Single))
		oData.AddValue("mnFilterMinNumActiveGenes", mnFilterMinNumActiveGenes, GetType(Integer))
		oData.AddValue("mfFilterMinExcursion", mfFilterMinExcursion, GetType(Single))
		oData.AddValue("mfFilterMinWildersRisk", mfFilterMinWildersRisk, GetType(Single))
		oData.AddValue("mfFilterMinSNR", mfFilterMinSNR, GetType(Single))
		oData.AddValue("mfFilterMaxBarsInTrade", mfFilterMaxBarsInTrade, GetType(Single))
		oData.AddValue("mfFilterStdDev", mfFilterStdDev, GetType(Single))
		oData.AddValue("mbFilterProfitEnabled", mbFilterProfitEnabled, GetType(Boolean))
		oData.AddValue("mbFilterAPREnabled", mbFilterAPREnabled, GetType(Boolean))
		oData.AddValue("mbFilterHitsEnabled", mbFilterHitsEnabled, GetType(Boolean))
		oData.AddValue("mbFilterHitRateEnabled", mbFilterHitRateEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMinNumActiveGenesEnabled", mbFilterMinNumActiveGenesEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMinExcursionEnabled", mbFilterMinExcursionEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMinWildersRiskEnabled", mbFilterMinWildersRiskEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMinSNREnabled", mbFilterMinSNREnabled, GetType(Boolean))
		oData.AddValue("mbFilterMaxBarsInTradeEnabled", mbFilterMaxBarsInTradeEnabled, GetType(Boolean))
		oData.AddValue("mbFilterStdDevEnabled", mbFilterStdDevEnabled, GetType(Boolean))

	End Sub

	Public Sub InitializeSettings(ByVal bConstraints As Boolean)

		' Purpose: To setup and initialize all the settings to defaults or from xml '
		Dim sStackTrace As String = String.Empty

		' The When filter runs before the stack unwinds, which is why GetExceptionPointers can be
		' read there. Exceptions it rejects propagate to the caller. Exceptions it accepts are
		' logged and swallowed, leaving whatever was assigned before the throw.
		Try

			mnNumGenes = Genes
			mbAutomatic = True
			' With 5 or fewer genes every gene stays active, and the minimum active count below is
			' 1.
			mbDontCare = (mnNumGenes > 5)	' Use don't cares only for more than 5 elements. '
			mnNoOfRules = 100
			' The / operator divides as floating point, and CType rounds half to even. 6 genes
			' gives 8, 30 gives 7, 54 gives 6, and 18 gives 7.5, which rounds to 8. Fewer than 6
			' genes push the value slightly above 8, and it still rounds to 8.
			mnDiscretization = CType(8 - ((mnNumGenes - 6) / 24), Short)
			mnMutationRate = 20       ' Increased from 10 to be consistent with old GA software '
			mnPopulationSize = 1000 'Increased from 100.
			If mbDontCare = True Then
				' mbDontCare is True here only when mnNumGenes exceeds 5, so this yields 3.
				mnConstraintMinNumActiveGenes = Math.Min(3, mnNumGenes)
			Else
				mnConstraintMinNumActiveGenes = 1
			End If

			' With bConstraints False, the run settings and constraints keep their current values,
			' such as those restored by deserialization. The settings above are always reset.
			If bConstraints Then

				'****************************************************************************************************************************'
				' Initialize the advanced export file values as well to defaults (NOTE: You should consider doing this once for each RND!! '
				'****************************************************************************************************************************'
				mbManual = False
				mnIterations = 1000
				mnReinitialize = 100
				mbDataPeriod = False
				mdLastDate = Today
				mnBarsPriorTo = 1000
				mnRunFor = enuRunFor.rfBoth
				mbConstraintMinHitRateEnabled = True
				mfConstraintMinHitRate = 50
				mfConstraintMinHRProfit = 0
				mbConstraintMinHitsEnabled = True
				mnConstraintMinHits = 10
				mbConstraintMinProfitEnabled = True
				mfConstraintMinProfit = 2.0!
				mbConstraintMaxExcursionEnabled = False
				mfConstraintMaxExcursion = 10 ' Maximum allowable average excursion for profit magnitude filter '

			End If

		Catch Except As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStackTrace) 'Firm up error handling with CA Code Analysis'

			LogError(Except, Err.Number, Err.Description, Except.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStackTrace, False)

		End Try

	End Sub

	''' <summary>
	''' Builds mnPopulationSize + mnNoOfRules chromosomes, 1100 with the defaults. The gene types
	''' for the chosen side must already cover nGenes entries. mnPopulationSize, mnNoOfRules,
	''' mbDontCare and mnDiscretization must be set first, by InitializeSettings or by
	''' deserialization.
	''' </summary>
	Public Sub InitializePopulation(ByVal bResetRules As Boolean, ByVal nGenes As Integer, ByVal bLong As Boolean)

		'********************************************************************************************************************************'
		' Purpose: To setup and initialize the population and related variables... This procedure was taken verbatim from the original software. '
		' NOTES: This object is showing up as internal to the assembly.'
		' Modified 5/11/10 in order to add support for object Reset and Compare.
		' Modified 3/27/13 to comply with CA Code Analysis rules.
		'********************************************************************************************************************************'

		Dim sStackTrace As String = String.Empty
		'*********************************************'
		' Dimension the population and good rule numbers.								'
		'*********************************************'


		Try

			' Populate the new object with the first populationSize'th individuals. '
			ReDim matPopulation(mnPopulationSize + mnNoOfRules - 1)

			'********************************************************************'
			' Only initialize the good rules if we want to reset it.						'
			' Moved the rule initialization here to take advantage of the RunFor'
			' setting.
			'********************************************************************'
			If bResetRules = True Then
				matGoodRules = Nothing
				' ReDim to -1 leaves an empty array with Length 0 and UBound -1 rather than
				' Nothing. When bResetRules is False, matGoodRules and mnRulesFound carry over
				' from the previous run.
				ReDim matGoodRules(-1)
				mnRulesFound = 0
			End If

			'********************'
			' Initialize the RND.								 '
			'********************'
			Randomize()

			'***************************************'
			' Loop from 0 to total population size and setup each bird. '
			'***************************************'

			For i As Integer = 0 To mnPopulationSize + mnNoOfRules - 1

				'****************************************************'
				'Add a new chromosome object to the population  '
				'and then set up the genes in the chromosome.    '
				'****************************************************'

				matPopulation(i) = New VTBase80.CChromosome
				' Evolve must later get the same nGenes and bLong, since it indexes these arrays
				' up to nGenes - 1.
				matPopulation(i).Genes = New Integer(nGenes - 1) {}

				For j As Integer = 0 To nGenes - 1

					' Now randomize each gene of the chromosome. '
					RandomizeGene(i, j, bLong, nGenes)

				Next

				'*************************************************************'
				' Now reset the chromosome since its genes have been set.
				'*************************************************************'
				matPopulation(i).Reset()


			Next

		Catch Except As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStackTrace) 'Firm up error handling with CA Code Analysis'

			LogError(Except, Err.Number, Err.Description, Except.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStackTrace, False)

		End Try
	End Sub

	Private Sub RandomizeGene(ByVal nChromosome As Integer, ByVal nGene As Integer, ByVal bLong As Boolean, ByVal nTotGenes As Integer)

		'************************************************************************************************************'
		' This is a helper function that randomizes the state of a single gene.
		' Modified 3/27/13 to comply with CA Code Analysis rules.
		'************************************************************************************************************'
		Dim anType() As enuGeneType

		'***************************************'
		' Get pointer to type array for LONG or SHORT.'
		'***************************************'
		If bLong = True Then
			anType = manTypeLong
		Else
			anType = manTypeShort
		End If

		'*********************************************'
		' Assign a random value to this gene depending on the type of the gene.		'
		'*********************************************'

		Select Case (CType(anType(nGene), enuGeneType))
			Case enuGeneType.enuBinary

				If mbDontCare = True Then
					' Rnd() is in [0, 1), so Rnd() * 3 - 0.5 lies in [-0.5, 2.5) and rounds to 0,
					' 1 or 2. Subtracting 1 gives -1, 0 or 1, where -1 is the don't-care value.
					' Without don't cares, the range [-0.5, 1.5) rounds to 0 or 1.
					matPopulation(nChromosome).Genes(nGene) = CType((Rnd() * 3) - 0.5, Short) - 1
				Else
					matPopulation(nChromosome).Genes(nGene) = CType((Rnd() * 2) - 0.5, Short)
				End If

			Case enuGeneType.enuTrinary

				If mbDontCare = True Then
					' Same scheme with one more level: -1 to 2 here, and 0 to 2 without don't
					' cares.
					matPopulation(nChromosome).Genes(nGene) = CType((Rnd() * 4) - 0.5, Short) - 1
				Else
					matPopulation(nChromosome).Genes(nGene) = CType((Rnd() * 3) - 0.5, Short)
				End If

			Case enuGeneType.enuContinuous

				If mbDontCare = True Then
					' Levels run from -1 to mnDiscretization - 1 here, and from 0 to
					' mnDiscretization - 1 without don't cares. With mnDiscretization = 8 that is
					' -1..7 or 0..7.
					matPopulation(nChromosome).Genes(nGene) = CType((Rnd() * (mnDiscretization + 1)) - 0.5, Short) - 1
				Else
					matPopulation(nChromosome).Genes(nGene) = CType((Rnd() * mnDiscretization) - 0.5, Short)
				End If

		End Select

		'****************************************************************************************'
		' Now, if the don't care flag is set the we randomly distribute them throughout the genes. '
		' much like a mutation.
		'****************************************************************************************'

		If (mbDontCare = True) And (Rnd() > (5 / nTotGenes)) Then
			matPopulation(nChromosome).Genes(nGene) = -1
		End If

	End Sub

	''' <summary>
	''' ReDim Preserve resizes to nNumgenes on every call and keeps existing entries; a smaller
	''' count drops the entries beyond it. An n outside 0 to nNumgenes - 1 throws. CType does not
	''' check nValue, and a value outside 1 to 3 matches no Case in RandomizeGene.
	''' </summary>
	Public Sub SetGeneType(ByVal n As Integer, ByVal nValue As Integer, ByVal nNumgenes As Integer, ByVal bLong As Boolean)

		'************************************************************************************************'
		' Purpose: Allows the user to set the type of a given gene for either the long or short case.'
		'************************************************************************************************'
		Dim sStackTrace As String = String.Empty

		Try

			If bLong = True Then
				ReDim Preserve manTypeLong(nNumgenes - 1)
				manTypeLong(n) = CType(nValue, enuGeneType)
			Else
				ReDim Preserve manTypeShort(nNumgenes - 1)
				manTypeShort(n) = CType(nValue, enuGeneType)
			End If

		Catch Except As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStackTrace) 'Firm up error handling with CA Code Analysis'

			LogError(Except, Err.Number, Err.Description, Except.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStackTrace, False)

		End Try

	End Sub

	''' <summary>
	''' Crosses neighbouring pairs from the first mnPopulationSize chromosomes, writes the children
	''' after the first mnNoOfRules slots, mutates, then replaces duplicates.
	''' </summary>
	Public Sub Evolve(ByVal bLong As Boolean, ByVal nGenes As Integer)

		'********************************************************************************************************************'
		' Purpose: This is the guts of the GA which basically does crossover and mutation, then culls and replaces the weak.'
		'********************************************************************************************************************'
		Dim matTemp() As CChromosome
		Dim sStackTrace As String = String.Empty

		Try

			'*******************'
			' Setup the new array.			'
			'*******************'
			ReDim matTemp(mnPopulationSize - 1)
			' Each child gets its own gene array, so writing a child's genes never changes a
			' parent in matPopulation.
			For j As Integer = 0 To mnPopulationSize - 1
				matTemp(j) = New CChromosome
				matTemp(j).Genes = New Integer(nGenes - 1) {}
			Next

			' Random seed. '
			Randomize()

			Dim bCheck As Boolean = True
			Select Case bCheck

				Case False

					'**************************************************'
					' Cross over individual chromosomes. '
					'**************************************************'
					For i As Integer = 0 To CType(mnPopulationSize / 2 - 1, Integer)

						'************************************************************'
						'Select n, the crossover point, which lies somewhere between'
						'the two ends for the length of the chromosomes.					'
						'************************************************************'
						Dim crossOverPoint As Short = CType((Rnd() * (nGenes - 1)) + 0.5, Short)

						'***************************************************************'
						'Switch genes above the crossover point.		'
						'***************************************************************'
						For j As Integer = 0 To nGenes - 1

							If j < crossOverPoint Then

								'Traverse the chromosomes in order.
								matTemp(i).Genes(j) = matPopulation(i).Genes(j)
								matTemp(mnPopulationSize / 2 + i).Genes(j) = matPopulation(CType(mnPopulationSize / 2 + i, Integer)).Genes(j)

							Else

								'Traverse the chromosome soouth-to-north and cross over.
								matTemp(i).Genes(j) = matPopulation(CType(mnPopulationSize / 2 + i, Integer)).Genes(j)
								matTemp(CType(mnPopulationSize / 2 + i, Integer)).Genes(j) = matPopulation(i).Genes(j)

							End If

						Next

					Next

				Case True

					'Now cross over neighboring individuals in the array.
					For i As Integer = 0 To CType(mnPopulationSize / 2 - 1, Integer)

						'The selection of the crossover point is the same...
						Dim crossOverPoint As Short = CType((Rnd() * (nGenes - 1)) + 0.5, Short)

						'Now select genes that are next to each other in the array...
						For j As Integer = 0 To nGenes - 1
							' Genes below the point stay with their own chromosome; from the point
							' on, the pair swaps genes.
							If (j < crossOverPoint) Then
								'Traverse the chromosomes in order....
								matTemp(2 * i).Genes(j) = matPopulation(2 * i).Genes(j)
								matTemp(2 * i + 1).Genes(j) = matPopulation(2 * i + 1).Genes(j)
							Else
								'Traverse the chromosome soouth-to-north....
								matTemp(2 * i).Genes(j) = matPopulation(2 * i + 1).Genes(j)
								matTemp(2 * i + 1).Genes(j) = matPopulation(2 * i).Genes(j)
							End If
						Next

					Next

			End Select

			'**********************************'
			' Copy temp population back over.								'
			'**********************************'
			For i As Integer = 0 To mnPopulationSize - 1
				' Children land at indices mnNoOfRules through mnNoOfRules + mnPopulationSize - 1,
				' so the first mnNoOfRules slots are not overwritten by this copy. The slots
				' receive the matTemp objects themselves.
				matPopulation(i + mnNoOfRules) = matTemp(i)
			Next

			' Handle mutation. '
			For i As Integer = mnNoOfRules To mnPopulationSize + mnNoOfRules - 1

				If (mnMutationRate > (Rnd() * 100)) Then

					' Randomly select a gene that mutates in each individual. '
					Dim selGene As Short = CType((Rnd() * nGenes) - 0.5, Short)
					RandomizeGene(i, selGene, bLong, nGenes)

					'***************************************************************************************'
					' Now reset the flags and members of the chromosome since it has been modified.	'
					'***************************************************************************************'
					matPopulation(i).Reset()
				End If
			Next

			'***************************************'
			' After we mutate - we must check for redundancies.
			'***************************************'
			CheckRedundancies(bLong, nGenes)

		Catch Except As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStackTrace) 'Firm up error handling with CA Code Analysis'

			LogError(Except, Err.Number, Err.Description, Except.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStackTrace, False)

		End Try


	End Sub

	''' <summary>
	''' Scans the whole array, including the first mnNoOfRules slots that the copy in Evolve leaves
	''' in place.
	''' </summary>
	Private Sub CheckRedundancies(ByVal bLong As Boolean, ByVal nGenes As Integer)

		'*******************************************************************************************'
		' Purpose: Checks for the "creation" of identical rules in the population pool and randomizes them.'
		'*******************************************************************************************'
		' Round-robin and check the current list for matches of the current position. '
		For i As Integer = 0 To mnPopulationSize + mnNoOfRules - 2
			' Only the later index j of a matching pair is re-drawn, so the chromosome at index 0
			' is never altered here. With the defaults of 1100 chromosomes, this makes 604,450
			' comparisons per call.
			For j As Integer = i + 1 To mnPopulationSize + mnNoOfRules - 1

				'***********************************************************'
				' If two individuals are identical, the copycat individual	'
				' is randomized and set loose to mingle with the gene pool.	'
				'***********************************************************'
				If matPopulation(i).CompareTo(matPopulation(j)) = True Then
					' All genes are re-drawn, including the don't-care step, so the copy becomes a
					' new random individual rather than a small variation.
					For k As Integer = 0 To nGenes - 1
						RandomizeGene(j, k, bLong, nGenes)
					Next

					' Genes changed, so chromosome must be altered. '
					matPopulation(j).Reset()
				End If
			Next
		Next

	End Sub

End Class
