' Builds, trains, stores and reloads a feed-forward neural network with one or two hidden layers
' and a single linear output, plus per-input grids that rescale raw values before they reach the
' network. A typical training pass reads samples with GetDataSet, builds the grids and rescales
' with RescaleDataSet, samples a subset with ResizeDataSet, randomizes weights with
' InitializeNetwork and then loops PerformBatchTrain or PerformOnlineTrain, both of which call
' RunNetwork for every sample. SaveNetwork writes the weights, grid and per-epoch certainty into
' Jet tables named by a unique ID plus a long or short suffix, and the LoadNetwork overloads read
' them back. The Global, Dynamic and Cluster flags decide which key columns (Symbol, Date,
' Individual) those tables carry and which WHERE filters every query adds, so they must match
' between saving and loading. The size settings (Inputs, HiddenNeurons, HiddenNeuronsTwo,
' ExtraLayer) must be set before any method sizes the weight arrays.
Option Explicit On

Imports OTBase2009.modLocalize
Imports OTBase2009.modOTError
Imports OTBase2009.modMain
Imports OTUtility2009.modUtility
Imports OTUtility2009.modDBUtils

Imports dao

''' <summary>
''' Weights are held with the bias folded in as an extra row: mafWih(i, j) links input i to hidden
''' neuron j, and its row at index Inputs is the bias for each hidden neuron. Likewise mafWhh has a
''' bias row at index HiddenNeurons, and mafWho has a bias entry after the last neuron it reads. The
''' same row layout is used by RunNetwork, both training methods, CheckConvergence and the table
''' rows written by SaveNetworkData.
''' </summary>
<Serializable()> _
Public Class CNeuralNetwork
    Implements Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Raised by PerformOnlineTrain after each of the repeated updates for a sample, carrying that
    ''' sample's zero-based index, so a host sees each index up to ONLINE_TRAINING_ITERS times.
    ''' </summary>
    Public Event OTRun(ByVal lCurrentRecord As Integer)
    ''' <summary>
    ''' Raised once per epoch by PerformBatchTrain with the epoch number and the whole certainty
    ''' array; only entries 1 through that epoch have been filled, entry 0 stays 0.
    ''' </summary>
    Public Event BTRun(ByVal nEpoch As Integer, ByVal afCertainty() As Single)

    ''' <summary>
    ''' Every table name is the caller's unique ID followed by one of these suffixes, so one
    ''' database holds a long and a short copy of each table. The Data tables hold raw samples read
    ''' by GetDataSet and GetDataSetSize; the Certainty (info) tables are the ones whose existence
    ''' marks a side as trained.
    ''' </summary>
    Public Const LONG_DATA_TABLE As String = "_Data-L"
    Public Const SHORT_DATA_TABLE As String = "_Data-S"
    Public Const LONG_INPUTLAYER_TABLE As String = "_Winputhidden-L"
    Public Const SHORT_INPUTLAYER_TABLE As String = "_Winputhidden-S"
    Public Const LONG_HIDDENLAYER_TABLE As String = "_Whiddenhidden-L"
    Public Const SHORT_HIDDENLAYER_TABLE As String = "_Whiddenhidden-S"
    Public Const LONG_OUTPUTLAYER_TABLE As String = "_Whiddenoutput-L"
    Public Const SHORT_OUTPUTLAYER_TABLE As String = "_Whiddenoutput-S"
    Public Const LONG_GRID_TABLE As String = "_Grid-L"
    Public Const SHORT_GRID_TABLE As String = "_Grid-S"
    Public Const LONG_INFO_TABLE As String = "_Certainty-L"
    Public Const SHORT_INFO_TABLE As String = "_Certainty-S"
    ''' <summary>
    ''' Number of consecutive weight updates applied to the same sample in PerformOnlineTrain before
    ''' moving to the next sample.
    ''' </summary>
    Public Const ONLINE_TRAINING_ITERS As Integer = 10
    ''' <summary>
    ''' Grid bounds run from 0 to GRID_POINTS, which gives 101 values per row stored as
    ''' Bound0..Bound100. Point i lies i / GRID_POINTS of the way through the sorted values, so with
    ''' 100 points SamplesOutOfRange counts percent.
    ''' </summary>
    Public Const GRID_POINTS As Integer = 100

    ''' <summary>
    ''' Stored, serialized and exposed through DynamicStep; InitializeSettings defaults it to
    ''' quarterly, and no calculation in this class reads it.
    ''' </summary>
    Public Enum enuDynamicStepType As Integer
        enuDaily = 0
        enuWeekly = 1
        enuMonthly = 2
        enuQuarterly = 3
        enuYearly = 4
        enuBiyearly = 5
    End Enum

    ''' <summary>
    ''' Chooses which key column GetTrainedNets and GetNetArrays collect from the epoch-1 rows of
    ''' the certainty tables: Symbol, Date or Individual.
    ''' </summary>
    Public Enum enuNetworkType As Integer
        enuSymbol = 0
        enuDate = 1
        enuIndividual = 2
    End Enum

    ''' <summary>
    ''' Not read by any code in this class; it is declared here for callers.
    ''' </summary>
    Public Enum enuTargetType As Integer
        enuProfit = 0
        enuAPR = 1
        enuDirection = 2
        enuSignalToNoise = 3
        enuExcursion = 4
        enuWildersRisk = 5
        enuOmniLanguageFormula = 6
        enuRange = 7
        enuNetRange = 8
        enuRangeSignChanges = 9
        enuDirectionChanges = 10
        enuHurstExponent = 11
        enuTickProfit = 12
        enuPositiveTickProfit = 13
    End Enum

    ''' <summary>
    ''' GetNetArrays skips the long tables when this is enuShort and the short tables when it is
    ''' enuLong, so only enuBoth lists trained keys from both sides.
    ''' </summary>
    Public Enum enuTrainFor As Integer
        enuBoth = 0
        enuLong = 1
        enuShort = 2
    End Enum

    ''' <summary>
    ''' Selects both the hidden-neuron activation in Activation and the matching derivative in the
    ''' training methods: 1 - y^2 for tanh and y * (1 - y) for the sigmoid, both written in terms of
    ''' the already activated output y.
    ''' </summary>
    Public Enum enuTransferFunction As Integer
        enuHyperbolicTangent = 0
        enuSigmoid = 1
    End Enum

    ''' <summary>
    ''' When True, a second hidden layer sits between the first hidden layer and the output; this
    ''' switches array shapes, the hidden-hidden table, and every branch in RunNetwork and training.
    ''' </summary>
    Private mbExtraLayer As Boolean
    Private mnTransferFunction As enuTransferFunction
    ''' <summary>
    ''' Number of network inputs; also the index of the bias row in mafWih and of the target row in
    ''' mafGrid and mabPerf.
    ''' </summary>
    Private mnNumInputs As Short
    Private mlNumShorts As Integer
    Private mlNumLongs As Integer
    ''' <summary>
    ''' Grid index used as the low rescaling bound; the high bound is GRID_POINTS minus this value,
    ''' so it must stay below 50 for the low point to sit under the high point.
    ''' </summary>
    Private mnSamplesOutOfRange As Integer
    Private mnNumHiddenNeurons As Short
    Private mnNumHiddenNeuronsTwo As Short
    Private mnNumEpochs As Integer
    ''' <summary>
    ''' Sample cap computed by SetAutomaticSettings and kept for callers; nothing in this class
    ''' enforces it.
    ''' </summary>
    Private mnMaxSamples As Integer
    Private mfLearningRate As Single
    ''' <summary>
    ''' Shape (Inputs, HiddenNeurons - 1): Inputs + 1 rows because the last row holds the hidden
    ''' biases.
    ''' </summary>
    Private mafWih(,) As Single
    ''' <summary>
    ''' Shape (HiddenNeurons, HiddenNeuronsTwo - 1); only allocated when ExtraLayer is set, with the
    ''' last row holding the second-layer biases.
    ''' </summary>
    Private mafWhh(,) As Single
    ''' <summary>
    ''' Output weights, one per neuron of the last hidden layer plus a bias at the final index;
    ''' reallocated to HiddenNeuronsTwo + 1 entries when ExtraLayer is set.
    ''' </summary>
    Private mafWho() As Single
    ''' <summary>
    ''' Activated outputs of the first hidden layer from the most recent RunNetwork call; the
    ''' training methods read these right after calling RunNetwork to compute deltas, so no other
    ''' RunNetwork call may come between.
    ''' </summary>
    Private mafNet() As Single
    ''' <summary>
    ''' Activated outputs of the second hidden layer, filled by RunNetwork only when ExtraLayer is
    ''' set.
    ''' </summary>
    Private mafNet2() As Single
    ''' <summary>
    ''' Rescaling grid: row j for input j holds sorted sample values at each grid point, and row
    ''' Inputs does the same for the target.
    ''' </summary>
    Private mafGrid(,) As Single
    ''' <summary>
    ''' Per grid row, True when Rescale, InvRescale and IsWithinRange should apply the grid, False
    ''' when values pass through unchanged.
    ''' </summary>
    Private mabPerf() As Boolean
    ''' <summary>
    ''' Certainty per epoch, indexed by epoch number starting at 1; set through SetCertainty before
    ''' saving or read from the certainty table by LoadNetwork.
    ''' </summary>
    Private mafCertainty() As Single
    Private mnLastEpoch As Integer
    Private msPath As String
    ''' <summary>
    ''' Stop flag set by Quit or by PerformOnlineTrain on divergence; it is never cleared inside the
    ''' training loops, so once set it also ends later training calls after their first step until
    ''' Quit(False) is called.
    ''' </summary>
    Private mbQuit As Boolean
    Private mnTrainFor As enuTrainFor
    Private mnPrecision As Integer
    Private mbAutomatic As Boolean
    Private mbBackTest As Boolean
    Private mnBarsPriorTo As Integer
    Private mdLastDate As Date
    Private mbGlobal As Boolean
    Private mbDynamic As Boolean
    Private mnDynamicStep As enuDynamicStepType
    Private mbCluster As Boolean
    Private mnNumIndividuals As Integer
    ''' <summary>
    ''' When True, PerformBatchTrain never detects a certainty plateau, so batch training only stops
    ''' on the epoch limit, Quit or divergence.
    ''' </summary>
    Private mbManual As Boolean

    '***************************************************************************
    '** IMPLEMENTATION
    '***************************************************************************
    ''' <summary>
    ''' Sets nothing: the host sets Inputs and the rest, and a learning rate of 0 means 0.05 to
    ''' frmNNRun.
    ''' </summary>
    Public Sub New()
    End Sub

    ' To be added for Serialization flags
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, _
                        ByVal oContext As System.Runtime.Serialization.StreamingContext)
        ' Keys and types must match GetObjectData. The learning rate, Path, hidden activations,
        ' sample counts, Quit and Manual are not stored and start at their defaults. The hidden
        ' activation arrays are sized at the end, so RunNetwork works with the stored weights.
        mafWih = CType(oData.GetValue("mafWih", GetType(Single(,))), Single(,))
        ' Each array comes back as stored; mafWhh may be Nothing for a single-hidden-layer network
        ' since GetObjectData writes whatever reference it holds.
        mafWhh = CType(oData.GetValue("mafWhh", GetType(Single(,))), Single(,))
        mafWho = CType(oData.GetValue("mafWho", GetType(Single())), Single())

        mbExtraLayer = CType(oData.GetValue("mbExtraLayer", GetType(Boolean)), Boolean)

        mnNumInputs = CType(oData.GetValue("mnNumInputs", GetType(Short)), Short)
        mnNumHiddenNeurons = CType(oData.GetValue("mnNumHiddenNeurons", GetType(Short)), Short)
        mnNumHiddenNeuronsTwo = CType(oData.GetValue("mnNumHiddenNeuronsTwo", GetType(Short)), Short)
        mnMaxSamples = CType(oData.GetValue("mnMaxSamples", GetType(Integer)), Integer)
        mabPerf = CType(oData.GetValue("mabPerf", GetType(Boolean())), Boolean())
        mafGrid = CType(oData.GetValue("mafGrid", GetType(Single(,))), Single(,))
        mafCertainty = CType(oData.GetValue("mafCertainty", GetType(Single())), Single())
        mnLastEpoch = CType(oData.GetValue("mnLastEpoch", GetType(Integer)), Integer)
        mbGlobal = CType(oData.GetValue("mbGlobal", GetType(Boolean)), Boolean)
        mbDynamic = CType(oData.GetValue("mbDynamic", GetType(Boolean)), Boolean)
        ' Enum fields were written as Integer, so they are read as Integer and cast back to the
        ' enum type.
        mnDynamicStep = CType(oData.GetValue("mnDynamicStep", GetType(Integer)), enuDynamicStepType)
        mbCluster = CType(oData.GetValue("mbCluster", GetType(Boolean)), Boolean)
        mnNumIndividuals = CType(oData.GetValue("mnNumIndividuals", GetType(Integer)), Integer)
        mnPrecision = CType(oData.GetValue("mnPrecision", GetType(Integer)), Integer)


        mdLastDate = CType(oData.GetValue("mdLastDate", GetType(Date)), Date)
        mnBarsPriorTo = CType(oData.GetValue("mnBarsPriorTo", GetType(Integer)), Integer)
        mbBackTest = CType(oData.GetValue("mbBackTest", GetType(Boolean)), Boolean)
        mbAutomatic = CType(oData.GetValue("mbAutomatic", GetType(Boolean)), Boolean)

        mnTrainFor = CType(oData.GetValue("mnTrainFor", GetType(Integer)), enuTrainFor)
        mnNumEpochs = CType(oData.GetValue("mnNumEpochs", GetType(Integer)), Integer)
        mnTransferFunction = CType(oData.GetValue("mnTransferFunction", GetType(Integer)), enuTransferFunction)
        mnSamplesOutOfRange = CType(oData.GetValue("mnSamplesOutOfRange", GetType(Integer)), Integer)
        ' With HiddenNeuronsTwo at 0, this ReDim to upper bound -1 yields an empty array, which
        ' RunNetwork never touches when ExtraLayer is False.
        ReDim mafNet(mnNumHiddenNeurons - 1)
        ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)
    End Sub

    ' To be added for Serialization 
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
     Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, _
                 ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

        ' Key names and declared types here must match the deserializing constructor exactly, or
        ' GetValue there will throw; a new field must be added in both places.
        oData.AddValue("mafWih", mafWih, GetType(Single(,)))
        oData.AddValue("mafWhh", mafWhh, GetType(Single(,)))
        oData.AddValue("mafWho", mafWho, GetType(Single()))

        oData.AddValue("mbExtraLayer", mbExtraLayer, GetType(Boolean))

        oData.AddValue("mnNumInputs", mnNumInputs, GetType(Short))
        oData.AddValue("mnNumHiddenNeurons", mnNumHiddenNeurons, GetType(Short))
        oData.AddValue("mnNumHiddenNeuronsTwo", mnNumHiddenNeuronsTwo, GetType(Short))
        oData.AddValue("mnMaxSamples", mnMaxSamples, GetType(Integer))
        oData.AddValue("mabPerf", mabPerf, GetType(Boolean()))
        oData.AddValue("mafGrid", mafGrid, GetType(Single(,)))
        oData.AddValue("mafCertainty", mafCertainty, GetType(Single()))
        oData.AddValue("mnLastEpoch", mnLastEpoch, GetType(Integer))
        oData.AddValue("mbGlobal", mbGlobal, GetType(Boolean))
        oData.AddValue("mbDynamic", mbDynamic, GetType(Boolean))
        ' Written with Integer as its declared type so the constructor can read it back as Integer
        ' and cast to the enum.
        oData.AddValue("mnDynamicStep", mnDynamicStep, GetType(Integer))
        oData.AddValue("mbCluster", mbCluster, GetType(Boolean))
        oData.AddValue("mnNumIndividuals", mnNumIndividuals, GetType(Integer))
        oData.AddValue("mnPrecision", mnPrecision, GetType(Integer))

        oData.AddValue("mdLastDate", mdLastDate, GetType(Date))
        oData.AddValue("mnBarsPriorTo", mnBarsPriorTo, GetType(Integer))
        oData.AddValue("mbBackTest", mbBackTest, GetType(Boolean))
        oData.AddValue("mbAutomatic", mbAutomatic, GetType(Boolean))

        oData.AddValue("mnTrainFor", mnTrainFor, GetType(Integer))
        oData.AddValue("mnNumEpochs", mnNumEpochs, GetType(Integer))
        oData.AddValue("mnTransferFunction", mnTransferFunction, GetType(Integer))
        oData.AddValue("mnSamplesOutOfRange", mnSamplesOutOfRange, GetType(Integer))

    End Sub

    ''' <summary>
    ''' Drops the grid, input weights and output weights; RunNetwork tests all three for Nothing and
    ''' then returns its default of 0, and Rescale returns 0 without a grid, so a reset network
    ''' scores everything as 0. The hidden-hidden weights are left as they are.
    ''' </summary>
    Public Sub ResetNetwork()
        Dim sFuncName As String = ""

        Try
            mafGrid = Nothing
            mafWih = Nothing
            mafWho = Nothing
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

#Region "DB Result Table"

    ''' <summary>
    ''' Reads the full weight and grid tables of one side, without any key filter, into DataTables
    ''' that the in-memory LoadNetwork overload then filters per symbol, date or individual. This
    ''' lets a caller load many networks from one read instead of querying per key. Returns False as
    ''' soon as a needed table is missing or empty; the hidden-hidden table is only read when
    ''' ExtraLayer is set. An exception is logged and the function returns its default, False.
    ''' </summary>
    Public Function LoadDataTables(ByVal oConn As OTUtility2009.CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String, _
                                ByRef dtDataWih As DataTable, _
                                ByRef dtDataWhh As DataTable, _
                                ByRef dtDataWho As DataTable, _
                                ByRef dtDataGrid As DataTable _
                                ) As Boolean

        Dim sFuncName As String = ""
        Dim sTable As String

        Try
            sTable = sUniqueID & CType(IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE), String)
            If Not GetDataTable(oConn, sTable, dtDataWih) Then
                Return False
            End If

            ' Without the extra layer dtDataWhh is left untouched, and LoadNetwork ignores it in
            ' that case.
            If mbExtraLayer Then
                sTable = sUniqueID & CType(IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE), String)
                If Not GetDataTable(oConn, sTable, dtDataWhh) Then
                    Return False
                End If
            End If

            sTable = sUniqueID & CType(IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE), String)
            If Not GetDataTable(oConn, sTable, dtDataWho) Then
                Return False
            End If

            sTable = sUniqueID & CType(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE), String)
            If Not GetDataTable(oConn, sTable, dtDataGrid) Then
                Return False
            End If

            Return True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Function

    ''' <summary>
    ''' Fills the weights and grid from DataTables preloaded by LoadDataTables, keeping only rows
    ''' whose key columns match the given symbol, date and individual under the current Global,
    ''' Dynamic and Cluster flags. Matching rows are written in table order, which GetDataTable sets
    ''' by ID, so the nth matching row becomes weight row n. Returns True only when every table read
    ''' contributed at least one row. The certainty array and last epoch are not touched here.
    ''' </summary>
    Public Function LoadNetwork(ByVal dtDataWih As DataTable, _
                                ByVal dtDataWhh As DataTable, _
                                ByVal dtDataWho As DataTable, _
                                ByVal dtDataGrid As DataTable, _
                                ByVal sSymbol As String, _
                                ByVal dDate As Date, _
                                ByVal nIndividual As Integer _
                                ) _
                                        As Boolean
        Dim sFuncName As String = ""

        Dim bOK As Boolean
        Dim bMatch As Boolean
        Dim nNeuronCounter As Integer
        Dim i, N As Integer
        Dim nInputHiddenCounter As Integer
        Dim nHiddenHiddenCounter As Integer
        Dim nHiddenOutputCounter As Integer
        Dim nGridCounter As Integer

        Try
            ' Arrays are sized from the current Inputs and neuron counts, so those settings must
            ' match the stored network; a stored row count beyond these bounds throws and is
            ' logged.
            ReDim mafWih(mnNumInputs, mnNumHiddenNeurons - 1)
            ReDim mafWho(mnNumHiddenNeurons)
            ReDim mafNet(mnNumHiddenNeurons - 1)
            ' The grid gets GRID_POINTS + 2 columns although only columns 0 to GRID_POINTS are
            ' filled from Bound0 to Bound100.
            ReDim mafGrid(mnNumInputs, GRID_POINTS + 1)
            ReDim mabPerf(mnNumInputs)
            If mbExtraLayer Then
                ReDim mafWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
                ReDim mafWho(mnNumHiddenNeuronsTwo)
                ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)
            End If


            'load data from input layer table
            'weights between input and hidden layer
            'the network solution has enough data so far
            'data for current bar must be loaded
            For N = 0 To dtDataWih.Rows.Count - 1
                bMatch = True
                ' A row matches only when every active key equals the request; with Global set and
                ' neither Dynamic nor Cluster, every row matches.
                If Not mbGlobal Then bMatch = (sSymbol = CStr(dtDataWih.Rows(N).Item("Symbol")))
                If mbDynamic Then bMatch = bMatch And (dDate = CDate(dtDataWih.Rows(N)("Date")))
                If mbCluster Then bMatch = bMatch And (nIndividual = CInt(dtDataWih.Rows(N)("Individual")))

                If bMatch Then
                    For nNeuronCounter = 1 To mnNumHiddenNeurons
                        ' The counter starts at its default 0 and only advances on matching rows,
                        ' so rows of other keys leave no gaps in the weight matrix.
                        mafWih(nInputHiddenCounter, nNeuronCounter - 1) = _
                            CSng(dtDataWih.Rows(N).Item("H" & nNeuronCounter))
                    Next

                    nInputHiddenCounter = nInputHiddenCounter + 1
                End If
            Next N

            ' At least one matching input-weight row is required; the later tables are ANDed into
            ' the same flag.
            bOK = (nInputHiddenCounter > 0)

            'weights between hidden layer 1 and hidden layer 2
            If mbExtraLayer Then
                nHiddenHiddenCounter = 0
                For N = 0 To dtDataWhh.Rows.Count - 1
                    bMatch = True
                    If Not mbGlobal Then bMatch = (sSymbol = CStr(dtDataWhh.Rows(N).Item("Symbol")))
                    If mbDynamic Then bMatch = bMatch And (dDate = CDate(dtDataWhh.Rows(N)("Date")))
                    If mbCluster Then bMatch = bMatch And (nIndividual = CInt(dtDataWhh.Rows(N)("Individual")))

                    If bMatch Then
                        For nNeuronCounter = 1 To mnNumHiddenNeuronsTwo
                            mafWhh(nHiddenHiddenCounter, nNeuronCounter - 1) = _
                                CSng(dtDataWhh.Rows(N).Item("H" & nNeuronCounter))
                        Next

                        nHiddenHiddenCounter = nHiddenHiddenCounter + 1
                    End If
                Next N
                bOK = bOK And (nHiddenHiddenCounter > 0)
            End If

            'load data from hidden layer 2 to output
            'weights between hidden layer2 and output
            nHiddenOutputCounter = 0
            For N = 0 To dtDataWho.Rows.Count - 1
                bMatch = True
                If Not mbGlobal Then bMatch = (sSymbol = CStr(dtDataWho.Rows(N).Item("Symbol")))
                If mbDynamic Then bMatch = bMatch And (dDate = CDate(dtDataWho.Rows(N)("Date")))
                If mbCluster Then bMatch = bMatch And (nIndividual = CInt(dtDataWho.Rows(N)("Individual")))

                If bMatch Then
                    ' Each matching OUT row is one output weight, with the bias being the last
                    ' matching row.
                    mafWho(nHiddenOutputCounter) = _
                        CSng(dtDataWho.Rows(N).Item("OUT"))

                    nHiddenOutputCounter = nHiddenOutputCounter + 1
                End If
            Next N
            bOK = bOK And (nHiddenOutputCounter > 0)

            'load grid for linear rescaling
            nGridCounter = 0
            For N = 0 To dtDataGrid.Rows.Count - 1
                bMatch = True
                If Not mbGlobal Then bMatch = (sSymbol = CStr(dtDataGrid.Rows(N).Item("Symbol")))
                If mbDynamic Then bMatch = bMatch And (dDate = CDate(dtDataGrid.Rows(N)("Date")))
                If mbCluster Then bMatch = bMatch And (nIndividual = CInt(dtDataGrid.Rows(N)("Individual")))

                If bMatch Then
                    ' The Perf column is a BIT, so any nonzero value counts as True.
                    mabPerf(nGridCounter) = (CInt(dtDataGrid.Rows(N).Item("Perf")) <> 0)
                    ' Bound0 through Bound100 fill grid columns 0 to GRID_POINTS of the current
                    ' grid row.
                    For i = 0 To GRID_POINTS
                        mafGrid(nGridCounter, i) = _
                            CSng(dtDataGrid.Rows(N).Item("Bound" & i))
                    Next

                    nGridCounter = nGridCounter + 1
                End If
            Next N
            bOK = bOK And (nGridCounter > 0)

            Return bOK
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Function

    ''' <summary>
    ''' Loads one side from the database at Path. Returns False and clears the weights, so
    ''' RunNetwork returns 0, in four cases: that side has no certainty table, the symbol (unless
    ''' Global) or the date (when Dynamic) was never trained, no input weights match, or reading
    ''' them fails.
    ''' </summary>
    Public Function LoadNetwork(ByVal bLong As Boolean, _
                                ByVal sUniqueID As String, _
                                ByVal sSymbol As String, _
                                ByVal dDate As Date, _
                                ByVal nIndividual As Integer _
                                ) _
                                        As Boolean
        ' Opens its own connection to the database at Path, so Path must be set first.
        Dim sFuncName As String = ""
        Dim dtTable As DataTable
        Dim dtHiddenTable As DataTable

        Dim sSql As String
        Dim sTable As String
        Dim bCreateNetwork As Boolean
        Dim bUseNetLong As Boolean, bUseNetShort As Boolean
        Dim bUseDataLong As Boolean, bUseDataShort As Boolean
        Dim nNeuronCounter As Integer
        Dim i, N As Integer
        Dim oConn As OTUtility2009.CADOConnection
        Dim dStartDate As Date
        Dim dEndDate As Date

        Try
            ' Same Jet provider string as every other method in this class; only the Data Source
            ' path differs.
            oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                   "Jet OLEDB:Engine Type=5;" & _
                                   "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                   "Jet OLEDB:Create System Database=False;" & _
                                   "Jet OLEDB:Database Locking Mode=1;" & _
                                   "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                   "Jet OLEDB:Encrypt Database=False;" & _
                                   "Jet OLEDB:Global Bulk Transactions=1;" & _
                                   "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                   "Jet OLEDB:Registry Path=;" & _
                                   "Jet OLEDB:SFP=False;" & _
                                   "Jet OLEDB:System database=;" & _
                                   "Extended Properties=;" & _
                                   "Mode=Share Deny None;" & _
                                   "Persist Security Info=False" & _
                                   ";Data Source=" & msPath)
            oConn.Open()
            ' Only the info-table flags matter here; the data-table flags are filled but unused.
            CheckNetworkExistance(oConn, sUniqueID, bUseNetLong, bUseNetShort, bUseDataLong, bUseDataShort)
            ' A side counts as trained only when its certainty table exists.
            If Not CBool(IIf(bLong, bUseNetLong, bUseNetShort)) Then bCreateNetwork = True
            ' In non-Global mode the symbol must appear among the trained symbols collected from
            ' the certainty tables; Global mode skips this check.
            If Not (mbGlobal OrElse _
                    IsTrainedSymbol(oConn, sUniqueID, sSymbol)) Then _
                        bCreateNetwork = True
            ' In Dynamic mode the requested date must be one of the dates that has an epoch-1
            ' certainty row.
            If mbDynamic AndAlso Not IsTrainedDate(oConn, sUniqueID, dDate) Then bCreateNetwork = True
            If bCreateNetwork Then
                ResetNetwork()
                oConn.Close()
                oConn.Dispose()
                Return False
            End If

            ' AddWhereStatement ignores the start date when its last argument is False and matches
            ' Date exactly against dDate, so this start value has no effect on these queries.
            dStartDate = #1/1/1970#
            dEndDate = dDate
            ' An error inside this block clears the partly read weights, and the method closes the
            ' connection and returns False.
            Try
                sTable = sUniqueID & CType(IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE), String)
                sSql = "SELECT * FROM [" & sTable & "]"
                ' The WHERE clause picks the single stored network for this symbol, date and
                ' individual, and ORDER BY ID keeps input rows in input order with the bias row
                ' last.
                sSql = sSql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
                sSql = sSql & " ORDER BY ID ASC"
                dtTable = oConn.GetDataTable(sSql, sTable)
                If dtTable Is Nothing OrElse _
                   (dtTable.Rows.Count = 0) Then
                    ResetNetwork()
                    If dtTable IsNot Nothing Then dtTable.Dispose()
                    dtTable = Nothing
                    oConn.Close()
                    oConn.Dispose()
                    Return False
                End If

                ' Sizing happens only after the input table is known to have rows, so a failed
                ' lookup leaves the arrays Nothing rather than zero-filled.
                ReDim mafWih(mnNumInputs, mnNumHiddenNeurons - 1)
                ReDim mafWho(mnNumHiddenNeurons)
                ReDim mafNet(mnNumHiddenNeurons - 1)
                ReDim mafGrid(mnNumInputs, GRID_POINTS + 1)
                ReDim mabPerf(mnNumInputs)
                If mbExtraLayer Then
                    ReDim mafWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
                    ReDim mafWho(mnNumHiddenNeuronsTwo)
                    ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)
                End If


                'load data from input layer table
                'weights between input and hidden layer
                'the network solution has enough data so far
                'data for current bar must be loaded
                For N = 0 To dtTable.Rows.Count - 1
                    For nNeuronCounter = 1 To mnNumHiddenNeurons
                        ' Row N is written to weight row N, so N runs from 0 for the first input
                        ' to Inputs for the bias row.
                        mafWih(N, nNeuronCounter - 1) = _
                            CSng(dtTable.Rows(N).Item("H" & nNeuronCounter))
                    Next
                Next N
                dtTable.Dispose()
                dtTable = Nothing

                'weights between hidden layer 1 and hidden layer 2
                If mbExtraLayer Then
                    sTable = sUniqueID & CType(IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE), String)
                    sSql = "SELECT * FROM [" & sTable & "]"
                    sSql = sSql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
                    sSql = sSql & " ORDER BY ID ASC"
                    dtHiddenTable = oConn.GetDataTable(sSql, sTable)
                    If dtHiddenTable Is Nothing Then
                        oConn.Close()
                        oConn.Dispose()
                        Return False
                    End If

                    ' Hidden-hidden rows go to mafWhh in ID order, with row HiddenNeurons holding
                    ' the second-layer biases.
                    For N = 0 To dtHiddenTable.Rows.Count - 1
                        For nNeuronCounter = 1 To mnNumHiddenNeuronsTwo
                            mafWhh(N, nNeuronCounter - 1) = _
                                CSng(dtHiddenTable.Rows(N).Item("H" & nNeuronCounter))
                        Next
                    Next N
                    dtHiddenTable.Dispose()
                    dtHiddenTable = Nothing
                End If

                'load data from hidden layer 2 to output
                'weights between hidden layer2 and output
                sTable = sUniqueID & CType(IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE), String)
                sSql = "SELECT * FROM [" & sTable & "]"
                sSql = sSql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
                sSql = sSql & " ORDER BY ID ASC"
                dtTable = oConn.GetDataTable(sSql, sTable)
                If dtTable Is Nothing Then
                    oConn.Close()
                    oConn.Dispose()
                    Return False
                End If

                ' Output rows are stored with IDs 0 to the neuron count, so the last row read is
                ' the output bias.
                For N = 0 To dtTable.Rows.Count - 1
                    mafWho(N) = _
                        CSng(dtTable.Rows(N).Item("OUT"))
                Next N
                dtTable.Dispose()
                dtTable = Nothing

                'load grid for linear rescaling
                sTable = sUniqueID & CType(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE), String)
                sSql = "SELECT * FROM [" & sTable & "]"
                sSql = sSql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
                sSql = sSql & " ORDER BY ID ASC"
                dtTable = oConn.GetDataTable(sSql, sTable)
                If dtTable Is Nothing Then
                    oConn.Close()
                    oConn.Dispose()
                    Return False
                End If

                For N = 0 To dtTable.Rows.Count - 1
                    ' One grid row per input, then one for the target, matching the rows written
                    ' by SaveNetworkData.
                    mabPerf(N) = (CInt(dtTable.Rows(N).Item("Perf")) <> 0)
                    For i = 0 To GRID_POINTS
                        mafGrid(N, i) = _
                            CSng(dtTable.Rows(N).Item("Bound" & i))
                    Next
                Next N
                dtTable.Dispose()
                dtTable = Nothing

                'load epochs and certainty level
                sTable = sUniqueID & CType(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE), String)
                sSql = "SELECT * FROM [" & sTable & "]"
                sSql = sSql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
                sSql = sSql & " ORDER BY Epoch DESC"
                ' Starting at -1 means an empty certainty result makes the ReDim below create an
                ' empty array.
                mnLastEpoch = -1
                dtTable = oConn.GetDataTable(sSql, sTable)
                If dtTable Is Nothing Then
                    oConn.Close()
                    oConn.Dispose()
                    Return False
                End If
                If dtTable.Rows.Count > 0 Then
                    ' Because of ORDER BY Epoch DESC the first row carries the highest epoch,
                    ' which sizes the certainty array.
                    mnLastEpoch = CInt(dtTable.Rows(0).Item("Epoch"))
                End If

                ReDim mafCertainty(mnLastEpoch)
                For N = 0 To dtTable.Rows.Count - 1
                    ' Certainty is placed by its epoch number, so index 0 stays 0 since
                    ' SaveNetworkData writes epochs from 1 upward.
                    mafCertainty(CInt(dtTable.Rows(N).Item("Epoch"))) = _
                        CSng(dtTable.Rows(N).Item("Certainty"))
                Next N
                dtTable.Dispose()
                dtTable = Nothing
            Catch
                ResetNetwork()
                bCreateNetwork = True
            End Try

            oConn.Close()
            oConn.Dispose()

            Return Not bCreateNetwork
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Function

    ''' <summary>
    ''' Reads the whole table ordered by ID; an empty table is treated like a missing one, disposing
    ''' it and returning Nothing through dtData.
    ''' </summary>
    Private Function GetDataTable(ByVal oConn As OTUtility2009.CADOConnection, _
                            ByVal sTable As String, _
                            ByRef dtData As DataTable _
                            ) As Boolean

        Dim sSql As String

        sSql = "SELECT * FROM [" & sTable & "]"
        sSql = sSql & " ORDER BY ID ASC"
        dtData = oConn.GetDataTable(sSql, sTable)
        If dtData Is Nothing OrElse _
           (dtData.Rows.Count = 0) Then
            If dtData IsNot Nothing Then dtData.Dispose()
            dtData = Nothing
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes the current weights, grid and certainty of one side for the given key values into the
    ''' database at Path, creating any missing tables first. Nothing is written when
    ''' CheckConvergence finds NaN weights or missing arrays. Existing tables are kept and new rows
    ''' are inserted into them, so the key columns chosen by Global, Dynamic and Cluster are what
    ''' separate networks stored in the same table.
    ''' </summary>
    Public Sub SaveNetwork(ByVal bLong As Boolean, _
                           ByVal sUniqueID As String, _
                           ByVal sSymbol As String, _
                           ByVal dEndDate As Date, _
                           ByVal nIndividual As Integer _
                           )
        Dim sFuncName As String = ""
        Dim oConn As OTUtility2009.CADOConnection

        Try
            If Not CheckConvergence() Then Exit Sub

            oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                   "Jet OLEDB:Engine Type=5;" & _
                                   "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                   "Jet OLEDB:Create System Database=False;" & _
                                   "Jet OLEDB:Database Locking Mode=1;" & _
                                   "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                   "Jet OLEDB:Encrypt Database=False;" & _
                                   "Jet OLEDB:Global Bulk Transactions=1;" & _
                                   "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                   "Jet OLEDB:Registry Path=;" & _
                                   "Jet OLEDB:SFP=False;" & _
                                   "Jet OLEDB:System database=;" & _
                                   "Extended Properties=;" & _
                                   "Mode=Share Deny None;" & _
                                   "Persist Security Info=False" & _
                                   ";Data Source=" & msPath)
            oConn.Open()
            ' Tables must exist before the inserts; each Create method returns at once when its
            ' table is already there.
            CreateAllTables(oConn, bLong, sUniqueID)
            SaveNetworkData(oConn, bLong, sUniqueID, sSymbol, dEndDate, nIndividual)
            oConn.Close()
            oConn.Dispose()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Drops the five trained-network tables of one side if present; the sample Data table is left
    ''' alone.
    ''' </summary>
    Private Sub DeleteAllTables(ByVal oConn As OTUtility2009.CADOConnection, _
                                ByVal bLong As Boolean, _
                                ByVal sUniqueID As String _
                                )
        Dim sName As String
        Dim bExists As Boolean

        sName = sUniqueID & CType(IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE), String)
        bExists = oConn.TableExists(sName)
        If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sName & "]")

        sName = sUniqueID & CType(IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE), String)
        bExists = oConn.TableExists(sName)
        If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sName & "]")

        sName = sUniqueID & CType(IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE), String)
        bExists = oConn.TableExists(sName)
        If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sName & "]")

        sName = sUniqueID & CType(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE), String)
        bExists = oConn.TableExists(sName)
        If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sName & "]")

        sName = sUniqueID & CType(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE), String)
        bExists = oConn.TableExists(sName)
        If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sName & "]")
    End Sub

    ''' <summary>
    ''' Creates whichever of the five tables of one side are missing; the hidden-hidden table is
    ''' only created when ExtraLayer is set. Column sets come from the current Global, Dynamic and
    ''' Cluster flags, so those flags must be set before the first save.
    ''' </summary>
    Public Sub CreateAllTables(ByVal oConn As OTUtility2009.CADOConnection, _
                               ByVal bLong As Boolean, _
                               ByVal sUniqueID As String _
                               )
        Dim sFuncName As String = ""

        Try
            CreateInputLayerTable(oConn, bLong, sUniqueID)
            CreateHiddenLayerTable(oConn, bLong, sUniqueID)
            CreateOutputLayerTable(oConn, bLong, sUniqueID)
            CreateGridTable(oConn, bLong, sUniqueID)
            CreateInfoTable(oConn, bLong, sUniqueID)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the text that follows "[ID] INT " or "[Epoch] INT " in a CREATE TABLE. With only
    ''' Global set it gives "PRIMARY KEY NOT NULL", making the ID column alone the key. With Global
    ''' off and Dynamic on it gives " NOT NULL, [SYMBOL] TEXT(255) NOT NULL, [DATE] DATE NOT NULL",
    ''' and CreateConstraint then adds the composite key.
    ''' </summary>
    Private Function CreateNecessaryFields() As String
        Dim sRet As String

        ' sRet starts as Nothing, and string concatenation treats Nothing as empty, so the other
        ' cases begin with " NOT NULL".
        If mbGlobal And Not mbDynamic And Not mbCluster Then sRet = "PRIMARY KEY"
        sRet = sRet & " NOT NULL"
        If Not mbGlobal Then sRet = sRet & ", [SYMBOL] TEXT(255) NOT NULL"
        If mbDynamic Then sRet = sRet & ", [DATE] DATE NOT NULL"
        If mbCluster Then sRet = sRet & ", [INDIVIDUAL] INT NOT NULL"

        Return sRet
    End Function

    ''' <summary>
    ''' Builds the key values for an INSERT in the same order as the key columns from
    ''' CreateNecessaryFields: symbol, then date, then individual, each followed by ", " so the data
    ''' values can be appended directly. For example, non-Global with Cluster and individual 3 gives
    ''' the quoted symbol, a comma, then "3, ".
    ''' </summary>
    Private Function AddNecessaryFields(ByVal sSymbol As String, _
                                        ByVal dEndDate As Date, _
                                        ByVal nIndividual As Integer) As String
        Dim sRet As String

        sRet = ""
        ' The symbol is passed through SQLFixup before being placed inside single quotes.
        If Not mbGlobal Then sRet = sRet & "'" & SQLFixup(sSymbol) & "', "
        ' Jet date literals are wrapped in # signs, with the date formatted by DateFormatToUS.
        If mbDynamic Then sRet = sRet & "#" & _
                                 DateFormatToUS(dEndDate) & _
                                 "#, "
        If mbCluster Then sRet = sRet & nIndividual & ", "

        Return sRet
    End Function

    ''' <summary>
    ''' Adds a composite primary key made of the table's first column plus every active key column.
    ''' For example, with Global off and Dynamic on it issues PRIMARY KEY ([ID], [SYMBOL], [DATE]).
    ''' </summary>
    Private Sub CreateConstraint(ByVal oConn As OTUtility2009.CADOConnection, _
                                 ByVal sTable As String, _
                                 ByVal sFirstField As String, _
                                 ByVal sConstraint As String)
        Dim sSql As String

        ' With only Global set, CreateNecessaryFields has already made the first column the
        ' primary key inline, so no constraint is added.
        If mbGlobal And Not mbDynamic And Not mbCluster Then Exit Sub

        sSql = "ALTER TABLE [" & sTable & _
               "] ADD CONSTRAINT " & sConstraint & " PRIMARY KEY ([" & sFirstField & "]"
        If Not mbGlobal Then sSql = sSql & ", [SYMBOL]"
        If mbDynamic Then sSql = sSql & ", [DATE]"
        If mbCluster Then sSql = sSql & ", [INDIVIDUAL]"
        sSql = sSql & ")"
        oConn.ExecuteNonQuery(sSql)
    End Sub

    ''' <summary>
    ''' One row per input plus one bias row, each with H1 to HiddenNeurons weight columns; the
    ''' column count is fixed when the table is created, so changing HiddenNeurons later needs the
    ''' table dropped first.
    ''' </summary>
    Private Sub CreateInputLayerTable(ByVal oConn As OTUtility2009.CADOConnection, _
                                      ByVal bLong As Boolean, _
                                      ByVal sUniqueID As String)
        Dim sTable As String
        Dim sSql As String
        Dim nNeuronCounter As Short

        sTable = sUniqueID & CType(IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE), String)
        If oConn.TableExists(sTable) Then Exit Sub

        sSql = "CREATE TABLE [" & sTable & "] ([ID] INT " & _
               CreateNecessaryFields()
        ' Column Hn holds the weight to hidden neuron n - 1, which is how both LoadNetwork
        ' overloads read it back.
        For nNeuronCounter = 1 To mnNumHiddenNeurons
            sSql = sSql & ", [H" & nNeuronCounter & "] FLOAT NOT NULL"
        Next
        sSql = sSql & ")"
        oConn.ExecuteNonQuery(sSql)

        CreateConstraint(oConn, sTable, "ID", "Network")
    End Sub

    Private Sub CreateHiddenLayerTable(ByVal oConn As OTUtility2009.CADOConnection, _
                                       ByVal bLong As Boolean, _
                                       ByVal sUniqueID As String)
        Dim sTable As String
        Dim sSql As String
        Dim nNeuronCounter As Short

        ' Only a two-hidden-layer network has this table; LoadNetwork also only reads it when
        ' ExtraLayer is set.
        If mbExtraLayer Then
            sTable = sUniqueID & CType(IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE), String)
            If Not oConn.TableExists(sTable) Then

                sSql = "CREATE TABLE [" & sTable & "] ([ID] INT " & _
                       CreateNecessaryFields()
                ' Columns H1 to HiddenNeuronsTwo, one per second-layer neuron; rows are
                ' first-layer neurons plus a bias row.
                For nNeuronCounter = 1 To mnNumHiddenNeuronsTwo
                    sSql = sSql & ", [H" & nNeuronCounter & _
                           "] FLOAT NOT NULL"
                Next
                sSql = sSql & ")"
                oConn.ExecuteNonQuery(sSql)

                CreateConstraint(oConn, sTable, "ID", "Network")
            End If
        End If
    End Sub

    ''' <summary>
    ''' One OUT column; rows are the last hidden layer's neurons plus a final bias row.
    ''' </summary>
    Private Sub CreateOutputLayerTable(ByVal oConn As OTUtility2009.CADOConnection, _
                                       ByVal bLong As Boolean, _
                                       ByVal sUniqueID As String)
        Dim sTable As String
        Dim sSql As String

        sTable = sUniqueID & CType(IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE), String)
        If oConn.TableExists(sTable) Then Exit Sub

        sSql = "CREATE TABLE [" & sTable & "] ([ID] INT " & _
               CreateNecessaryFields()
        sSql = sSql & ", [OUT] FLOAT NOT NULL)"
        oConn.ExecuteNonQuery(sSql)

        CreateConstraint(oConn, sTable, "ID", "Network")
    End Sub

    ''' <summary>
    ''' Creates the grid table with a Perf flag and the columns Bound0 to Bound100, so GRID_POINTS +
    ''' 1 values per row. Unlike the other Create methods it is public and logs its own errors.
    ''' </summary>
    Public Sub CreateGridTable(ByVal oConn As OTUtility2009.CADOConnection, _
                               ByVal bLong As Boolean, _
                               ByVal sUniqueID As String)
        Dim sFuncName As String = ""

        Dim sTable As String
        Dim sSql As String
        Dim nGridCounter As Short

        Try
            sTable = sUniqueID & CType(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE), String)
            If oConn.TableExists(sTable) Then Exit Sub

            sSql = "CREATE TABLE [" & sTable & "] ([ID] INT " & _
                   CreateNecessaryFields()
            ' Each column is added with a trailing ", " so the loop needs no special case for the
            ' last one.
            sSql = sSql & ", [Perf] BIT NOT NULL, "
            For nGridCounter = 0 To GRID_POINTS
                sSql = sSql & "[Bound" & nGridCounter & "] FLOAT NOT NULL, "
            Next
            ' The final ", " is cut off before closing the column list.
            sSql = sSql.Substring(0, sSql.Length - 2) & ")"
            oConn.ExecuteNonQuery(sSql)

            CreateConstraint(oConn, sTable, "ID", "Bounds")
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Keyed on Epoch rather than ID, holding one Certainty value per epoch and key combination.
    ''' </summary>
    Private Sub CreateInfoTable(ByVal oConn As OTUtility2009.CADOConnection, _
                                ByVal bLong As Boolean, _
                                ByVal sUniqueID As String)
        Dim sTable As String
        Dim sSql As String

        sTable = sUniqueID & CType(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE), String)
        If oConn.TableExists(sTable) Then Exit Sub

        sSql = "CREATE TABLE [" & sTable & "] ([Epoch] INT " & _
               CreateNecessaryFields()
        sSql = sSql & ", [Certainty] FLOAT NOT NULL)"
        oConn.ExecuteNonQuery(sSql)

        CreateConstraint(oConn, sTable, "Epoch", "Info")
    End Sub

    ''' <summary>
    ''' Inserts one row per weight row, output weight, grid row and epoch for the given key values.
    ''' The ID written for each row is its array index, which both LoadNetwork overloads rely on
    ''' through ORDER BY ID. Rows go one INSERT at a time through the open connection passed in.
    ''' </summary>
    Private Sub SaveNetworkData(ByVal oConn As OTUtility2009.CADOConnection, _
                                ByVal bLong As Boolean, _
                                ByVal sUniqueID As String, _
                                ByVal sSymbol As String, _
                                ByVal dEndDate As Date, _
                                ByVal nIndividual As Integer)
        Dim i As Integer, j As Integer
        Dim nNeuronCounter As Short
        Dim sSql As String
        Dim sFields As String

        ' Runs to Inputs inclusive, so the last row written is the bias row.
        For i = 0 To mnNumInputs
            ' For example, with 2 inputs, 3 hidden neurons and Global off, the first row is "0,
            ' 'symbol', w00, w01, w02" once the trailing separator is removed.
            sFields = OTUtility2009.modDBUtils.NumericToUS(i) & ", " & _
                            AddNecessaryFields(sSymbol, _
                                               dEndDate, _
                                               nIndividual)
            For j = 0 To mnNumHiddenNeurons - 1
                sFields = sFields & OTUtility2009.modDBUtils.NumericToUS(mafWih(i, j)) & ", "
            Next
            ' Drops the trailing ", " left by the weight loop.
            sFields = sFields.Substring(0, sFields.Length - 2)
            sSql = "INSERT INTO [" & sUniqueID & CType(IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE), String)
            sSql = sSql & "] VALUES(" & sFields & ")"
            oConn.ExecuteNonQuery(sSql)
        Next

        If mbExtraLayer Then
            ' Rows 0 to HiddenNeurons, the last being the second-layer bias row.
            For i = 0 To mnNumHiddenNeurons
                sFields = OTUtility2009.modDBUtils.NumericToUS(i) & ", " & _
                                AddNecessaryFields(sSymbol, _
                                                   dEndDate, _
                                                   nIndividual)
                For j = 0 To mnNumHiddenNeuronsTwo - 1
                    sFields = sFields & OTUtility2009.modDBUtils.NumericToUS(mafWhh(i, j)) & ", "
                Next
                sFields = sFields.Substring(0, sFields.Length - 2)
                sSql = "INSERT INTO [" & sUniqueID & CType(IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE), String)
                sSql = sSql & "] VALUES(" & sFields & ")"
                oConn.ExecuteNonQuery(sSql)
            Next

            ' The output loop below runs to this count inclusive, writing one weight per neuron of
            ' the last hidden layer plus the bias.
            nNeuronCounter = mnNumHiddenNeuronsTwo
        Else
            nNeuronCounter = mnNumHiddenNeurons
        End If

        For j = 0 To nNeuronCounter
            sSql = "INSERT INTO [" & sUniqueID & CType(IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE), String)
            sFields = OTUtility2009.modDBUtils.NumericToUS(j) & ", " & _
                            AddNecessaryFields(sSymbol, _
                                               dEndDate, _
                                               nIndividual)
            sFields = sFields & OTUtility2009.modDBUtils.NumericToUS(mafWho(j))
            sSql = sSql & "] VALUES(" & sFields & ")"
            oConn.ExecuteNonQuery(sSql)
        Next

        For j = 0 To mnNumInputs
            sFields = OTUtility2009.modDBUtils.NumericToUS(j) & ", " & _
                            AddNecessaryFields(sSymbol, _
                                               dEndDate, _
                                               nIndividual)
            ' The Boolean is concatenated as its text form, "True" or "False", which the BIT
            ' column receives.
            sFields = sFields & mabPerf(j) & ", "
            For i = 0 To GRID_POINTS
                sFields = sFields & OTUtility2009.modDBUtils.NumericToUS(mafGrid(j, i)) & ", "
            Next
            sFields = sFields.Substring(0, sFields.Length - 2)
            sSql = "INSERT INTO [" & sUniqueID & CType(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE), String)
            sSql = sSql & "] VALUES(" & sFields & ")"
            oConn.ExecuteNonQuery(sSql)
        Next

        ' Epoch rows start at 1, matching how PerformBatchTrain fills the certainty array; with a
        ' last epoch of 0 no certainty rows are written.
        For j = 1 To mnLastEpoch
            sSql = "INSERT INTO [" & sUniqueID & CType(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE), String)
            sFields = OTUtility2009.modDBUtils.NumericToUS(j) & ", " & _
                            AddNecessaryFields(sSymbol, _
                                               dEndDate, _
                                               nIndividual)
            ' Any negative certainty is stored as exactly -1, the value GetNetworkInfo reads back
            ' as "did not converge". For example, -37.5 is saved as -1.
            sFields = sFields & OTUtility2009.modDBUtils.NumericToUS(CType(IIf(mafCertainty(j) < 0, -1, mafCertainty(j)), Single))
            sSql = sSql & "] VALUES(" & sFields & ")"
            oConn.ExecuteNonQuery(sSql)
        Next
    End Sub

    ''' <summary>
    ''' Removes the stored results of both sides; with bResume True only the sample Data tables are
    ''' dropped.
    ''' </summary>
    Public Shared Sub DeleteResults(ByVal sPath As String, ByVal sUniqueID As String, ByVal bResume As Boolean)
        Dim sFuncName As String = ""

        Try
            DeleteNetwork(sPath, sUniqueID, True, bResume)
            DeleteNetwork(sPath, sUniqueID, False, bResume)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Always drops the sample Data table of the given side; unless bResume is set it also drops
    ''' the grid, weight and certainty tables. Each DROP is guarded by TableExists, so missing
    ''' tables are skipped.
    ''' </summary>
    Public Shared Sub DeleteNetwork(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal bResume As Boolean)
        Dim sFuncName As String = ""

        Dim sTable As String
        Dim bExists As Boolean
        Dim oConn As OTUtility2009.CADOConnection

        Try
            oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                   "Jet OLEDB:Engine Type=5;" & _
                                   "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                   "Jet OLEDB:Create System Database=False;" & _
                                   "Jet OLEDB:Database Locking Mode=1;" & _
                                   "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                   "Jet OLEDB:Encrypt Database=False;" & _
                                   "Jet OLEDB:Global Bulk Transactions=1;" & _
                                   "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                   "Jet OLEDB:Registry Path=;" & _
                                   "Jet OLEDB:SFP=False;" & _
                                   "Jet OLEDB:System database=;" & _
                                   "Extended Properties=;" & _
                                   "Mode=Share Deny None;" & _
                                   "Persist Security Info=False" & _
                                   ";Data Source=" & sPath)
            oConn.Open()

            sTable = sUniqueID & CType(IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE), String)
            bExists = oConn.TableExists(sTable)
            If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

            If Not bResume Then
                sTable = sUniqueID & CType(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE), String)
                bExists = oConn.TableExists(sTable)
                If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

                sTable = sUniqueID & CType(IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE), String)
                bExists = oConn.TableExists(sTable)
                If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

                sTable = sUniqueID & CType(IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE), String)
                bExists = oConn.TableExists(sTable)
                If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

                sTable = sUniqueID & CType(IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE), String)
                bExists = oConn.TableExists(sTable)
                If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

                sTable = sUniqueID & CType(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE), String)
                bExists = oConn.TableExists(sTable)
                If bExists Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
            End If

            oConn.Close()
            oConn.Dispose()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Sub

    ''' <summary>
    ''' A side counts as a trained network when its certainty table exists, and as having data when
    ''' its Data table exists; no rows are checked.
    ''' </summary>
    Public Sub CheckNetworkExistance(ByVal oConn As OTUtility2009.CADOConnection, _
                                     ByVal sUniqueID As String, _
                                     ByRef bLongNet As Boolean, _
                                     ByRef bShortNet As Boolean, _
                                     ByRef bLongData As Boolean, _
                                     ByRef bShortData As Boolean _
                                     )
        Dim sFuncName As String = ""

        Try
            bLongNet = oConn.TableExists(sUniqueID & LONG_INFO_TABLE)
            bShortNet = oConn.TableExists(sUniqueID & SHORT_INFO_TABLE)
            bLongData = oConn.TableExists(sUniqueID & LONG_DATA_TABLE)
            bShortData = oConn.TableExists(sUniqueID & SHORT_DATA_TABLE)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the human-readable summaries for the long and short networks: when each was trained,
    ''' epoch count, final certainty, sample counts and a breakeven score. Epoch and certainty come
    ''' from the last certainty row for the key; sample counts and the date range come from the
    ''' settings store opened with CIni. When oLongNN or oShortNN is given, that instance is loaded
    ''' and used to compute the score, which changes its state.
    ''' </summary>
    Public Sub GetNetworkInfo(ByVal sPath As String, _
                           ByVal sUniqueID As String, _
                           ByVal sSymbol As String, _
                           ByVal dDate As Date, _
                           ByVal nIndividual As Integer, _
                           ByRef bLong As Boolean, _
                           ByRef bShort As Boolean, _
                           ByRef sResultLong As String, _
                           ByRef sResultShort As String, _
                           ByVal oLongNN As CNeuralNetwork, _
                           ByVal oShortNN As CNeuralNetwork _
                           )
        Dim sFuncName As String = ""
        Dim oConn As OTUtility2009.CADOConnection
        Dim dStartDate, dEndDate As Date
        Dim fLongCertainty, fShortCertainty As Single
        Dim nLongIterations, nShortIterations As Integer
        Dim nLongScore, nShortScore As Integer
        Dim oDB As Database, oIni As OTUtility2009.CIni
        Dim nSamplesLong, nSamplesShort As Integer

        Try
            oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                   "Jet OLEDB:Engine Type=5;" & _
                                   "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                   "Jet OLEDB:Create System Database=False;" & _
                                   "Jet OLEDB:Database Locking Mode=1;" & _
                                   "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                   "Jet OLEDB:Encrypt Database=False;" & _
                                   "Jet OLEDB:Global Bulk Transactions=1;" & _
                                   "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                   "Jet OLEDB:Registry Path=;" & _
                                   "Jet OLEDB:SFP=False;" & _
                                   "Jet OLEDB:System database=;" & _
                                   "Extended Properties=;" & _
                                   "Mode=Share Deny None;" & _
                                   "Persist Security Info=False" & _
                                   ";Data Source=" & sPath)
            oConn.Open()
            ' Existence of the certainty tables decides which side gets a summary; the connection
            ' is closed straight away because later reads open their own.
            bLong = oConn.TableExists(sUniqueID & LONG_INFO_TABLE)
            bShort = oConn.TableExists(sUniqueID & SHORT_INFO_TABLE)
            oConn.Close()
            oConn.Dispose()

            If Not bLong And Not bShort Then
                sResultLong = TL("No networks for this NN Score block were trained yet.")
                Exit Sub
            End If

            ' Fills the epoch count and certainty from the last row in epoch order; when no rows
            ' match they stay at 0.
            If bLong Then GetFinalCertainty(sPath, sUniqueID, True, sSymbol, dDate, nIndividual, nLongIterations, fLongCertainty)
            If bShort Then GetFinalCertainty(sPath, sUniqueID, False, sSymbol, dDate, nIndividual, nShortIterations, fShortCertainty)
            oIni = New OTUtility2009.CIni(sPath, sUniqueID)
            ' The table definition's LastUpdated time through DAO is what is reported as the
            ' training time.
            oDB = goDBEngine.OpenDatabase(sPath, False, True)
            If bLong Then
                sResultLong = TL("A neural network for longs was trained on " & _
                                oDB.TableDefs(sUniqueID & LONG_INPUTLAYER_TABLE).LastUpdated) & ". " & vbCrLf

                ' SaveNetworkData stores negative certainty as -1, so this text comparison
                ' identifies networks whose final certainty was negative.
                If CStr(fLongCertainty) = "-1" Then
                    sResultLong = sResultLong & TL("The training process did not converge. " & vbCrLf & vbCrLf)
                ElseIf mbGlobal OrElse _
                       (Not sSymbol Is Nothing AndAlso _
                       sSymbol.Length > 0) Then

                    sResultLong = sResultLong & _
                                  TL("Number of epochs: ") & nLongIterations & ". " & vbCrLf & _
                                  TL("Final certainty: ") & fLongCertainty & " %. " & vbCrLf

                    If mbGlobal Then
                        nSamplesLong = oIni.LoadData("Samples", "NumLong", 0)
                        If nSamplesLong > 0 Then sResultLong = sResultLong & _
                            TL("Number of collected samples: ") & nSamplesLong & ". " & vbCrLf
                    End If
                    If Not (oLongNN Is Nothing) Then
                        oLongNN.Path = sPath
                        ' The return value is not checked; a failed load clears the grid, so
                        ' Rescale below gives 0 and the score reads 0.
                        oLongNN.LoadNetwork(True, sUniqueID, sSymbol, dDate, nIndividual)
                        ' The score is the raw value 0 mapped through the target grid row, times
                        ' 100. For example, with target bounds -2 and 6 the result is (0 + 2) / 8
                        ' = 0.25, giving 25.
                        nLongScore = CInt(oLongNN.Rescale(0, oLongNN.Inputs) * 100)
                        sResultLong = sResultLong & "Breakeven Score: " & nLongScore & ". " & vbCrLf
                    End If
                End If
            End If

            If bShort Then
                sResultShort = TL("A neural network for shorts was trained on " & _
                                    oDB.TableDefs(sUniqueID & SHORT_INPUTLAYER_TABLE).LastUpdated) & ". " & vbCrLf

                If CStr(fShortCertainty) = "-1" Then
                    sResultShort = sResultShort & TL("The training process did not converge. " & vbCrLf & vbCrLf)
                ElseIf mbGlobal OrElse _
                       (Not sSymbol Is Nothing AndAlso _
                       sSymbol.Length > 0) Then

                    sResultShort = sResultShort & TL("Number of epochs: ") & nShortIterations & ". " & vbCrLf & _
                                   TL("Final certainty: ") & fShortCertainty & " %. " & vbCrLf

                    If mbGlobal Then
                        nSamplesShort = oIni.LoadData("Samples", "NumShort", 0)
                        If nSamplesShort > 0 Then sResultShort = sResultShort & _
                            TL("Number of collected samples: ") & nSamplesShort & ". " & vbCrLf
                    End If
                    If Not (oShortNN Is Nothing) Then
                        oShortNN.Path = sPath
                        oShortNN.LoadNetwork(False, sUniqueID, sSymbol, dDate, nIndividual)
                        nShortScore = CInt(oShortNN.Rescale(0, oShortNN.Inputs) * 100)
                        sResultShort = sResultShort & "Breakeven Score: " & nShortScore & ". " & vbCrLf
                    End If
                End If
            End If

            oDB.Close()

            If Not bLong And Not bShort Then
                sResultLong = TL("No networks for this NN Score block were trained yet.")
            Else
                ' The defaults are chosen so that missing keys fail the check below: a start of
                ' today is not earlier than today, and an end at the base date is not later than
                ' it.
                dStartDate = oIni.LoadData("Samples", "StartDate", Today)
                dEndDate = oIni.LoadData("Samples", "EndDate", #1/1/1970#)

                If Not mbDynamic AndAlso dStartDate < Today AndAlso _
                   dEndDate > #1/1/1970# Then
                    sResultLong = sResultLong & vbCrLf & _
                                  "Data Collection Date Range: " & dStartDate & " to " & dEndDate & "." & vbCrLf & vbCrLf
                    ' When there is no long text, five blank lines are put before the date range.
                    If Not bLong Then sResultLong = vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & sResultLong
                End If
            End If
            oIni.Dispose()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns through nCount and fCertainty the epoch and certainty of the last row when rows are
    ''' read in ascending epoch order, so the highest epoch for this key wins. If the query gives no
    ''' rows both outputs keep their incoming values.
    ''' </summary>
    Private Sub GetFinalCertainty(ByVal sPath As String, _
                                  ByVal sUniqueID As String, _
                                  ByVal bLong As Boolean, _
                                  ByVal sSymbol As String, _
                                  ByVal dDate As Date, _
                                  ByVal nIndividual As Integer, _
                                  ByRef nCount As Integer, _
                                  ByRef fCertainty As Single)
        Dim dStartDate As Date
        Dim dtTable As DataTable
        Dim sTable As String
        Dim i As Integer
        Dim sSql As String
        Dim oConn As OTUtility2009.CADOConnection

        dStartDate = #1/1/1970#

        oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                               "Jet OLEDB:Engine Type=5;" & _
                               "Jet OLEDB:Compact Without Replica Repair=False;" & _
                               "Jet OLEDB:Create System Database=False;" & _
                               "Jet OLEDB:Database Locking Mode=1;" & _
                               "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                               "Jet OLEDB:Encrypt Database=False;" & _
                               "Jet OLEDB:Global Bulk Transactions=1;" & _
                               "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                               "Jet OLEDB:Registry Path=;" & _
                               "Jet OLEDB:SFP=False;" & _
                               "Jet OLEDB:System database=;" & _
                               "Extended Properties=;" & _
                               "Mode=Share Deny None;" & _
                               "Persist Security Info=False" & _
                               ";Data Source=" & sPath)
        oConn.Open()

        If bLong Then
            sTable = sUniqueID & LONG_INFO_TABLE
        Else
            sTable = sUniqueID & SHORT_INFO_TABLE
        End If

        sSql = "SELECT * FROM [" & sTable & "]"
        ' The start date is ignored by AddWhereStatement here; the date filter is an exact match
        ' on dDate when Dynamic is set.
        sSql = sSql & AddWhereStatement(sSymbol, dStartDate, dDate, nIndividual, False)
        sSql = sSql & " ORDER BY Epoch ASC"
        dtTable = oConn.GetDataTable(sSql, sTable)
        If Not dtTable Is Nothing Then
            If dtTable.Rows.Count = 0 Then
                bLong = False
            Else
                For i = 0 To dtTable.Rows.Count - 1
                    nCount = CInt(dtTable.Rows(i).Item("Epoch"))
                    fCertainty = CSng(dtTable.Rows(i).Item("Certainty"))
                Next
            End If

            dtTable.Dispose()
            dtTable = Nothing
        End If

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing
    End Sub

    ''' <summary>
    ''' Linear search through the union of symbols trained on either side; returns False when
    ''' nothing is trained or on error.
    ''' </summary>
    Public Function IsTrainedSymbol(ByVal oConn As OTUtility2009.CADOConnection, _
                                    ByVal sUniqueID As String, _
                                    ByVal sSymbol As String) As Boolean
        Dim sFuncName As String = ""

        Dim asSymbols() As String = Nothing
        Dim sSym As String

        Try
            If GetTrainedNets(oConn, sUniqueID, enuNetworkType.enuSymbol, asSymbols, Nothing, Nothing) Then
                For Each sSym In asSymbols
                    If sSym = sSymbol Then Return True
                Next
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' Same search as IsTrainedSymbol but over trained dates; dates must match exactly, including
    ''' any time part.
    ''' </summary>
    Private Function IsTrainedDate(ByVal oConn As OTUtility2009.CADOConnection, _
                                   ByVal sUniqueID As String, _
                                    ByVal dDate As Date) As Boolean

        Dim adDates() As Date = Nothing
        Dim dThisDate As Date

        If GetTrainedNets(oConn, sUniqueID, enuNetworkType.enuDate, Nothing, adDates, Nothing) Then
            For Each dThisDate In adDates
                If dThisDate = dDate Then Return True
            Next
        End If
    End Function


    ''' <summary>
    ''' Collects the distinct symbols, dates or individuals that have a trained network on either
    ''' side and returns them through the matching ByRef array; the other two arrays are left as
    ''' passed in. Returns False when neither side has a certainty table or the chosen list is empty
    ''' on both sides. The lists are read from the database at Path, not through oConn, which is
    ''' only used to test table existence.
    ''' </summary>
    Public Function GetTrainedNets(ByVal oConn As OTUtility2009.CADOConnection, _
                                   ByVal sUniqueID As String, _
                                   ByVal nNetworkType As enuNetworkType, _
                                   ByRef asSymbols() As String, _
                                   ByRef adDates() As Date, _
                                   ByRef anIndividuals() As Integer _
                                   ) As Boolean
        Dim sFuncName As String = ""

        Dim bUseNetLong As Boolean, bUseNetShort As Boolean
        Dim bUseDataLong As Boolean, bUseDataShort As Boolean

        Dim dDate As Date
        Dim sSymbol As String
        Dim nIndividual As Integer
        Dim i As Integer

        Try
            Dim asSymbolsLong() As String = Nothing, asSymbolsShort() As String = Nothing
            Dim adDatesLong() As Date = Nothing, adDatesShort() As Date = Nothing
            Dim anIndividualsLong() As Integer = Nothing, anIndividualsShort() As Integer = Nothing
            asSymbols = Nothing

            CheckNetworkExistance(oConn, sUniqueID, bUseNetLong, bUseNetShort, bUseDataLong, bUseDataShort)

            If Not (bUseNetLong Or bUseNetShort) Then Return False
            If bUseNetLong Then GetNetArrays(msPath, sUniqueID, True, nNetworkType, asSymbolsLong, adDatesLong, anIndividualsLong)
            If bUseNetShort Then GetNetArrays(msPath, sUniqueID, False, nNetworkType, asSymbolsShort, adDatesShort, anIndividualsShort)

            ' Long and short lists are merged without duplicates: for example, long {A, B} and
            ' short {B, C} give {A, B, C}, with short-only entries appended in their own order.
            Select Case nNetworkType
                Case enuNetworkType.enuDate
                    If adDatesLong Is Nothing AndAlso adDatesShort Is Nothing Then Return False
                    If adDatesShort Is Nothing Then adDates = adDatesLong : Exit Select
                    If adDatesLong Is Nothing Then adDates = adDatesShort : Exit Select

                    adDates = adDatesLong
                    For Each dDate In adDatesShort
                        i = UBound(adDates)
                        If Array.IndexOf(adDates, dDate) < 0 Then
                            ' ReDim Preserve creates a new array, so growing the merged list never
                            ' changes adDatesLong.
                            ReDim Preserve adDates(i + 1)
                            adDates(i + 1) = dDate
                        End If
                    Next

                Case enuNetworkType.enuSymbol
                    If asSymbolsLong Is Nothing AndAlso asSymbolsShort Is Nothing Then Return False
                    If asSymbolsShort Is Nothing Then asSymbols = asSymbolsLong : Exit Select
                    If asSymbolsLong Is Nothing Then asSymbols = asSymbolsShort : Exit Select

                    asSymbols = asSymbolsLong
                    For Each sSymbol In asSymbolsShort
                        i = UBound(asSymbols)
                        If Array.IndexOf(asSymbols, sSymbol) < 0 Then
                            ReDim Preserve asSymbols(i + 1)
                            asSymbols(i + 1) = sSymbol
                        End If
                    Next

                Case enuNetworkType.enuIndividual
                    If anIndividualsLong Is Nothing AndAlso anIndividualsShort Is Nothing Then Return False
                    If anIndividualsShort Is Nothing Then anIndividuals = anIndividualsLong : Exit Select
                    If anIndividualsLong Is Nothing Then anIndividuals = anIndividualsShort : Exit Select

                    anIndividuals = anIndividualsLong
                    For Each nIndividual In anIndividualsShort
                        i = UBound(anIndividuals)
                        If Array.IndexOf(anIndividuals, nIndividual) < 0 Then
                            ReDim Preserve anIndividuals(i + 1)
                            anIndividuals(i + 1) = nIndividual
                        End If
                    Next
            End Select

            Return True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Function

    ''' <summary>
    ''' Lists the distinct key values of one side from its certainty table, returning them in
    ''' ascending order through the ByRef array chosen by nNetworkType. The arrays stay as passed
    ''' when the side is skipped or the query returns Nothing.
    ''' </summary>
    Private Sub GetNetArrays(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal nNetworkType As enuNetworkType, _
                                ByRef asSymbols() As String, ByRef adDates() As Date, ByRef anIndividuals() As Integer)

        Dim nCount As Integer
        Dim i As Integer
        Dim dDate As Date
        Dim dtDataTable As DataTable
        Dim sTable, sSql As String
        Dim oConn As OTUtility2009.CADOConnection
        Dim sSymbol As String
        Dim nIndividual As Integer

        oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                               "Jet OLEDB:Engine Type=5;" & _
                               "Jet OLEDB:Compact Without Replica Repair=False;" & _
                               "Jet OLEDB:Create System Database=False;" & _
                               "Jet OLEDB:Database Locking Mode=1;" & _
                               "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                               "Jet OLEDB:Encrypt Database=False;" & _
                               "Jet OLEDB:Global Bulk Transactions=1;" & _
                               "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                               "Jet OLEDB:Registry Path=;" & _
                               "Jet OLEDB:SFP=False;" & _
                               "Jet OLEDB:System database=;" & _
                               "Extended Properties=;" & _
                               "Mode=Share Deny None;" & _
                               "Persist Security Info=False" & _
                               ";Data Source=" & sPath)

        ' A side excluded by TrainFor returns before the connection is opened.
        If CType(IIf(bLong, (mnTrainFor = enuTrainFor.enuShort), (mnTrainFor = enuTrainFor.enuLong)), Boolean) Then Exit Sub

        oConn.Open()

        sTable = sUniqueID & CType(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE), String)
        ' Every saved network writes an epoch-1 certainty row, so filtering on Epoch = 1 yields
        ' one row per stored key combination.
        sSql = "SELECT * FROM [" & sTable & "] WHERE Epoch = 1"
        ' The ORDER BY clause is built piece by piece; with Global off and both Dynamic and
        ' Cluster on it becomes " ORDER BY Symbol ASC, Date ASC, Individual ASC".
        If Not mbGlobal Then sSql = sSql & " ORDER BY Symbol ASC"
        If mbDynamic Then sSql = sSql & CType(IIf(mbGlobal, " ORDER BY ", ", "), String) & "Date ASC"
        If mbCluster Then sSql = sSql & CType(IIf(mbGlobal And Not mbDynamic, " ORDER BY ", ", "), String) & "Individual ASC"
        dtDataTable = oConn.GetDataTable(sSql, sTable)
        If dtDataTable Is Nothing Then
            oConn.Close()
            oConn.Dispose()
            Exit Sub
        End If

        For i = 0 To dtDataTable.Rows.Count - 1
            Select Case nNetworkType
                Case enuNetworkType.enuDate
                    dDate = CDate(dtDataTable.Rows(i).Item("Date"))
                    ' A value already present is skipped, so each key appears once even when it
                    ' has rows for several other key values.
                    If Not adDates Is Nothing AndAlso _
                       Array.IndexOf(adDates, dDate) >= 0 Then Continue For
                    ' nCount is the next free slot; ReDim Preserve grows the array by one each
                    ' time a new value is added.
                    ReDim Preserve adDates(nCount)
                    adDates(nCount) = dDate
                    nCount = nCount + 1

                Case enuNetworkType.enuSymbol
                    sSymbol = CStr(dtDataTable.Rows(i).Item("Symbol"))
                    If Not asSymbols Is Nothing AndAlso _
                       Array.IndexOf(asSymbols, sSymbol) >= 0 Then Continue For
                    ReDim Preserve asSymbols(nCount)
                    asSymbols(nCount) = sSymbol
                    nCount = nCount + 1

                Case enuNetworkType.enuIndividual
                    nIndividual = CInt(dtDataTable.Rows(i).Item("Individual"))
                    If Not anIndividuals Is Nothing AndAlso _
                       Array.IndexOf(anIndividuals, nIndividual) >= 0 Then Continue For
                    ReDim Preserve anIndividuals(nCount)
                    anIndividuals(nCount) = nIndividual
                    nCount = nCount + 1
            End Select
        Next

        dtDataTable.Dispose()
        dtDataTable = Nothing

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing
    End Sub

    ''' <summary>
    ''' Fills the long and short certainty histories for one key, each array sized to its highest
    ''' epoch and filled from index 1. A side with only one epoch, or none, leaves its array
    ''' untouched. Both counts are 0 when neither certainty table exists.
    ''' </summary>
    Public Sub GetCertainty(ByVal sPath As String, ByVal sUniqueID As String, ByVal bGlobal As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, ByRef nLongIterations As Integer, ByRef afCertaintyLong() As Single, ByRef nShortIterations As Integer, ByRef afCertaintyShort() As Single)
        Dim sFuncName As String = ""

        Dim oConn As OTUtility2009.CADOConnection

        Try
            oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                   "Jet OLEDB:Engine Type=5;" & _
                                   "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                   "Jet OLEDB:Create System Database=False;" & _
                                   "Jet OLEDB:Database Locking Mode=1;" & _
                                   "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                   "Jet OLEDB:Encrypt Database=False;" & _
                                   "Jet OLEDB:Global Bulk Transactions=1;" & _
                                   "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                   "Jet OLEDB:Registry Path=;" & _
                                   "Jet OLEDB:SFP=False;" & _
                                   "Jet OLEDB:System database=;" & _
                                   "Extended Properties=;" & _
                                   "Mode=Share Deny None;" & _
                                   "Persist Security Info=False" & _
                                   ";Data Source=" & sPath)

            oConn.Open()

            If oConn.TableExists(sUniqueID & LONG_INFO_TABLE) Or _
               oConn.TableExists(sUniqueID & SHORT_INFO_TABLE) Then

                nLongIterations = GetNoOfIterations(sPath, sUniqueID, True, sSymbol, dDate, nIndividual)
                ' A history is only fetched when more than one epoch exists.
                If nLongIterations > 1 Then
                    ReDim afCertaintyLong(nLongIterations)
                    GetInfo(sPath, sUniqueID, True, sSymbol, dDate, nIndividual, afCertaintyLong)
                End If

                nShortIterations = GetNoOfIterations(sPath, sUniqueID, False, sSymbol, dDate, nIndividual)
                If nShortIterations > 1 Then
                    ReDim afCertaintyShort(nShortIterations)
                    GetInfo(sPath, sUniqueID, False, sSymbol, dDate, nIndividual, afCertaintyShort)
                End If
            Else
                nLongIterations = 0
                nShortIterations = 0
            End If

            oConn.Close()
            oConn.Dispose()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the highest epoch stored for the key, taken from the last row in ascending order; 0
    ''' when the table is missing, the query returns Nothing or no row matches.
    ''' </summary>
    Public Function GetNoOfIterations(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer) As Integer
        Dim sFuncName As String = ""

        Dim bExists As Boolean
        Dim dtTable As DataTable
        Dim sTable, sSql As String
        Dim oConn As OTUtility2009.CADOConnection
        Dim i As Integer, nCount As Integer
        Dim dStartDate As Date

        Try
            oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                   "Jet OLEDB:Engine Type=5;" & _
                                   "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                   "Jet OLEDB:Create System Database=False;" & _
                                   "Jet OLEDB:Database Locking Mode=1;" & _
                                   "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                   "Jet OLEDB:Encrypt Database=False;" & _
                                   "Jet OLEDB:Global Bulk Transactions=1;" & _
                                   "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                   "Jet OLEDB:Registry Path=;" & _
                                   "Jet OLEDB:SFP=False;" & _
                                   "Jet OLEDB:System database=;" & _
                                   "Extended Properties=;" & _
                                   "Mode=Share Deny None;" & _
                                   "Persist Security Info=False" & _
                                   ";Data Source=" & sPath)
            oConn.Open()

            sTable = sUniqueID & CType(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE), String)
            bExists = oConn.TableExists(sTable)
            dStartDate = #1/1/1970#
            If bExists Then
                sSql = "SELECT * FROM [" & sTable & "]"
                sSql = sSql & AddWhereStatement(sSymbol, dStartDate, dDate, nIndividual, False)
                sSql = sSql & " ORDER BY Epoch ASC"
                dtTable = oConn.GetDataTable(sSql, sTable)
                If dtTable Is Nothing Then
                    oConn.Close()
                    oConn.Dispose()
                    Return 0
                End If
                For i = 0 To dtTable.Rows.Count - 1
                    nCount = CInt(dtTable.Rows(i).Item("Epoch"))
                Next
                dtTable.Dispose()
                dtTable = Nothing
            Else
                nCount = 0
            End If

            oConn.Close()
            oConn.Dispose()

            Return nCount
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes certainty values into afCertainty by row position starting at index 1, not by the
    ''' stored epoch number; that matches because epochs are saved as 1, 2, 3 and so on. The caller
    ''' must size the array to at least the row count, as GetCertainty does with the highest epoch.
    ''' </summary>
    Public Sub GetInfo(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, ByRef afCertainty() As Single)
        Dim sFuncName As String = ""

        Dim i As Integer
        Dim dtTable As DataTable
        Dim sTable, sSql As String
        Dim oConn As OTUtility2009.CADOConnection
        Dim dStartDate As Date

        Try
            oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                   "Jet OLEDB:Engine Type=5;" & _
                                   "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                   "Jet OLEDB:Create System Database=False;" & _
                                   "Jet OLEDB:Database Locking Mode=1;" & _
                                   "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                   "Jet OLEDB:Encrypt Database=False;" & _
                                   "Jet OLEDB:Global Bulk Transactions=1;" & _
                                   "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                   "Jet OLEDB:Registry Path=;" & _
                                   "Jet OLEDB:SFP=False;" & _
                                   "Jet OLEDB:System database=;" & _
                                   "Extended Properties=;" & _
                                   "Mode=Share Deny None;" & _
                                   "Persist Security Info=False" & _
                                   ";Data Source=" & sPath)

            dStartDate = #1/1/1970#

            oConn.Open()

            sTable = sUniqueID & CType(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE), String)
            sSql = "SELECT * FROM [" & sTable & "]"
            sSql = sSql & AddWhereStatement(sSymbol, dStartDate, dDate, nIndividual, False)
            sSql = sSql & " ORDER BY Epoch ASC"
            dtTable = oConn.GetDataTable(sSql, sTable)
            If dtTable Is Nothing Then
                oConn.Close()
                oConn.Dispose()
                Exit Sub
            End If
            For i = 0 To dtTable.Rows.Count - 1
                afCertainty(i + 1) = CSng(dtTable.Rows(i).Item("Certainty"))
            Next
            dtTable.Dispose()
            dtTable = Nothing

            oConn.Close()
            oConn.Dispose()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Sets the run options to their defaults and then derives the sizes; Inputs must already be
    ''' set, since SetAutomaticSettings computes from it.
    ''' </summary>
    Public Sub InitializeSettings()
        Dim sFuncName As String = ""

        Try
            mbAutomatic = True
            mbGlobal = False
            mbDynamic = False
            mnDynamicStep = enuDynamicStepType.enuQuarterly

            mnTrainFor = enuTrainFor.enuBoth
            mbBackTest = True
            mdLastDate = Today()
            mnBarsPriorTo = 1000
            SetAutomaticSettings()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Derives a single-hidden-layer topology from Inputs. Hidden neurons are 1.5 times the inputs,
    ''' converted to Short with round-half-to-even: 10 inputs give 15, 3 inputs give 4.5 and so 4, 5
    ''' inputs give 8. The sample cap is five times the weights into the hidden layer, for example 5
    ''' * 15 * 11 = 825, with a floor of 500.
    ''' </summary>
    Public Sub SetAutomaticSettings()
        Dim sFuncName As String = ""

        Try
            mnNumHiddenNeurons = CType(1.5 * mnNumInputs, Short)
            mnNumHiddenNeuronsTwo = 0
            mbExtraLayer = False
            mnMaxSamples = 5 * mnNumHiddenNeurons * (mnNumInputs + 1)
            If mnMaxSamples < 500 Then mnMaxSamples = 500
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Allocates and randomizes all weights, including biases, uniformly in [-1, 1) from Rnd;
    ''' Randomize seeds it from the timer so each call starts differently. The grid is not touched,
    ''' so RunNetwork still returns 0 until RescaleDataSet or LoadNetwork has supplied one; that
    ''' must happen before training.
    ''' </summary>
    Public Sub InitializeNetwork()
        Dim sFuncName As String = ""

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        Try
            ReDim mafWih(Me.mnNumInputs, mnNumHiddenNeurons - 1)
            ReDim mafWho(Me.mnNumHiddenNeurons)
            ReDim mafNet(mnNumHiddenNeurons - 1)

            Randomize()
            For i = 0 To mnNumInputs
                For j = 0 To mnNumHiddenNeurons - 1
                    mafWih(i, j) = (Rnd() * 2) - 1
                Next j
            Next i

            If mbExtraLayer Then
                ReDim mafWhh(Me.mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
                ' With the extra layer the output weights are reallocated to read from the second
                ' hidden layer, replacing the array allocated above.
                ReDim mafWho(Me.mnNumHiddenNeuronsTwo)
                ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)
                For j = 0 To mnNumHiddenNeurons
                    For k = 0 To mnNumHiddenNeuronsTwo - 1
                        mafWhh(j, k) = (Rnd() * 2) - 1
                    Next
                Next

                For k = 0 To mnNumHiddenNeuronsTwo
                    mafWho(k) = (Rnd() * 2) - 1
                Next
            Else
                For j = 0 To mnNumHiddenNeurons
                    mafWho(j) = (Rnd() * 2) - 1
                Next j
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the input or output weights are missing or when any weight's text form is
    ''' "NaN", which the training loops treat as divergence. On an exception, such as missing
    ''' second-layer weights with ExtraLayer set, the error is logged and the function returns
    ''' False.
    ''' </summary>
    Public Function CheckConvergence() As Boolean
        Dim sFuncName As String = ""

        Dim j As Integer
        Dim k As Integer, l As Integer
        Dim m As Integer, n As Integer
        Dim o As Integer

        Try
            If mafWih Is Nothing Or mafWho Is Nothing Then Return False

            ' Includes the bias row at index Inputs.
            For j = 0 To Me.mnNumInputs
                For k = 0 To Me.mnNumHiddenNeurons - 1
                    If CStr(mafWih(j, k)) = "NaN" Then Return False
                Next
            Next

            If mbExtraLayer Then
                For m = 0 To Me.mnNumHiddenNeurons
                    For n = 0 To Me.mnNumHiddenNeuronsTwo - 1
                        If CStr(mafWhh(m, n)) = "NaN" Then Return False
                    Next
                Next

                For o = 0 To Me.mnNumHiddenNeuronsTwo
                    If CStr(mafWho(o)) = "NaN" Then Return False
                Next
            Else
                For l = 0 To Me.mnNumHiddenNeurons
                    If CStr(mafWho(l)) = "NaN" Then Return False
                Next
            End If

            Return True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function


    ''' <summary>
    ''' Trains one sample at a time, applying ONLINE_TRAINING_ITERS updates per sample in data-set
    ''' order. Returns True when Quit was requested or the weights diverged; after all samples it
    ''' falls off the end and returns the default False. The data set must have at least
    ''' afTarget.Length rows and Inputs columns.
    ''' </summary>
    Public Function PerformOnlineTrain(ByVal afDataSet(,) As Single, ByVal afTarget() As Single) As Boolean
        Dim sFuncName As String = ""
        Dim afInputs() As Single
        Dim fTarget As Single
        Dim i As Integer, j As Integer

        Try
            ReDim afInputs(Me.mnNumInputs - 1)
            ' The process queue is paused for the whole loop, and the Finally block resumes it
            ' even when an error is thrown.
            goProcess.PauseQueue(True)

            Try
                For i = 0 To afTarget.Length - 1
                    For j = 0 To Me.mnNumInputs - 1
                        afInputs(j) = afDataSet(i, j)
                    Next
                    fTarget = afTarget(i)

                    For j = 1 To ONLINE_TRAINING_ITERS
                        ' Divergence is checked before every update; NaN weights set the quit flag
                        ' so that this and later training calls stop.
                        If Me.CheckConvergence() Then
                            OnlineTrain(afInputs, fTarget)
                            RaiseEvent OTRun(i)
                        Else
                            Me.mbQuit = True
                            Exit For
                        End If
                    Next

                    If Me.mbQuit Then Return True

                    ' Lets the host handle events between samples, which is where a Quit call can
                    ' arrive.
                    goProcess.DoEvents(True)
                Next
            Finally
                goProcess.PauseQueue(False)
            End Try
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' One gradient step for a single sample. The error is target minus network output; the output
    ''' weights move by rate times the last hidden activation times the error, and hidden deltas are
    ''' the error carried back through the output weights times the activation derivative. Steps
    ''' into the hidden layers are divided by that layer's neuron count. For example, with rate
    ''' 0.05, error 0.2 and an activation of 0.5, the output weight rises by 0.005.
    ''' </summary>
    Public Sub OnlineTrain(ByVal afInputs() As Single, ByVal fTarget As Single)
        Dim sFuncName As String = ""

        Dim afDeltaIH() As Single
        Dim i As Integer, j As Integer, k As Integer
        Dim fError As Single
        Dim afDeltaHHTwo() As Single

        Try
            ReDim afDeltaIH(mnNumHiddenNeurons - 1)
            If mbExtraLayer Then
                ReDim afDeltaHHTwo(mnNumHiddenNeuronsTwo - 1)
                ' RunNetwork must run first: it refreshes mafNet and mafNet2, which every delta
                ' below reads.
                fError = fTarget - Me.RunNetwork(afInputs)
                For i = 0 To mnNumHiddenNeuronsTwo - 1
                    Select Case Me.mnTransferFunction
                        Case enuTransferFunction.enuHyperbolicTangent
                            ' Tanh derivative written through the activated value: 1 - y^2.
                            afDeltaHHTwo(i) = CType(((1 - (mafNet2(i) ^ 2)) * (mafWho(i) * fError)), Single)
                        Case enuTransferFunction.enuSigmoid
                            afDeltaHHTwo(i) = (mafNet2(i) * (1 - mafNet2(i))) * (mafWho(i) * fError)
                    End Select
                Next

                ' afDeltaIH was freshly zeroed by the ReDim above, so each first-layer delta is
                ' the sum over all second-layer neurons.
                For i = 0 To mnNumHiddenNeurons - 1
                    For j = 0 To mnNumHiddenNeuronsTwo - 1
                        Select Case Me.mnTransferFunction
                            Case enuTransferFunction.enuHyperbolicTangent
                                afDeltaIH(i) = CType(afDeltaIH(i) + _
                                               ((1 - (mafNet(i) ^ 2)) * (mafWhh(i, j) * afDeltaHHTwo(j))), Single)
                            Case enuTransferFunction.enuSigmoid
                                afDeltaIH(i) = afDeltaIH(i) + _
                                               ((mafNet(i) * (1 - mafNet(i))) * (mafWhh(i, j) * afDeltaHHTwo(j)))
                        End Select
                    Next
                Next

                ' Second anti-chain learning rule (Online version)
                mafWho(mnNumHiddenNeuronsTwo) = mafWho(mnNumHiddenNeuronsTwo) + (mfLearningRate * 1 * fError)
                ' All deltas were computed before any weight changed, so the updates here do not
                ' feed into each other within this step.
                For j = 0 To mnNumHiddenNeuronsTwo - 1
                    mafWho(j) = mafWho(j) + (mfLearningRate * mafNet2(j) * fError)
                    mafWhh(mnNumHiddenNeurons, j) = mafWhh(mnNumHiddenNeurons, j) + _
                                         (mfLearningRate * 1 * afDeltaHHTwo(j) / mnNumHiddenNeuronsTwo)
                Next j

                ' First anti-chain learning rule (Online version)
                For i = 0 To mnNumHiddenNeurons - 1
                    For j = 0 To mnNumHiddenNeuronsTwo - 1
                        mafWhh(i, j) = mafWhh(i, j) + (mfLearningRate * mafNet(i) * afDeltaHHTwo(j) / mnNumHiddenNeuronsTwo)
                    Next j
                    ' The bias of each first-layer neuron sees a constant input of 1.
                    mafWih(mnNumInputs, i) = mafWih(mnNumInputs, i) + (mfLearningRate * 1 * afDeltaIH(i) / mnNumHiddenNeurons)
                Next i

                ' The bias row at index Inputs is updated above, so this loop only covers the real
                ' inputs.
                For j = 0 To mnNumInputs - 1
                    For k = 0 To mnNumHiddenNeurons - 1
                        mafWih(j, k) = mafWih(j, k) + (mfLearningRate * afInputs(j) * afDeltaIH(k) / mnNumHiddenNeurons)
                    Next k
                Next j
            Else
                ' Single-hidden-layer case: the same rule with the output weights feeding the
                ' first layer's deltas directly.
                fError = fTarget - Me.RunNetwork(afInputs)

                ' Backpropagate to get deltas
                For i = 0 To mnNumHiddenNeurons - 1
                    Select Case Me.mnTransferFunction
                        Case enuTransferFunction.enuHyperbolicTangent
                            afDeltaIH(i) = CType(((1 - (mafNet(i) ^ 2)) * (mafWho(i) * fError)), Single)
                        Case enuTransferFunction.enuSigmoid
                            afDeltaIH(i) = (mafNet(i) * (1 - mafNet(i))) * (mafWho(i) * fError)
                    End Select
                Next

                ' Second anti-chain learning rule (Online version)
                mafWho(mnNumHiddenNeurons) = mafWho(mnNumHiddenNeurons) + (mfLearningRate * 1 * fError)
                ' Each output weight moves by rate times activation times error, and each hidden
                ' bias by its delta scaled by the hidden count.
                For i = 0 To mnNumHiddenNeurons - 1
                    mafWho(i) = mafWho(i) + (mfLearningRate * mafNet(i) * fError)
                    mafWih(mnNumInputs, i) = mafWih(mnNumInputs, i) + _
                                             (mfLearningRate * 1 * afDeltaIH(i) / mnNumHiddenNeurons)
                Next i

                ' First anti-chain learning rule (Online version)
                For j = 0 To mnNumInputs - 1
                    For k = 0 To mnNumHiddenNeurons - 1
                        mafWih(j, k) = mafWih(j, k) + (mfLearningRate * afInputs(j) * afDeltaIH(k) / mnNumHiddenNeurons)
                    Next k
                Next j
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs whole-batch epochs until the epoch limit, a plateau, Quit or divergence. After each
    ''' epoch certainty is 100 * (1 - SSE / sum of squared targets), rounded to Precision digits:
    ''' SSE 2 against a sum of 8 gives 75. It is negative when the error exceeds the targets'
    ''' energy. Epochs must be at least 1 so the first epoch index fits the certainty array. Returns
    ''' True on Quit or divergence, otherwise the default False.
    ''' </summary>
    Public Function PerformBatchTrain(ByVal afDataSet(,) As Single, ByVal afTarget() As Single, ByRef afCertainty() As Single, ByRef nLastEpoch As Integer, ByVal bCheckConvergence As Boolean) As Boolean
        Dim sFuncName As String = ""

        Dim bTrainAgain As Boolean
        Dim bNoChange As Boolean
        Dim nEpochCount As Integer
        Dim afInput() As Single
        Dim fTarget As Single
        Dim fOutput As Single
        Dim i As Integer, j As Integer
        Dim fOverallError As Single
        Dim fSquareOfTotals As Single

        Try
            ' Indexed by epoch number from 1 to Epochs; index 0 stays 0.
            ReDim afCertainty(mnNumEpochs)
            ReDim afInput(Me.mnNumInputs - 1)

            Do
                nEpochCount = nEpochCount + 1
                fOverallError = 0
                fSquareOfTotals = 0

                ' Weights are updated first, so the certainty below measures the network after
                ' this epoch's step.
                Call BatchTrain(afDataSet, afTarget)

                For i = 0 To afTarget.Length - 1
                    For j = 0 To Me.mnNumInputs - 1
                        afInput(j) = afDataSet(i, j)
                    Next j
                    fTarget = afTarget(i)
                    ' Evaluated on the same samples used for training.
                    fOutput = Me.RunNetwork(afInput)
                    fOverallError += (fTarget - fOutput) ^ 2
                    fSquareOfTotals += fTarget ^ 2
                Next i

                afCertainty(nEpochCount) = CSng(Math.Round(100 * (1 - (fOverallError / fSquareOfTotals)), mnPrecision))
                RaiseEvent BTRun(nEpochCount, afCertainty)

                ' A plateau is three equal rounded certainties in a row; with Precision 0, for
                ' example, 71, 71, 71 stops training once convergence checks are on.
                If (nEpochCount > 2) And Not mbManual Then
                    bNoChange = ((afCertainty(nEpochCount) = afCertainty(nEpochCount - 1)) And _
                                 (afCertainty(nEpochCount - 1) = afCertainty(nEpochCount - 2)))
                End If

                If bCheckConvergence Then
                    ' The loop continues only while the epoch count is below the limit, so
                    ' nEpochCount never passes the last index of afCertainty.
                    bTrainAgain = (nEpochCount < mnNumEpochs) And _
                                                        Not bNoChange And _
                                                        Not mbQuit And _
                                                        Me.CheckConvergence()
                Else
                    bTrainAgain = (nEpochCount < mnNumEpochs) And _
                                                        Not mbQuit And _
                                                        Me.CheckConvergence()
                End If

                goProcess.DoEvents(True)
            Loop While bTrainAgain
            ' The caller passes nLastEpoch and the certainty array to SetCertainty before saving.
            nLastEpoch = nEpochCount

            'did the network collapse (nans present in weights)
            If (mbQuit Or Not Me.CheckConvergence()) Then Return True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' One batch epoch: every sample runs with weights fixed, the weight changes are summed, and
    ''' each weight then moves by the learning rate times the summed change divided by the sample
    ''' count. For example, with 100 samples, rate 0.1 and a summed change of 5, the weight rises by
    ''' 0.005. As in OnlineTrain, steps into the hidden layers are divided by that layer's neuron
    ''' count, and all bias rows are included.
    ''' </summary>
    Public Sub BatchTrain(ByVal afData(,) As Single, ByVal afTarget() As Single)
        Dim sFuncName As String = ""

        Dim i, j, k, m, n As Integer
        Dim afDeltaIH() As Single, afDeltaHO() As Single
        Dim afDeltaHHTwo() As Single
        Dim afDeltaWhh(,) As Single
        Dim afDeltaWih(,) As Single
        Dim lNumTrainingSamples As Integer
        Dim fTarget As Single
        Dim afTempInputs() As Single
        Dim fError As Single

        Try
            ReDim afTempInputs(mnNumInputs - 1)
            ReDim afDeltaIH(mnNumHiddenNeurons - 1)
            ReDim afDeltaWih(mnNumInputs, mnNumHiddenNeurons - 1)
            ' The sample count below could also be set as UBound(afData, 1) + 1.
            ReDim afDeltaHO(mnNumHiddenNeurons)
            ' afTarget.Length sets how many rows of afData are read, so the data must have at
            ' least that many rows.
            lNumTrainingSamples = afTarget.Length

            ' The delta arrays are local and start at zero every call, so nothing carries over
            ' between epochs.
            If mbExtraLayer Then
                ReDim afDeltaWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
                ReDim afDeltaHO(mnNumHiddenNeuronsTwo)
                ReDim afDeltaHHTwo(mnNumHiddenNeuronsTwo - 1)
                For i = 0 To lNumTrainingSamples - 1
                    fTarget = afTarget(i)
                    For k = 0 To mnNumInputs - 1
                        afTempInputs(k) = afData(i, k)
                    Next

                    ' RunNetwork refreshes the activations the deltas for this sample read.
                    fError = fTarget - Me.RunNetwork(afTempInputs)
                    For j = 0 To mnNumHiddenNeuronsTwo - 1
                        Select Case Me.mnTransferFunction
                            Case enuTransferFunction.enuHyperbolicTangent
                                afDeltaHHTwo(j) = CType(((1 - (mafNet2(j) ^ 2)) * (mafWho(j) * fError)), Single)
                            Case enuTransferFunction.enuSigmoid
                                afDeltaHHTwo(j) = (mafNet2(j) * (1 - mafNet2(j))) * (mafWho(j) * fError)
                        End Select
                    Next

                    For j = 0 To mnNumHiddenNeurons - 1
                        ' Each sample's first-layer delta is summed afresh from zero.
                        afDeltaIH(j) = 0
                        For k = 0 To mnNumHiddenNeuronsTwo - 1
                            Select Case Me.mnTransferFunction
                                Case enuTransferFunction.enuHyperbolicTangent
                                    afDeltaIH(j) = CType(afDeltaIH(j) + _
                                                   ((1 - (mafNet(j) ^ 2)) * (mafWhh(j, k) * afDeltaHHTwo(k))), Single)
                                Case enuTransferFunction.enuSigmoid
                                    afDeltaIH(j) = afDeltaIH(j) + _
                                                   ((mafNet(j) * (1 - mafNet(j))) * (mafWhh(j, k) * afDeltaHHTwo(k)))
                            End Select
                        Next
                    Next

                    ' Sum of Batch learning algorithm
                    afDeltaHO(mnNumHiddenNeuronsTwo) = afDeltaHO(mnNumHiddenNeuronsTwo) + fError
                    ' The second-layer delta times each first-layer activation builds the
                    ' hidden-hidden change, and the bias row uses an input of 1.
                    For j = 0 To mnNumHiddenNeuronsTwo - 1
                        afDeltaHO(j) = afDeltaHO(j) + (fError * mafNet2(j))
                        afDeltaWhh(mnNumHiddenNeurons, j) = afDeltaWhh(mnNumHiddenNeurons, j) + _
                                                ((afDeltaHHTwo(j) * 1) / mnNumHiddenNeuronsTwo)
                        For k = 0 To mnNumHiddenNeurons - 1
                            afDeltaWhh(k, j) = afDeltaWhh(k, j) + (afDeltaHHTwo(j) * mafNet(k)) / mnNumHiddenNeuronsTwo
                        Next k
                    Next j

                    ' Sums the input-to-hidden changes for this sample, with the bias row at index
                    ' Inputs.
                    For k = 0 To mnNumHiddenNeurons - 1
                        afDeltaWih(mnNumInputs, k) = afDeltaWih(mnNumInputs, k) + ((afDeltaIH(k) * 1) / mnNumHiddenNeurons)
                        For j = 0 To mnNumInputs - 1
                            afDeltaWih(j, k) = afDeltaWih(j, k) + ((afDeltaIH(k) * afTempInputs(j)) / mnNumHiddenNeurons)
                        Next j
                    Next k
                Next i

                ' Applies the averaged output change, including the bias at index
                ' HiddenNeuronsTwo.
                For j = 0 To mnNumHiddenNeuronsTwo
                    mafWho(j) = mafWho(j) + (mfLearningRate * afDeltaHO(j)) / lNumTrainingSamples
                Next j

                For j = 0 To mnNumHiddenNeurons
                    For k = 0 To mnNumHiddenNeuronsTwo - 1
                        mafWhh(j, k) = mafWhh(j, k) + (mfLearningRate * afDeltaWhh(j, k)) / lNumTrainingSamples
                    Next k
                Next j

                For m = 0 To mnNumInputs
                    For n = 0 To mnNumHiddenNeurons - 1
                        mafWih(m, n) = mafWih(m, n) + (mfLearningRate * afDeltaWih(m, n)) / lNumTrainingSamples
                    Next n
                Next m
            Else
                ' Single-hidden-layer case; afDeltaIH is overwritten for each sample, while the
                ' accumulators keep summing.
                For i = 0 To lNumTrainingSamples - 1
                    fTarget = afTarget(i)
                    For k = 0 To mnNumInputs - 1
                        afTempInputs(k) = afData(i, k)
                    Next k

                    fError = fTarget - Me.RunNetwork(afTempInputs)
                    For j = 0 To mnNumHiddenNeurons - 1
                        Select Case Me.mnTransferFunction
                            Case enuTransferFunction.enuHyperbolicTangent
                                afDeltaIH(j) = CType(((1 - (mafNet(j) ^ 2)) * mafWho(j) * fError), Single)
                            Case enuTransferFunction.enuSigmoid
                                afDeltaIH(j) = (mafNet(j) * (1 - mafNet(j))) * mafWho(j) * fError
                        End Select
                    Next 'j

                    'Sum of Batch learning algorithm
                    afDeltaHO(mnNumHiddenNeurons) = afDeltaHO(mnNumHiddenNeurons) + fError
                    For j = 0 To mnNumHiddenNeurons - 1
                        afDeltaWih(mnNumInputs, j) = afDeltaWih(mnNumInputs, j) + ((afDeltaIH(j) * 1) / mnNumHiddenNeurons)
                        afDeltaHO(j) = afDeltaHO(j) + (fError * mafNet(j))
                        For k = 0 To mnNumInputs - 1
                            afDeltaWih(k, j) = afDeltaWih(k, j) + ((afDeltaIH(j) * afTempInputs(k)) / mnNumHiddenNeurons)
                        Next k
                    Next j
                Next i

                ' Averages over the sample count; the bias at index HiddenNeurons is included.
                For j = 0 To mnNumHiddenNeurons
                    mafWho(j) = mafWho(j) + (mfLearningRate * afDeltaHO(j)) / lNumTrainingSamples
                Next j

                For j = 0 To mnNumInputs
                    For k = 0 To mnNumHiddenNeurons - 1
                        mafWih(j, k) = mafWih(j, k) + (mfLearningRate * afDeltaWih(j, k)) / lNumTrainingSamples
                    Next k
                Next j
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Forward pass: each hidden neuron takes its bias plus the weighted inputs through Activation,
    ''' then the output is the output bias plus the weighted last-layer activations, with no
    ''' activation on the output. For example, with one input 2, one hidden neuron of weight 0.5 and
    ''' bias 0, tanh(1) = 0.7616; output weight 2 and bias 0.1 give 1.623. Returns 0 when the grid
    ''' or weights are missing. afInputs needs at least Inputs entries of rescaled values.
    ''' </summary>
    Public Function RunNetwork(ByVal afInputs() As Single) As Single
        Dim sFuncName As String = ""

        Dim fOutput As Single
        Dim i, j As Integer

        Try
            ' The grid is not used in the pass but must exist, so a network without a grid returns
            ' 0.
            If Not (mafGrid Is Nothing) And _
               Not (mafWih Is Nothing) And _
               Not (mafWho Is Nothing) Then
                For i = 0 To mnNumHiddenNeurons - 1
                    ' Starting each sum at the bias row avoids a separate bias term.
                    mafNet(i) = mafWih(mnNumInputs, i)
                    For j = 0 To mnNumInputs - 1
                        mafNet(i) = mafNet(i) + (mafWih(j, i) * afInputs(j))
                    Next j
                    mafNet(i) = Me.Activation(mafNet(i))
                Next i

                ' The activations written into mafNet and mafNet2 remain after the call for the
                ' training methods to read.
                If mbExtraLayer Then
                    For i = 0 To mnNumHiddenNeuronsTwo - 1
                        mafNet2(i) = mafWhh(mnNumHiddenNeurons, i)
                        For j = 0 To mnNumHiddenNeurons - 1
                            mafNet2(i) = mafNet2(i) + (mafWhh(j, i) * mafNet(j))
                        Next j
                        mafNet2(i) = Me.Activation(mafNet2(i))
                    Next i

                    fOutput = mafWho(Me.mnNumHiddenNeuronsTwo)
                    For j = 0 To mnNumHiddenNeuronsTwo - 1
                        fOutput = fOutput + (mafNet2(j) * mafWho(j))
                    Next j
                Else
                    fOutput = mafWho(Me.mnNumHiddenNeurons)
                    For j = 0 To mnNumHiddenNeurons - 1
                        fOutput = fOutput + (mafNet(j) * mafWho(j))
                    Next j
                End If

                Return fOutput
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' Clamps its argument to [-100, 100] before calling Exp, keeping the exponentials finite; at
    ''' the clamp tanh gives 1 or -1 and the sigmoid gives 1 or nearly 0. An unknown
    ''' transfer-function value returns 0.
    ''' </summary>
    Private Function Activation(ByVal dValue As Double) As Single
        Dim fRet As Single

        dValue = Math.Min(dValue, 100)
        dValue = Math.Max(dValue, -100)
        Select Case Me.mnTransferFunction
            'Hyperbolic Tangent -1.0 to 1.0
            Case enuTransferFunction.enuHyperbolicTangent
                fRet = CType(((System.Math.Exp(dValue) - System.Math.Exp(-dValue)) / (System.Math.Exp(dValue) + System.Math.Exp(-dValue))), Single)
                'Sigmoidal 0.0 to 1.0
            Case enuTransferFunction.enuSigmoid
                fRet = CType((1 / (1 + System.Math.Exp(dValue * -1))), Single)
        End Select
        Return fRet
    End Function

    Public Function Rescale(ByVal fValue As Double, ByVal nInp As Integer) As Single
        'Comment 1: you have to be careful about this one, since the network
        '           might converge towards a solution which learned every
        '           training sample by heart (parameters in the network are at
        '           their limits, sigmoids are fully saturated).
        '           If you take the unique X% extremum values, this will never
        '           mislead the network into mathematical extrapolation.

        Dim fLow As Single
        ' The low and high bounds are the grid points SamplesOutOfRange in from each end, trimming
        ' that share of outliers on both sides.
        Dim fHigh As Single

        Dim sFuncName As String = ""

        Try
            If mafGrid Is Nothing Then Exit Function
            ' For example, with SamplesOutOfRange 5, grid point 5 of 10 and grid point 95 of 30, a
            ' value of 20 maps to 0.5 and 35 to 1.25; the result is not clipped.
            fLow = mafGrid(nInp, Me.mnSamplesOutOfRange)
            fHigh = mafGrid(nInp, GRID_POINTS - Me.mnSamplesOutOfRange)

            If mabPerf(nInp) Then
                ' A flat range would divide by zero, so the function returns its default 0
                ' instead.
                If fHigh = fLow Then Exit Function
                Rescale = (fValue - fLow) / (fHigh - fLow)
            Else
                ' Rows without the Perf flag pass the value through unchanged.
                Rescale = CType(fValue, Single)
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' Reverses Rescale with the same bounds: in the example where 10 and 30 are the bounds, 0.5
    ''' maps back to 20. Returns 0 when there is no grid.
    ''' </summary>
    Public Function InvRescale(ByVal fValue As Double, ByVal nInp As Integer) As Single
        Dim fLow As Single
        Dim fHigh As Single

        Dim sFuncName As String = ""

        Try
            If mafGrid Is Nothing Then Exit Function
            If mabPerf(nInp) Then
                fLow = mafGrid(nInp, Me.mnSamplesOutOfRange)
                fHigh = mafGrid(nInp, GRID_POINTS - Me.mnSamplesOutOfRange)
                Return CType(fLow + (fHigh - fLow) * fValue, Single)
            Else
                Return CType(fValue, Single)
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' Tests a raw value against bounds trimmed by nBound grid points from each end; nBound 10
    ''' checks between grid points 10 and 90. Rows without the Perf flag always pass, and with no
    ''' grid the result is False.
    ''' </summary>
    Public Function IsWithinRange(ByVal fValue As Double, ByVal nInp As Integer, ByVal nBound As Integer) As Boolean
        Dim fLow As Single
        Dim fHigh As Single

        Dim sFuncName As String = ""

        Try
            If mafGrid Is Nothing Then Return False
            If Not mabPerf(nInp) Then Return True
            fLow = mafGrid(nInp, nBound)
            fHigh = mafGrid(nInp, GRID_POINTS - nBound)
            Return (fValue >= fLow) And (fValue <= fHigh)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of rows in the output. When nSize is under 1.05 times nNumSamples, both
    ''' arrays are copied whole and nSize is returned: with a target of 500, 520 rows are all kept,
    ''' while 600 rows lead to 500 distinct rows drawn at random. Drawing repeats until an unused
    ''' row comes up, so nNumSamples must not exceed nSize.
    ''' </summary>
    Public Function ResizeDataSet(ByVal nNumInputs As Short, _
                                  ByVal afDataSetIn(,) As Single, _
                                  ByVal afTargetIn() As Single, _
                                  ByRef afDataSetOut(,) As Single, _
                                  ByRef afTargetOut() As Single, _
                                  ByVal nSize As Integer, _
                                  ByVal nNumSamples As Integer _
                                  ) As Integer

        Dim nIndex As Integer
        Dim i As Integer, j As Integer, nHigh As Integer, nLow As Integer
        Dim abUsed() As Boolean

        Dim sFuncName As String = ""

        Try
            If nSize < 1.05 * nNumSamples Then
                afDataSetOut = CType(afDataSetIn.Clone, Single(,))
                afTargetOut = CType(afTargetIn.Clone, Single())
                Return nSize
            End If

            nHigh = nSize - 1
            nLow = 0
            ReDim abUsed(nHigh)
            ReDim afTargetOut(nNumSamples - 1)
            ReDim afDataSetOut(nNumSamples - 1, nNumInputs - 1)
            For i = 0 To nNumSamples - 1
                Do
                    Randomize()
                    ' Int of (count * Rnd) gives a uniform index from nLow to nHigh inclusive.
                    nIndex = CType(Int((nHigh - nLow + 1) * Rnd()) + nLow, Integer)
                    If Not abUsed(nIndex) Then
                        For j = 0 To nNumInputs - 1
                            afDataSetOut(i, j) = afDataSetIn(nIndex, j)
                        Next
                        afTargetOut(i) = afTargetIn(nIndex)
                        ' Marking the row as used prevents it from being drawn twice.
                        abUsed(nIndex) = True
                        Exit Do
                    End If
                Loop
            Next

            Return nNumSamples
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' When bPostTraining is False, builds the grid from the data and allocates the outputs; in
    ''' both modes every input and target is then mapped through Rescale. In post-training mode the
    ''' outputs are not allocated here, so the caller must size them, and an existing grid must be
    ''' present. SamplesOutOfRange must be set before this call because Rescale reads it. nNumInputs
    ''' must equal Inputs, since the grid is sized from the field but filled from the parameter.
    ''' </summary>
    Public Sub RescaleDataSet(ByVal nNumInputs As Integer, _
                              ByVal afDataSetIn(,) As Single, _
                              ByVal afTargetIn() As Single, _
                              ByRef afDataSetOut(,) As Single, _
                              ByRef afTargetOut() As Single, _
                              ByVal lSize As Long, _
                              ByVal anInputTypes() As Integer, _
                              ByVal bPostTraining As Boolean)

        Dim af(,) As Single
        Dim afTgt() As Single
        Dim i As Integer, j As Integer, k As Integer
        Dim fTemp As Double

        Dim sFuncName As String = ""

        Try
            'compute bounds
            If Not bPostTraining Then
                ReDim mafGrid(mnNumInputs, GRID_POINTS)
                ReDim afDataSetOut(lSize - 1, nNumInputs - 1)
                ReDim afTargetOut(lSize - 1)
                ReDim mabPerf(mnNumInputs)  'in case they changed from short to long

                ' Sorting works on copies, so the input arrays keep their row order.
                af = CType(afDataSetIn.Clone, Single(,))
                afTgt = CType(afTargetIn.Clone, Single())
                ' Sorts each column ascending with a simple exchange sort, which costs about lSize
                ' squared comparisons per column.
                For j = 0 To nNumInputs - 1
                    For i = 0 To lSize - 1
                        For k = 0 To lSize - 1
                            If k > i Then
                                If af(i, j) > af(k, j) Then
                                    fTemp = af(k, j)
                                    af(k, j) = af(i, j)
                                    af(i, j) = CType(fTemp, Single)
                                End If
                            End If
                        Next
                    Next
                    ' Grid point i takes the sorted value at index i / 100 of the way through.
                    ' With 50 samples, point 50 gives index 25, point 100 is capped at 49, and
                    ' point 1 gives 0.5, which CInt rounds to even, 0.
                    For i = 0 To GRID_POINTS
                        mafGrid(j, i) = af(CInt(Math.Min(i / GRID_POINTS * lSize, CDbl(lSize - 1))), j)
                    Next
                    ' Inputs whose type code is 1 or 2 are flagged to skip rescaling.
                    mabPerf(j) = (anInputTypes(j) <> 1) And (anInputTypes(j) <> 2)
                Next

                ' The targets get the same sort and grid, stored in row Inputs.
                For i = 0 To lSize - 1
                    For k = 0 To lSize - 1
                        If k > i Then
                            If afTgt(i) > afTgt(k) Then
                                fTemp = afTgt(k)
                                afTgt(k) = afTgt(i)
                                afTgt(i) = CType(fTemp, Single)
                            End If
                        End If
                    Next
                Next
                For i = 0 To GRID_POINTS
                    mafGrid(nNumInputs, i) = afTgt(CInt(Math.Min(i / GRID_POINTS * lSize, CDbl(lSize - 1))))
                Next
                ' The target row is always rescaled.
                mabPerf(nNumInputs) = True
            End If

            For i = 0 To lSize - 1
                For j = 0 To nNumInputs - 1
                    ' Every value is scaled with the grid just built or the one already loaded.
                    afDataSetOut(i, j) = Rescale(afDataSetIn(i, j), j)
                Next
                afTargetOut(i) = Rescale(afTargetIn(i), nNumInputs)
            Next
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the Data-table rows a GetDataSet call with the same arguments would return, so the
    ''' caller can size its arrays; returns 0 when the table is missing or the query fails. Cluster
    ''' is not applied because the data-table form of the WHERE clause ignores it.
    ''' </summary>
    Public Function GetDataSetSize(ByVal sUniqueID As String, _
                                   ByRef bLong As Boolean, _
                                   ByVal sSymbol As String, _
                                   ByVal dStartDate As Date, _
                                   ByVal dEndDate As Date) As Integer
        Dim sFuncName As String = ""

        Dim bExists As Boolean
        Dim dtTable As DataTable
        Dim sTable, sSql As String
        Dim oConn As OTUtility2009.CADOConnection
        Dim nSize As Integer

        Try
            oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                   "Jet OLEDB:Engine Type=5;" & _
                                   "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                   "Jet OLEDB:Create System Database=False;" & _
                                   "Jet OLEDB:Database Locking Mode=1;" & _
                                   "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                   "Jet OLEDB:Encrypt Database=False;" & _
                                   "Jet OLEDB:Global Bulk Transactions=1;" & _
                                   "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                   "Jet OLEDB:Registry Path=;" & _
                                   "Jet OLEDB:SFP=False;" & _
                                   "Jet OLEDB:System database=;" & _
                                   "Extended Properties=;" & _
                                   "Mode=Share Deny None;" & _
                                   "Persist Security Info=False" & _
                                   ";Data Source=" & msPath)
            oConn.Open()

            sTable = sUniqueID & CType(IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE), String)
            bExists = oConn.TableExists(sTable)
            If bExists Then
                sSql = "SELECT * FROM [" & sTable & "]" & AddWhereStatement(sSymbol, dStartDate, dEndDate, 0, True)
                dtTable = oConn.GetDataTable(sSql, sTable)
                If dtTable Is Nothing Then
                    nSize = 0
                Else
                    nSize = dtTable.Rows.Count
                    dtTable.Dispose()
                    dtTable = Nothing
                End If
            End If

            oConn.Close()
            oConn.Dispose()

            Return nSize
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds the WHERE clause that selects one stored network or a sample window. With bDataTable
    ''' False and Global off, Dynamic and Cluster on, it gives " WHERE Symbol = '...' AND Date =
    ''' #...# AND Individual = 3". With bDataTable True, Dynamic selects rows whose Date is on or
    ''' after the start and whose TargetDate is on or before the end. With only Global set it
    ''' returns an empty string.
    ''' </summary>
    Public Function AddWhereStatement(ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal bDataTable As Boolean) As String
        Dim sClause As String

        Dim sFuncName As String = ""

        Try
            sClause = ""
            If Not mbGlobal Then sClause = sClause & " WHERE Symbol = '" & SQLFixup(sSymbol) & "'"
            If mbDynamic Then
                ' Dynamic opens the clause only when Global left no symbol filter before it.
                sClause = sClause & CType(IIf(mbGlobal, " WHERE ", " AND "), String)
                If bDataTable Then
                    sClause = sClause & _
                        "Date >= #" & DateFormatToUS(dStartDate) & "# AND TargetDate <= #" & DateFormatToUS(dEndDate) & "#"
                Else
                    sClause = sClause & _
                        "Date = #" & DateFormatToUS(dEndDate) & "#"
                End If
            End If
            If mbCluster And Not bDataTable Then
                ' The individual filter opens the clause only when neither the symbol nor the date
                ' filter came first.
                sClause = sClause & CType(IIf(Not mbDynamic And mbGlobal, " WHERE ", " AND "), String)
                sClause = sClause & _
                    "Individual = " & nIndividual
            End If

            Return sClause
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads the Target column and the columns Input1 to InputN of every matching Data-table row
    ''' into arrays the caller must size beforehand, for example from GetDataSetSize with the same
    ''' arguments. Rows come in the order the database returns them, since no ORDER BY is added. The
    ''' return is the row count: after the loop j equals the number of rows, and it stays 0 when the
    ''' query fails.
    ''' </summary>
    Public Function GetDataSet(ByVal sUniqueID As String, _
                               ByVal nNumInputs As Short, _
                               ByRef afData(,) As Single, _
                               ByRef afTarget() As Single, _
                               ByVal bLong As Boolean, _
                               ByVal sSymbol As String, _
                               ByVal dStartDate As Date, _
                               ByVal dEndDate As Date) As Integer
        Dim sFuncName As String = ""

        Dim i, j As Integer
        Dim dtTable As DataTable
        Dim sTable, sSql As String
        Dim oConn As OTUtility2009.CADOConnection

        Try
            oConn = New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                   "Jet OLEDB:Engine Type=5;" & _
                                   "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                   "Jet OLEDB:Create System Database=False;" & _
                                   "Jet OLEDB:Database Locking Mode=1;" & _
                                   "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                   "Jet OLEDB:Encrypt Database=False;" & _
                                   "Jet OLEDB:Global Bulk Transactions=1;" & _
                                   "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                   "Jet OLEDB:Registry Path=;" & _
                                   "Jet OLEDB:SFP=False;" & _
                                   "Jet OLEDB:System database=;" & _
                                   "Extended Properties=;" & _
                                   "Mode=Share Deny None;" & _
                                   "Persist Security Info=False" & _
                                   ";Data Source=" & msPath)
            oConn.Open()

            sTable = sUniqueID & CType(IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE), String)
            sSql = "SELECT * FROM [" & sTable & "]" & _
                   AddWhereStatement(sSymbol, dStartDate, dEndDate, 0, True)
            dtTable = oConn.GetDataTable(sSql, sTable)
            If Not dtTable Is Nothing Then
                For j = 0 To dtTable.Rows.Count - 1
                    afTarget(j) = CSng(dtTable.Rows(j).Item("Target"))
                    For i = 1 To nNumInputs
                        afData(j, i - 1) = CSng(dtTable.Rows(j).Item("Input" & i))
                    Next
                Next

                dtTable.Dispose()
                dtTable = Nothing
            End If

            oConn.Close()
            oConn.Dispose()

            Return j
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Function

    ''' <summary>
    ''' Fills one output series for bars 0 to lEndRec, inclusive: bars whose signal is 1 (long) or 2
    ''' (short) get the network output, all other bars get 0. The data set holds rows only for
    ''' signal bars, in order, so a separate counter walks it. For example, long signals [1, 0, 1]
    ''' feed data rows 0 and 1 to bars 0 and 2, and bar 1 gets 0. afInputs must have room for Inputs
    ''' values.
    ''' </summary>
    Public Sub CalculatePlotOutput(ByVal bLong As Boolean, ByVal lEndRec As Integer, ByRef anSignals() As Short, ByRef afInputs() As Single, ByRef afDataSetLong(,) As Single, ByRef afDataSetShort(,) As Single, ByRef afOutputIndiLong() As Single, ByRef afOutputIndiShort() As Single)
        Dim i As Integer, j As Integer, k As Integer

        Dim sFuncName As String = ""

        Try
            j = 0
            For i = 0 To lEndRec
                If anSignals(i) = CType(IIf(bLong, 1, 2), Short) Then
                    For k = 0 To Me.mnNumInputs - 1
                        afInputs(k) = If(bLong, afDataSetLong(j, k), afDataSetShort(j, k))
                    Next
                    If bLong Then
                        afOutputIndiLong(i) = Me.RunNetwork(afInputs)
                    Else
                        afOutputIndiShort(i) = Me.RunNetwork(afInputs)
                    End If

                    j = j + 1
                Else
                    If bLong Then
                        afOutputIndiLong(i) = 0
                    End If
                    If Not bLong Then
                        afOutputIndiShort(i) = 0
                    End If
                End If
            Next
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the input count does not resize any array; InitializeNetwork, LoadNetwork or
    ''' RescaleDataSet must run afterwards.
    ''' </summary>
    Public Property Inputs() As Short
        Get
            Dim sFuncName As String = ""

            Try
                Return mnNumInputs
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Short)
            mnNumInputs = value
        End Set
    End Property

    Public Property Longs() As Integer
        Get
            Dim sFuncName As String = ""

            Try
                Return mlNumLongs
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mlNumLongs = value
        End Set
    End Property

    Public Property Shorts() As Integer
        Get
            Dim sFuncName As String = ""

            Try
                Return mlNumShorts
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mlNumShorts = value
        End Set
    End Property

    ''' <summary>
    ''' Range 0 to 49 for meaningful bounds; at 50 the low and high grid points coincide and Rescale
    ''' returns 0.
    ''' </summary>
    Public Property SamplesOutOfRange() As Integer
        Get
            Dim sFuncName As String = ""

            Try
                Return mnSamplesOutOfRange
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnSamplesOutOfRange = value
        End Set
    End Property

    ''' <summary>
    ''' Used to size weight arrays and table columns; changing it after tables exist requires
    ''' dropping them first.
    ''' </summary>
    Public Property HiddenNeurons() As Short
        Get
            Dim sFuncName As String = ""

            Try
                Return mnNumHiddenNeurons
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Short)
            mnNumHiddenNeurons = value
        End Set
    End Property

    Public Property HiddenNeuronsTwo() As Short
        Get
            Dim sFuncName As String = ""

            Try
                Return mnNumHiddenNeuronsTwo
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Short)
            mnNumHiddenNeuronsTwo = value
        End Set
    End Property

    ''' <summary>
    ''' Upper limit on batch epochs and the size of the certainty array PerformBatchTrain allocates.
    ''' </summary>
    Public Property Epochs() As Integer
        Get
            Dim sFuncName As String = ""

            Try
                Return mnNumEpochs
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumEpochs = value
        End Set
    End Property

    ''' <summary>
    ''' Decides whether the hidden-hidden weights and table are used, so it must match the stored
    ''' network when loading.
    ''' </summary>
    Public Property ExtraLayer() As Boolean
        Get
            Dim sFuncName As String = ""

            Try
                Return mbExtraLayer
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbExtraLayer = value
        End Set
    End Property

    Public Property TransferFunction() As enuTransferFunction
        'Transfer function for hidden neurons.
        Get
            Dim sFuncName As String = ""

            Try
                Return mnTransferFunction
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As enuTransferFunction)
            mnTransferFunction = value
        End Set
    End Property

    Public Property MaxSamples() As Integer
        'Max no of samples
        Get
            Dim sFuncName As String = ""

            Try
                Return mnMaxSamples
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnMaxSamples = value
        End Set
    End Property

    ''' <summary>
    ''' Step size for both training methods; not serialized, so a deserialized instance starts at 0
    ''' and will not change its weights until this is set.
    ''' </summary>
    Public Property LearningRate() As Single
        'Learning rate
        Get
            Dim sFuncName As String = ""

            Try
                Return mfLearningRate
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfLearningRate = value
        End Set
    End Property

    ''' <summary>
    ''' The training loops read this flag between steps; passing False is needed to train again
    ''' after a stop or divergence.
    ''' </summary>
    Public Sub Quit(ByVal bStop As Boolean)
        Dim sFuncName As String = ""

        Try
            mbQuit = bStop
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Database file used by the instance methods that open their own connection; the shared delete
    ''' methods take a path argument instead.
    ''' </summary>
    Public Property Path() As String
        Get
            Dim sFuncName As String = ""

            Try
                Return msPath
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msPath = value
        End Set
    End Property

    Public Property TrainFor() As enuTrainFor
        Get
            Dim sFuncName As String = ""

            Try
                Return mnTrainFor
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As enuTrainFor)
            mnTrainFor = value
        End Set
    End Property

    ''' <summary>
    ''' Number of decimal places certainty is rounded to, which also decides how easily the plateau
    ''' test in PerformBatchTrain fires.
    ''' </summary>
    Public Property Precision() As Integer
        Get
            Dim sFuncName As String = ""

            Try
                Return mnPrecision
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnPrecision = value
        End Set
    End Property

    Public Property Automatic() As Boolean
        Get
            Dim sFuncName As String = ""

            Try
                Return mbAutomatic
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbAutomatic = value
        End Set
    End Property

    Public Property BackTest() As Boolean
        Get
            Dim sFuncName As String = ""

            Try
                Return mbBackTest
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbBackTest = value
        End Set
    End Property

    Public Property BarsPriorTo() As Integer
        Get
            Dim sFuncName As String = ""

            Try
                Return mnBarsPriorTo
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnBarsPriorTo = value
        End Set
    End Property

    Public Property LastDate() As Date
        Get
            Dim sFuncName As String = ""

            Try
                Return mdLastDate
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLastDate = value
        End Set
    End Property

    ''' <summary>
    ''' When True, networks are not keyed by symbol, so tables lose the Symbol column and queries
    ''' drop the symbol filter.
    ''' </summary>
    Public Property [Global]() As Boolean
        Get
            Dim sFuncName As String = ""

            Try
                Return mbGlobal
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbGlobal = value
        End Set
    End Property

    ''' <summary>
    ''' When True, networks are keyed by date: tables get a Date column and loading matches the
    ''' requested date exactly.
    ''' </summary>
    Public Property Dynamic() As Boolean
        Get
            Dim sFuncName As String = ""

            Try
                Return mbDynamic
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbDynamic = value
        End Set
    End Property

    Public Property DynamicStep() As enuDynamicStepType
        Get
            Dim sFuncName As String = ""

            Try
                Return mnDynamicStep
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As enuDynamicStepType)
            mnDynamicStep = value
        End Set
    End Property

    ''' <summary>
    ''' When True, networks are keyed by an Individual number in the same way.
    ''' </summary>
    Public Property Cluster() As Boolean
        Get
            Dim sFuncName As String = ""

            Try
                Return mbCluster
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbCluster = value
        End Set
    End Property

    Public Property NumIndividuals() As Integer
        Get
            Dim sFuncName As String = ""

            Try
                Return mnNumIndividuals
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumIndividuals = value
        End Set
    End Property

    Public Property Manual() As Boolean
        Get
            Dim sFuncName As String = ""

            Try
                Return mbManual
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbManual = value
        End Set
    End Property

    ''' <summary>
    ''' Hands the training results to the instance so SaveNetworkData can write epochs 1 to
    ''' nLastEpoch; the array reference is stored, not copied.
    ''' </summary>
    Public Sub SetCertainty(ByVal nLastEpoch As Integer, ByVal afCertainty() As Single)
        Dim sFuncName As String = ""

        Try
            mnLastEpoch = nLastEpoch
            mafCertainty = afCertainty
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFuncName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFuncName, False)
        End Try
    End Sub
End Class
