' Edits the settings of two neural networks, one for long signals and one for short signals, in a
' panel that shows one side at a time. Initialize copies the caller's networks into fresh working
' objects and fills the panel from the side picked in lstShowSettings. It sets mbInitialized only
' at the end, so change events raised during setup do not write control values back. Per-side
' fields go to the shown network through SaveSettings when the side is switched. General fields go
' to both networks through SaveGeneralSettings, and GetValues runs both before handing the working
' objects back. When a parameter delegate is supplied, change handlers put controls back to their
' stored values, and mouse-up handlers pass a field name to the delegate instead.
Imports OTBase2009

Public Class ctlNNSettings
    Inherits ctlBase
    ''' <summary>
    ''' Working copy for the long side. InitNetwork replaces it with a new object, so edits never
    ''' reach the network the caller passed to Initialize until GetValues hands this copy back.
    ''' </summary>
    Dim moLongNN As CNeuralNetwork
    ''' <summary>
    ''' Working copy for the short side, built and returned the same way as moLongNN.
    ''' </summary>
    Dim moShortNN As CNeuralNetwork
    ''' <summary>
    ''' Picks the network that DisplaySettings reads and that SaveSettings and
    ''' chkAutomatic_CheckedChanged write. It can differ from lstShowSettings for a moment while a
    ''' side switch is being saved.
    ''' </summary>
    Dim mbShowLong As Boolean
    ''' <summary>
    ''' When False, Initialize disables the setting frames, and chkAutomatic_CheckedChanged returns
    ''' before touching a network or the dirty flag.
    ''' </summary>
    Dim mbEditable As Boolean
    ''' <summary>
    ''' Gates everything about the learning rate: its controls' visibility, copying it in
    ''' InitNetwork, saving it, validating it and its automatic default of 0.05.
    ''' </summary>
    Dim mbResearch As Boolean
    ''' <summary>
    ''' While False, DirtyEvent and lstShowSettings_SelectedIndexChanged do not write control values
    ''' back to the networks.
    ''' </summary>
    Dim mbInitialized As Boolean
    ''' <summary>
    ''' Set by most change handlers and cleared only by Initialize. It is exposed read-only through
    ''' Dirty.
    ''' </summary>
    Dim mbDirty As Boolean
    ''' <summary>
    ''' A non-Nothing delegate puts the panel in parameter mode: hand cursors, several controls
    ''' locked, change handlers restoring stored values, and mouse-up handlers reporting field names
    ''' through this delegate.
    ''' </summary>
    Dim mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter
    ''' <summary>
    ''' Used only as the title of the validation message boxes.
    ''' </summary>
    Dim BLOCK As String

    ''' <summary>
    ''' Sets the caption and tooltip of each labelled control from a string passed through TL. It
    ''' changes only display text, never a network or a flag.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraTrainFor.Text = TL("Generate Networks for")
        optLongs.Text = TL("Longs")
        optShorts.Text = TL("Shorts")
        optBoth.Text = TL("Both")
        fraTrainNets.Text = TL("Train Networks")
        optOneSymbol.Text = TL("Individually for each Symbol")
        optAllSymbols.Text = TL("Global for all Symbols in list")
        fraDataPeriod.Text = TL("Data Collection Period")
        optBacktest.Text = TL("Use backtest period")
        lblBars.Text = TL("bars prior to")
        fraNNSettings.Text = TL("Neural Network Settings")
        chkAutomatic.Text = TL("Automatic")
        lblHiddenNeurons.Text = TL("Hidden Neurons:")
        lblHiddenNeuronsEL.Text = TL("Hidden Neurons in Extra Layer:")
        lblIterations.Text = TL("Max Iterations:")
        lblInputs.Text = TL("Inputs:")
        lblExtraLayer.Text = TL("Extra Layer:")
        lblMaxSamples.Text = TL("Max Samples:")
        lblTransferFunction.Text = TL("Transfer Function:")
        lblPrecision.Text = TL("Precision:")
        optLow.Text = TL("Low")
        optMedium.Text = TL("Medium")
        optHigh.Text = TL("High")
        ToolTip1.SetToolTip(chkAutomatic, TL("Automatically configure the network."))
        ToolTip1.SetToolTip(optLongs, TL("Train networks for long signals only."))
        ToolTip1.SetToolTip(optShorts, TL("Train networks for short signals only."))
        ToolTip1.SetToolTip(optBoth, TL("Train networks for long and short signals."))
        ToolTip1.SetToolTip(optBacktest, TL("Train using the backtest period."))
        ToolTip1.SetToolTip(optCustomDate, TL("Train using a custom defined period."))
        ToolTip1.SetToolTip(optOneSymbol, TL("Train a network for each individual symbol."))
        ToolTip1.SetToolTip(optAllSymbols, TL("Train one network for all symbols."))
        ToolTip1.SetToolTip(optLow, TL("Use a low convergence precision."))
        ToolTip1.SetToolTip(optMedium, TL("Use a medium convergence precision."))
        ToolTip1.SetToolTip(optHigh, TL("Use a high convergence precision."))
    End Sub

    ''' <summary>
    ''' The panel must be initialized before any other public member is used, because each of them
    ''' dereferences moLongNN or moShortNN. Steps run in this order: store the arguments, set
    ''' enabling from the modes, fill the step list, copy the networks, select the shown side, then
    ''' mark the panel initialized.
    ''' </summary>
    Public Sub Initialize(ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork, ByVal bShowLong As Boolean, ByVal bEditable As Boolean, ByVal bResearch As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        Const sFuncName As String = "Initialize"
        Dim sProcessName As String = String.Empty
        Try

            'Set form level parameters and settings
            mdelAddParam = delAddParam
            ' These two references are replaced a few lines further down by the copies made in
            ' InitNetwork. Only InitNetwork's objects are edited and later returned.
            moLongNN = oLongNN
            moShortNN = oShortNN
            mbShowLong = bShowLong
            mbEditable = bEditable
            mbResearch = bResearch

            'Configure the control according to how it is running
            fraTrainFor.Enabled = mbEditable
            fraTrainNets.Enabled = mbEditable
            fraDataPeriod.Enabled = mbEditable
            fraData.Enabled = mbEditable
            fraNNSettings.Enabled = mbEditable
            fraConvergenceSettings.Enabled = mbEditable

            lblLearningRate.Visible = mbResearch
            txtLearningRate.Visible = mbResearch

            'Fill combos
            lstDynamicStep.Items.Clear()
            ' The order of these six items fixes the list indices that SaveGeneralSettings maps to
            ' step values: 0 for Daily, then Weekly, Monthly, Quarterly, Biyearly, and 5 for
            ' Yearly.
            lstDynamicStep.Items.Add(TL("Daily"))
            lstDynamicStep.Items.Add(TL("Weekly"))
            lstDynamicStep.Items.Add(TL("Monthly"))
            lstDynamicStep.Items.Add(TL("Quarterly"))
            lstDynamicStep.Items.Add(TL("Biyearly"))
            lstDynamicStep.Items.Add(TL("Yearly"))

            'Populate the settings from the CNeuralNetwork objects
            InitNetwork(True, oLongNN)
            ' Both sides are copied before any side is displayed, so DisplaySettings and later
            ' handlers always find non-Nothing objects.
            InitNetwork(False, oShortNN)
            ' Setting the index raises lstShowSettings_SelectedIndexChanged. Because mbInitialized
            ' is still False, that handler only displays and saves nothing. The explicit
            ' DisplaySettings call that follows covers the case where the index did not change and
            ' no event fired.
            lstShowSettings.SelectedIndex = IIf(mbShowLong, 0, 1)
            DisplaySettings()

            ' Loading values into the text boxes and option buttons raises DirtyEvent, which sets
            ' the flag, so it is cleared once the controls hold the stored values.
            mbDirty = False

            'Enable/Disable NN setting controls depending on if automatic is checked or not
            If chkAutomatic.Checked Then EnableControls()

            'Set some general control behavior properties
            If Not delAddParam Is Nothing Then
                ' In parameter mode these controls are the ones whose mouse-up handlers report a
                ' field to the delegate. The hand cursor marks them as clickable.
                optAllSymbols.Cursor = Cursors.Hand
                optOneSymbol.Cursor = Cursors.Hand
                optStatic.Cursor = Cursors.Hand
                optDynamic.Cursor = Cursors.Hand
                lstDynamicStep.Cursor = Cursors.Hand
                optIndividual.Cursor = Cursors.Hand
                optCluster.Cursor = Cursors.Hand
                txtNumIndividuals.Cursor = Cursors.Hand
                txtBarsPriorTo.Cursor = Cursors.Hand
                txtSamplesOutOfRange.Cursor = Cursors.Hand
                lstTransferFunction.Cursor = Cursors.Hand
                txtHiddenNeurons.Cursor = Cursors.Hand
                txtMaxSamples.Cursor = Cursors.Hand
                txtHiddenNeuronsEL.Cursor = Cursors.Hand
                lstExtraLayer.Cursor = Cursors.Hand
                txtIterations.Cursor = Cursors.Hand
                optLow.Cursor = Cursors.Hand
                optMedium.Cursor = Cursors.Hand
                optHigh.Cursor = Cursors.Hand

                ' These controls have no parameter handler, so in parameter mode they are simply
                ' disabled.
                fraTrainFor.Enabled = False
                optBacktest.Enabled = False
                optCustomDate.Enabled = False
                chkAutomatic.Enabled = False

                txtLastDate.Enabled = False
            End If

            'Set the dirty flag
            mbDirty = False
            ' Cleared again because the enabling and cursor changes above may still raise change
            ' events. Only after this do DirtyEvent and the side switch start writing values back.
            mbInitialized = True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing mbInitialized stops DirtyEvent and lstShowSettings_SelectedIndexChanged from
    ''' writing control values into the networks. Change events raised after this point leave the
    ''' networks alone.
    ''' </summary>
    Public Sub Terminate()
        Const sFuncName As String = "Terminate"
        Dim sProcessName As String = String.Empty
        Try
            mbInitialized = False
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads every field from the network that mbShowLong names, per-side fields and general fields
    ''' alike. Assigning values raises the controls' change events, so DirtyEvent and, in parameter
    ''' mode, the restore handlers run during the call.
    ''' </summary>
    Private Sub DisplaySettings()
        'Display the NN appropriate settings into the UI
        Dim oNN As CNeuralNetwork
        ' The choice follows mbShowLong, not lstShowSettings. During a side switch whose
        ' validation fails, the previous side is shown again.
        If mbShowLong Then oNN = moLongNN Else oNN = moShortNN
        txtInputs.Text = TL(oNN.Inputs)
        If oNN.Automatic Then chkAutomatic.Checked = True Else chkAutomatic.Checked = False
        txtHiddenNeurons.Text = TL(oNN.HiddenNeurons)
        txtHiddenNeuronsEL.Text = TL(oNN.HiddenNeuronsTwo)
        ' List index 0 means an extra layer is present and index 1 means it is absent.
        ' SaveSettings and lstExtraLayer_SelectedIndexChanged use the same convention.
        lstExtraLayer.SelectedIndex = IIf(oNN.ExtraLayer, 0, 1)
        lstTransferFunction.SelectedIndex = oNN.TransferFunction
        txtMaxSamples.Text = TL(oNN.MaxSamples)
        txtIterations.Text = TL(oNN.Epochs)

        ' Precision values 0, 1 and 2 map to Low, Medium and High. Any other value leaves all
        ' three options as they were.
        Select Case oNN.Precision
            Case 0 : optLow.Checked = True
            Case 1 : optMedium.Checked = True
            Case 2 : optHigh.Checked = True
        End Select

        ' TrainFor values 0, 1 and 2 map to Both, Longs and Shorts. Checking optLongs or optShorts
        ' here raises their handlers, which can switch the shown side.
        Select Case oNN.TrainFor
            Case 0 : optBoth.Checked = True
            Case 1 : optLongs.Checked = True
            Case 2 : optShorts.Checked = True
        End Select
        optBacktest.Checked = oNN.BackTest
        optCustomDate.Checked = Not oNN.BackTest
        optAllSymbols.Checked = oNN.Global
        optOneSymbol.Checked = Not oNN.Global
        optStatic.Checked = Not oNN.Dynamic
        optDynamic.Checked = oNN.Dynamic
        optIndividual.Checked = Not oNN.Cluster
        optCluster.Checked = oNN.Cluster
        txtNumIndividuals.Text = TL(oNN.NumIndividuals)

        ' Stored steps 0 to 3 map to the same list index. Stored 5 selects index 4 (Biyearly) and
        ' stored 4 selects index 5 (Yearly). Any other value leaves the selection unchanged.
        ' lstDynamicStep_SelectedIndexChanged repeats the same mapping.
        Select Case oNN.DynamicStep
            Case 0 : lstDynamicStep.SelectedIndex = 0
            Case 1 : lstDynamicStep.SelectedIndex = 1
            Case 2 : lstDynamicStep.SelectedIndex = 2
            Case 3 : lstDynamicStep.SelectedIndex = 3
            Case 5 : lstDynamicStep.SelectedIndex = 4
            Case 4 : lstDynamicStep.SelectedIndex = 5
        End Select

        txtBarsPriorTo.Text = TL(oNN.BarsPriorTo)
        txtLastDate.Text = TL(oNN.LastDate)
        txtSamplesOutOfRange.Text = TL(oNN.SamplesOutOfRange)

    End Sub

    ''' <summary>
    ''' With Automatic checked, the network-shape fields are disabled because SetAutomaticSettings
    ''' owns them. Only Inputs, iterations and the general fields stay as the frames left them.
    ''' </summary>
    Private Sub EnableControls()
        'Enable all controls except the ones that are set automatically

        lstExtraLayer.Enabled = Not chkAutomatic.Checked

        lstTransferFunction.Enabled = Not chkAutomatic.Checked
        txtHiddenNeurons.Enabled = Not chkAutomatic.Checked
        txtHiddenNeuronsEL.Enabled = Not chkAutomatic.Checked
        txtMaxSamples.Enabled = Not chkAutomatic.Checked
        ' This second assignment overrides the one four lines above. The extra-layer neuron box is
        ' enabled only when Automatic is off and the list shows the extra layer (index 0).
        txtHiddenNeuronsEL.Enabled = Not chkAutomatic.Checked And lstExtraLayer.SelectedIndex = 0
        If mbResearch Then txtLearningRate.Enabled = Not chkAutomatic.Checked
    End Sub

    ''' <summary>
    ''' Returns the panel's working objects by reference after writing the controls into them.
    ''' Passing each network's own Inputs keeps the input counts unchanged. There is no validation
    ''' here, so a non-numeric field makes a CInt, CShort or CDate conversion throw.
    ''' </summary>
    Public Sub GetValues(ByRef oLongNN As CNeuralNetwork, ByRef oShortNN As CNeuralNetwork, ByRef bShowLong As Boolean)
        Const sFuncName As String = "GetValues"
        Dim sProcessName As String = String.Empty
        Try
            'Save the panel settings and retrieve the network object
            SaveSettings(moLongNN.Inputs, moShortNN.Inputs)
            ' Runs after SaveSettings so the general fields end up identical on both networks
            ' whichever side was shown.
            SaveGeneralSettings()
            oLongNN = moLongNN
            oShortNN = moShortNN
            bShowLong = lstShowSettings.SelectedIndex = 0
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, False)
        End Try

    End Sub

    Private Sub InitNetwork(ByVal bLong As Boolean, ByVal oNN As CNeuralNetwork)
        'Initialize the CNeuralNetwork objects (because they should exist even if the
        'dialog is left at the start values to avoid generating NULL errors upon completion
        If bLong Then
            ' A new object is created rather than keeping the caller's one. Each property is
            ' copied one by one, so a property added to CNeuralNetwork is not carried over unless
            ' it is added to both branches here.
            moLongNN = New CNeuralNetwork
            moLongNN.Inputs = oNN.Inputs
            moLongNN.SamplesOutOfRange = oNN.SamplesOutOfRange
            moLongNN.HiddenNeurons = oNN.HiddenNeurons
            moLongNN.ExtraLayer = oNN.ExtraLayer
            moLongNN.TransferFunction = oNN.TransferFunction
            moLongNN.HiddenNeuronsTwo = oNN.HiddenNeuronsTwo
            moLongNN.MaxSamples = oNN.MaxSamples
            moLongNN.Epochs = oNN.Epochs
            moLongNN.TrainFor = oNN.TrainFor
            moLongNN.Global = oNN.Global
            moLongNN.Dynamic = oNN.Dynamic
            moLongNN.DynamicStep = oNN.DynamicStep
            moLongNN.Cluster = oNN.Cluster
            moLongNN.NumIndividuals = oNN.NumIndividuals
            moLongNN.BarsPriorTo = oNN.BarsPriorTo
            moLongNN.LastDate = oNN.LastDate
            moLongNN.BackTest = oNN.BackTest
            moLongNN.Precision = oNN.Precision
            moLongNN.Automatic = oNN.Automatic
            moLongNN.Path = oNN.Path
            ' Outside research mode the learning rate is not copied, so the copy keeps whatever
            ' value a new CNeuralNetwork starts with.
            If mbResearch Then moLongNN.LearningRate = oNN.LearningRate
        Else
            moShortNN = New CNeuralNetwork
            moShortNN.Inputs = oNN.Inputs
            moShortNN.SamplesOutOfRange = oNN.SamplesOutOfRange
            moShortNN.HiddenNeurons = oNN.HiddenNeurons
            moShortNN.ExtraLayer = oNN.ExtraLayer
            moShortNN.TransferFunction = oNN.TransferFunction
            moShortNN.HiddenNeuronsTwo = oNN.HiddenNeuronsTwo
            moShortNN.MaxSamples = oNN.MaxSamples
            moShortNN.Epochs = oNN.Epochs
            moShortNN.TrainFor = oNN.TrainFor
            moShortNN.Global = oNN.Global
            moShortNN.Dynamic = oNN.Dynamic
            moShortNN.DynamicStep = oNN.DynamicStep
            moShortNN.Cluster = oNN.Cluster
            moShortNN.NumIndividuals = oNN.NumIndividuals
            moShortNN.BarsPriorTo = oNN.BarsPriorTo
            moShortNN.LastDate = oNN.LastDate
            moShortNN.BackTest = oNN.BackTest
            moShortNN.Precision = oNN.Precision
            moShortNN.Automatic = oNN.Automatic
            moShortNN.Path = oNN.Path
            If mbResearch Then moShortNN.LearningRate = oNN.LearningRate
        End If
    End Sub

    ''' <summary>
    ''' Writes the general fields into both networks with the same values, so the two sides never
    ''' differ in these fields after a save. It has no Try block, so conversion errors from
    ''' non-numeric text propagate to the caller.
    ''' </summary>
    Private Sub SaveGeneralSettings()
        'Save program level settings
        Select Case True
            ' Select Case True takes the first checked option. If none is checked, Case Else
            ' leaves TrainFor unchanged.
            Case optBoth.Checked : moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuBoth
            Case optLongs.Checked : moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong
            Case optShorts.Checked : moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuShort
            Case Else
        End Select
        ' Global is True only for the all-symbols option. An unchecked pair is saved as per-symbol
        ' networks.
        moLongNN.Global = optAllSymbols.Checked
        moLongNN.Dynamic = optDynamic.Checked
        ' Index 4 is saved as Biyearly and index 5 as Yearly, in the order the list was filled. A
        ' selection of -1 matches no case and leaves DynamicStep unchanged.
        Select Case lstDynamicStep.SelectedIndex
            Case 0 : moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuDaily
            Case 1 : moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuWeekly
            Case 2 : moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuMonthly
            Case 3 : moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuQuarterly
            Case 4 : moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuBiyearly
            Case 5 : moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuYearly
        End Select
        moLongNN.Cluster = optCluster.Checked
        ' CInt rounds rather than truncates, so text such as "2.5" is saved as 2 under banker's
        ' rounding. ValidateInput's IsNumeric check still accepts such text.
        moLongNN.NumIndividuals = CInt(txtNumIndividuals.Text)
        moLongNN.BackTest = optBacktest.Checked
        moLongNN.BarsPriorTo = CInt(txtBarsPriorTo.Text)
        ' CDate parses with the current culture, so the same text can give different dates on
        ' machines with different date formats.
        moLongNN.LastDate = CDate(txtLastDate.Text)
        moLongNN.Epochs = CInt(txtIterations.Text)
        moLongNN.SamplesOutOfRange = CInt(txtSamplesOutOfRange.Text)
        Select Case True
            Case optLow.Checked : moLongNN.Precision = 0
            Case optMedium.Checked : moLongNN.Precision = 1
            Case optHigh.Checked : moLongNN.Precision = 2
            Case Else
        End Select

        ' The short network gets exactly the same general values as the long one. Both blocks must
        ' be kept in step when a field is added.
        Select Case True
            Case optBoth.Checked : moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuBoth
            Case optLongs.Checked : moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong
            Case optShorts.Checked : moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuShort
            Case Else
        End Select
        moShortNN.Global = optAllSymbols.Checked
        moShortNN.Dynamic = optDynamic.Checked
        Select Case lstDynamicStep.SelectedIndex
            Case 0 : moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuDaily
            Case 1 : moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuWeekly
            Case 2 : moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuMonthly
            Case 3 : moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuQuarterly
            Case 4 : moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuBiyearly
            Case 5 : moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuYearly
        End Select
        moShortNN.Cluster = optCluster.Checked
        moShortNN.NumIndividuals = CInt(txtNumIndividuals.Text)
        moShortNN.BackTest = optBacktest.Checked
        moShortNN.BarsPriorTo = CInt(txtBarsPriorTo.Text)
        moShortNN.LastDate = CDate(txtLastDate.Text)
        moShortNN.Epochs = CInt(txtIterations.Text)
        moShortNN.SamplesOutOfRange = CInt(txtSamplesOutOfRange.Text)
        Select Case True
            Case optLow.Checked : moShortNN.Precision = 0
            Case optMedium.Checked : moShortNN.Precision = 1
            Case optHigh.Checked : moShortNN.Precision = 2
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Changes only the stored input counts. The Inputs text box is not refreshed until
    ''' DisplaySettings runs again, for example on the next side switch or through
    ''' SetAutomaticSettings.
    ''' </summary>
    Public Sub ChangeInput(ByVal nInputsLong As Integer, ByVal nInputsShort As Integer)
        Const sFuncName As String = "ChangeInput"
        Dim sProcessName As String = String.Empty
        Try

            'Set the inputs to the CNeuralNetwork objects (for the grid or sensitivity analysis)
            moLongNN.Inputs = nInputsLong
            ' Both sides are set independently, so for example ChangeInput(12, 8) gives the long
            ' network 12 inputs and the short network 8.
            moShortNN.Inputs = nInputsShort
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the per-side controls into the network that mbShowLong names. Callers therefore must
    ''' save before changing mbShowLong, as lstShowSettings_SelectedIndexChanged does. Only the
    ''' input count for that side is used; the other argument is ignored.
    ''' </summary>
    Public Sub SaveSettings(ByVal nInputsLong As Integer, ByVal nInputsShort As Integer)
        Const sFuncName As String = "SaveSettings"
        Dim sProcessName As String = String.Empty
        Try
            'Gather panel related NNSettings
            Dim oNN As CNeuralNetwork = IIf(mbShowLong, moLongNN, moShortNN)
            ' The Inputs text box is never read back. The count always comes from the arguments.
            If mbShowLong Then oNN.Inputs = nInputsLong Else oNN.Inputs = nInputsShort
            oNN.Automatic = chkAutomatic.Checked
            ' CShort throws for text outside the Short range, for example "40000", even though
            ' validation only checks that the value is at least 1.
            oNN.HiddenNeurons = CShort(txtHiddenNeurons.Text)
            oNN.ExtraLayer = lstExtraLayer.SelectedIndex = 0
            oNN.TransferFunction = lstTransferFunction.SelectedIndex
            oNN.HiddenNeuronsTwo = CShort(txtHiddenNeuronsEL.Text)
            oNN.MaxSamples = CInt(txtMaxSamples.Text)
            ' An empty learning-rate box leaves the stored rate unchanged instead of failing the
            ' conversion.
            If mbResearch And txtLearningRate.Text.Length <> 0 Then oNN.LearningRate = CSng(txtLearningRate.Text)

            ' oNN is the same object as the field it came from, so this assignment stores back the
            ' reference it already holds.
            If mbShowLong Then moLongNN = oNN Else moShortNN = oNN
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes the shape fields of one side only when that network has Automatic set. It always
    ''' redisplays the panel for the side mbShowLong names, which is not necessarily the side bLong
    ''' names.
    ''' </summary>
    Public Sub SetAutomaticSettings(ByVal nInputs As Integer, ByVal bLong As Boolean)
        'Set Automatic Settings to the recommended values
        Const sFuncName As String = "SetAutomaticSettings"
        Dim sProcessName As String = String.Empty
        Try
            Dim nMax As Integer
            Dim oNN As CNeuralNetwork = IIf(bLong, moLongNN, moShortNN)

            ' Nothing is written when Automatic is off, not even the input count.
            If oNN.Automatic Then
                oNN.Inputs = nInputs
                ' Hidden neurons are 1.5 times the inputs, for example 10 inputs give 15. The
                ' Double result is converted on assignment, so an odd input count such as 3 gives
                ' 4.5, rounded to even.
                oNN.HiddenNeurons = 1.5 * oNN.Inputs
                oNN.ExtraLayer = False
                oNN.TransferFunction = CNeuralNetwork.enuTransferFunction.enuHyperbolicTangent
                oNN.HiddenNeuronsTwo = 0
                ' The sample cap is 5 times the rounded hidden count times one more than the
                ' inputs. For 10 inputs: 5 * 15 * 11 = 825. For 3 inputs: CInt(4.5) is 4, so 5 * 4
                ' * 4 = 80. The product is Integer arithmetic, so a very large input count
                ' overflows here before the clamp applies.
                nMax = 5 * CInt(1.5 * oNN.Inputs) * (oNN.Inputs + 1)
                ' Clamps the cap to the range 500 to 20000. The 80 from 3 inputs becomes 500, 825
                ' stays 825, and 60 inputs give 5 * 90 * 61 = 27450, which becomes 20000.
                nMax = Math.Min(Math.Max(nMax, 500), 20000)
                oNN.MaxSamples = nMax
                If mbResearch Then oNN.LearningRate = 0.05
            End If
            ' As in SaveSettings, this stores back the same reference the field already holds.
            If bLong Then moLongNN = oNN Else moShortNN = oNN

            'Display the settings dialog
            DisplaySettings()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only if every check passes. Any failure returns the default False after an
    ''' optional message box, and only the first failing field is reported. The checks run in a
    ''' fixed order: learning rate, individuals, bars, last date, out-of-range samples, the per-side
    ''' fields, then iterations.
    ''' </summary>
    Public Function ValidateInput(ByVal bThrowWarnings As Boolean) As Boolean
        Const sFuncName As String = "ValidateInput"
        Dim sProcessName As String = String.Empty
        Try
            ' Here the learning rate must be strictly positive, while ValidateNNSettings accepts
            ' zero. A rate of 0 therefore fails the full check but passes the side-switch check.
            If mbResearch Then
                If Not IsNumeric(txtLearningRate.Text) OrElse CSng(txtLearningRate.Text) <= 0 Then
                    If bThrowWarnings Then MsgBox(TL("The '" & "Learning Rate" & "' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            End If
            ' At least two individuals are required, so "1" fails and "2" passes.
            If Not IsNumeric(txtNumIndividuals.Text) OrElse CInt(txtNumIndividuals.Text) < 2 Then
                If bThrowWarnings Then MsgBox(TL("The '" & "Num Individuals" & "' value needs to be a numeric value greater than 1!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            If Not IsNumeric(txtBarsPriorTo.Text) OrElse CInt(txtBarsPriorTo.Text) < 1 Then
                If bThrowWarnings Then MsgBox(TL("The '" & "Data Collection Number of Bars" & "' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            If Not IsDate(txtLastDate.Text) Then
                If bThrowWarnings Then MsgBox(TL("The '" & "Data Collection Last Date" & "' value needs to be in date format!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            ' Both bounds are inclusive, so 0 and 49 pass while -1 and 50 fail.
            If Not IsNumeric(txtSamplesOutOfRange.Text) OrElse CInt(txtSamplesOutOfRange.Text) < 0 OrElse CInt(txtSamplesOutOfRange.Text) > 49 Then
                If bThrowWarnings Then MsgBox(TL("The '" & "Percent Samples Within Rescaling Range" & "' value needs to be a positive numeric value between 0 and 49!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            ' Validates the per-side fields of the shown side.
            If Not ValidateNNSettings(bThrowWarnings) Then Exit Function

            ' Zero iterations is accepted. Only negative or non-numeric text fails.
            If Not IsNumeric(txtIterations.Text) OrElse CInt(txtIterations.Text) < 0 Then
                If bThrowWarnings Then MsgBox(TL("The '" & "Max Iterations" & "' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            Return True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, False)
        End Try
    End Function

    ''' <summary>
    ''' Checks only the per-side fields. A failure stops only the write-back at hand, so edits are
    ''' saved again once the fields are valid.
    ''' </summary>
    Private Function ValidateNNSettings(ByVal bThrowWarnings As Boolean) As Boolean
        ' With a zero or negative input count, only this Max Samples check applies and the
        ' hidden-layer and learning-rate checks are skipped. The Inputs text box is converted
        ' without an IsNumeric test, so it must hold a number, as DisplaySettings leaves it.
        If Not IsNumeric(txtMaxSamples.Text) OrElse CInt(txtMaxSamples.Text) < 1 Then
            If bThrowWarnings Then MsgBox(TL("The '" & "Max Samples" & "' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If
        ' The hidden-neuron boxes only need to be valid when the shown network has inputs.
        If CInt(txtInputs.Text) > 0 Then
            If Not IsNumeric(txtHiddenNeurons.Text) OrElse CInt(txtHiddenNeurons.Text) < 1 Then
                If bThrowWarnings Then MsgBox(TL("The '" & "Hidden Neurons" & "' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            ' Zero neurons in the extra layer is valid, matching the "0" that
            ' lstExtraLayer_SelectedIndexChanged writes when the layer is removed.
            If Not IsNumeric(txtHiddenNeuronsEL.Text) OrElse CInt(txtHiddenNeuronsEL.Text) < 0 Then
                If bThrowWarnings Then MsgBox(TL("The '" & "Extra Layer Hidden Neurons" & "' value needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            If mbResearch Then
                If Not IsNumeric(txtLearningRate.Text) OrElse CSng(txtLearningRate.Text) < 0 Then
                    If bThrowWarnings Then MsgBox(TL("The '" & "Learning Rate" & "' value needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' General fields are saved on every change once the whole panel validates. Per-side fields are
    ''' only marked dirty here; they are saved when the side is switched or GetValues runs. In
    ''' parameter mode nothing is saved here, because the restore handlers, which run after this
    ''' one, read the stored values back into the controls.
    ''' </summary>
    Private Sub DirtyEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumIndividuals.TextChanged, txtLastDate.TextChanged, txtBarsPriorTo.TextChanged, txtSamplesOutOfRange.TextChanged, txtIterations.TextChanged, txtHiddenNeurons.TextChanged, txtMaxSamples.TextChanged, txtHiddenNeuronsEL.TextChanged, optCluster.CheckedChanged, optIndividual.CheckedChanged, optAllSymbols.CheckedChanged, optDynamic.CheckedChanged, lstTransferFunction.SelectedIndexChanged, optStatic.CheckedChanged, optHigh.CheckedChanged, optLow.CheckedChanged, optMedium.CheckedChanged, lstDynamicStep.SelectedIndexChanged, optOneSymbol.CheckedChanged
        ' Runs for every text and selection change among the listed controls, including those made
        ' by DisplaySettings. That is why Initialize clears mbDirty after loading.
        Const sFuncName As String = "DirtyEvent"
        Dim sProcessName As String = String.Empty
        Try
            ' In a single-line If the nested If only runs when mbInitialized is True outside
            ' parameter mode, while the dirty flag below is always set.
            If mbInitialized And mdelAddParam Is Nothing Then If ValidateInput(False) Then SaveGeneralSettings()
            ' The flag is set even when validation fails or the panel is in parameter mode, so
            ' Dirty reports any change attempt rather than only saved ones.
            mbDirty = True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try

    End Sub

    ''' <summary>
    ''' Applies only to the shown side. Switching Automatic on immediately overwrites that side's
    ''' shape fields with the computed defaults. Switching it off keeps the values as they are and
    ''' only enables their controls.
    ''' </summary>
    Private Sub chkAutomatic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutomatic.CheckedChanged
        Const sFuncName As String = "chkAutomatic_CheckedChanged"
        Dim sProcessName As String = String.Empty
        Try
            ' In read-only mode the checkbox can still change through DisplaySettings, but nothing
            ' is written and the dirty flag is not set.
            If Not mbEditable Then Exit Sub
            Dim nInputs As Integer
            If mbShowLong Then
                moLongNN.Automatic = chkAutomatic.Checked
                nInputs = moLongNN.Inputs
            Else
                moShortNN.Automatic = chkAutomatic.Checked
                nInputs = moShortNN.Inputs
            End If

            ' SetAutomaticSettings already redisplays the panel. The second DisplaySettings call
            ' repeats it for the side mbShowLong names.
            If chkAutomatic.Checked Then
                SetAutomaticSettings(nInputs, mbShowLong)
                DisplaySettings()
            End If

            ' Always runs, so turning Automatic off re-enables the shape fields.
            EnableControls()

            'Set the dirty flag
            mbDirty = True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Training choice is a general setting, so both networks get the same TrainFor as soon as the
    ''' option is checked, without waiting for SaveGeneralSettings.
    ''' </summary>
    Private Sub optBoth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBoth.CheckedChanged
        Const sFuncName As String = "optBoth_CheckedChanged"
        Dim sProcessName As String = String.Empty
        Try
            ' The event also fires when the option is unchecked. Only the checked option writes
            ' TrainFor, but the dirty flag is set either way.
            If optBoth.Checked Then
                moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuBoth
                moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuBoth
            End If

            'Set the dirty flag
            mbDirty = True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Besides setting TrainFor on both networks, choosing Longs switches the panel to the long
    ''' side.
    ''' </summary>
    Private Sub optLongs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLongs.CheckedChanged
        Const sFuncName As String = "optLongs_CheckedChanged"
        Dim sProcessName As String = String.Empty
        Try
            If optLongs.Checked Then
                moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong
                moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong
                ' The list index changes before mbShowLong. This order lets
                ' lstShowSettings_SelectedIndexChanged save the current edits under the side that
                ' is still shown before the panel switches.
                lstShowSettings.SelectedIndex = 0
                ' Assigned here as well because the list handler changes the flag only when the
                ' per-side fields validate, and does nothing if the index was already 0.
                mbShowLong = True
            End If

            'Set the dirty flag
            mbDirty = True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of optLongs_CheckedChanged: TrainFor on both networks, then a switch to the short
    ''' side.
    ''' </summary>
    Private Sub optShorts_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optShorts.CheckedChanged
        Const sFuncName As String = "optShorts_CheckedChanged"
        Dim sProcessName As String = String.Empty
        Try
            ' Index 1 is set before the flag for the same save-then-switch order as for longs.
            If optShorts.Checked Then
                moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuShort
                moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuShort
                lstShowSettings.SelectedIndex = 1
                mbShowLong = False
            End If

            'Set the dirty flag
            mbDirty = True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the backtest/custom-date pair through optBacktest's event alone, so it runs whenever
    ''' the pair flips.
    ''' </summary>
    Private Sub optBacktest_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBacktest.CheckedChanged
        Const sFuncName As String = "optBacktest_CheckedChanged"
        Dim sProcessName As String = String.Empty
        Try
            ' The bar count is editable only for a custom period.
            txtBarsPriorTo.Enabled = optCustomDate.Checked
            ' In parameter mode the last date stays disabled even for a custom period, matching
            ' Initialize.
            txtLastDate.Enabled = optCustomDate.Checked And mdelAddParam Is Nothing

            'Set the dirty flag
            mbDirty = True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' In parameter mode the option is forced back to the long network's stored value. The short
    ''' network is not consulted, because both hold the same general values.
    ''' </summary>
    Private Sub optDynamic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDynamic.CheckedChanged
        Const sFuncName As String = "optDynamic_CheckedChanged"
        Dim sProcessName As String = String.Empty
        Try
            If Not mdelAddParam Is Nothing Then
                optDynamic.Checked = moLongNN.Dynamic
                Exit Sub
            End If

            ' A dynamic network forces the custom-date period, disables the backtest option and
            ' the last date, and enables the step list. Switching back to static re-enables them
            ' but leaves the custom date checked.
            If optDynamic.Checked Then optCustomDate.Checked = True
            optBacktest.Enabled = Not optDynamic.Checked
            lstDynamicStep.Enabled = optDynamic.Checked
            lblPriorTo.Enabled = Not optDynamic.Checked
            txtLastDate.Enabled = Not optDynamic.Checked
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Outside parameter mode this handler does nothing. DirtyEvent handles the same event and
    ''' saves the change.
    ''' </summary>
    Private Sub optCluster_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCluster.CheckedChanged
        Const sFuncName As String = "optCluster_CheckedChanged"
        Dim sProcessName As String = String.Empty
        Try
            ' In parameter mode the option is reset from moLongNN.Cluster, undoing the click.
            ' Setting Checked raises the event again, but the stored value is unchanged, so it
            ' settles on the second pass.
            If mdelAddParam Is Nothing Then Exit Sub
            optCluster.Checked = moLongNN.Cluster

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same restore-only behaviour as optCluster_CheckedChanged, reading Global from the long
    ''' network.
    ''' </summary>
    Private Sub optAllSymbols_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAllSymbols.CheckedChanged
        Const sFuncName As String = "optAllSymbols_CheckedChanged"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            optAllSymbols.Checked = moLongNN.Global
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' One handler for all three precision options. In parameter mode whichever option the user
    ''' picked is replaced by the one matching moLongNN.Precision (0 Low, 1 Medium, 2 High).
    ''' </summary>
    Private Sub optPrecision_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLow.CheckedChanged, optMedium.CheckedChanged, optHigh.CheckedChanged
        Const sFuncName As String = "optPrecision_CheckedChanged"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Select Case moLongNN.Precision
                Case 0 : optLow.Checked = True
                Case 1 : optMedium.Checked = True
                Case 2 : optHigh.Checked = True
            End Select
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the list in parameter mode with the same value-to-index mapping as DisplaySettings,
    ''' where stored 5 gives index 4 and stored 4 gives index 5.
    ''' </summary>
    Private Sub lstDynamicStep_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDynamicStep.SelectedIndexChanged
        Const sFuncName As String = "lstDynamicStep_SelectedIndexChanged"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Select Case moLongNN.DynamicStep
                Case 0 : lstDynamicStep.SelectedIndex = 0
                Case 1 : lstDynamicStep.SelectedIndex = 1
                Case 2 : lstDynamicStep.SelectedIndex = 2
                Case 3 : lstDynamicStep.SelectedIndex = 3
                Case 5 : lstDynamicStep.SelectedIndex = 4
                Case 4 : lstDynamicStep.SelectedIndex = 5
            End Select
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Transfer function is a per-side field, so in parameter mode the restore reads the network
    ''' matching the list's shown side rather than always the long one.
    ''' </summary>
    Private Sub lstTransferFunction_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTransferFunction.SelectedIndexChanged
        Const sFuncName As String = "lstTransferFunction_SelectedIndexChanged"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            If lstShowSettings.SelectedIndex = 0 Then lstTransferFunction.SelectedIndex = moLongNN.TransferFunction Else lstTransferFunction.SelectedIndex = moShortNN.TransferFunction
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' When the panel is initialized and the per-side fields are valid, it saves them into the side
    ''' being left, then moves mbShowLong to the new side. It always ends by loading the panel from
    ''' the side mbShowLong names.
    ''' </summary>
    Private Sub lstShowSettings_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstShowSettings.SelectedIndexChanged
        Const sFuncName As String = "lstShowSettings_SelectedIndexChanged"
        Dim sProcessName As String = String.Empty
        Try
            ' The colon keeps both statements inside the inner If. When validation fails, nothing
            ' is saved and mbShowLong keeps the old side, so the next line reloads that side's
            ' stored values into the controls.
            If mbInitialized Then If ValidateNNSettings(False) Then SaveSettings(moLongNN.Inputs, moShortNN.Inputs) : mbShowLong = lstShowSettings.SelectedIndex = 0
            DisplaySettings()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Index 0 means the extra layer is present. Outside parameter mode, choosing it proposes a
    ''' neuron count, and removing it zeroes the count. In parameter mode the list is reset to the
    ''' shown side's stored ExtraLayer.
    ''' </summary>
    Private Sub lstExtraLayer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstExtraLayer.SelectedIndexChanged
        Const sFuncName As String = "lstExtraLayer_SelectedIndexChanged"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then
                If lstExtraLayer.SelectedIndex = 0 Then
                    txtHiddenNeuronsEL.Enabled = True
                    ' Proposes two thirds of the first hidden layer, rounded. 15 neurons give 10,
                    ' and 10 neurons give 20 / 3 = 6.67, which CInt rounds to 7. The assignment
                    ' raises TextChanged, so DirtyEvent runs. Non-numeric text in txtHiddenNeurons
                    ' makes CInt throw here.
                    txtHiddenNeuronsEL.Text = CInt((CInt(txtHiddenNeurons.Text) * 2) / 3)
                Else
                    txtHiddenNeuronsEL.Enabled = False
                    txtHiddenNeuronsEL.Text = "0"
                End If
                mbDirty = True
            Else
                If lstShowSettings.SelectedIndex = 0 Then lstExtraLayer.SelectedIndex = IIf(moLongNN.ExtraLayer, 0, 1) Else lstExtraLayer.SelectedIndex = IIf(moShortNN.ExtraLayer, 0, 1)
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking either symbol option in parameter mode reports the "Symbol Network" field to the
    ''' delegate as a Boolean with the arguments True, -1, 0 and 1.
    ''' </summary>
    Private Sub optSymbol_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optAllSymbols.MouseUp, optOneSymbol.MouseUp
        Const sFuncName As String = "optSymbol_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            ' A three-element array (indices 0 to 2) in which only index 2 is filled with the
            ' field name. The other two entries stay Nothing, and every mouse-up handler below
            ' uses the same layout.
            Dim saTemp(2) As String
            saTemp(2) = "Symbol Network"
            mdelAddParam(saTemp, enuFieldType.enuBoolean, True, -1, 0, 1)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Both the static and the dynamic option report the single "Dynamic Network" field, since they
    ''' are the two states of one Boolean.
    ''' </summary>
    Private Sub optDynamic_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optDynamic.MouseUp, optStatic.MouseUp
        Const sFuncName As String = "optDynamic_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = "Dynamic Network"
            mdelAddParam(saTemp, enuFieldType.enuBoolean, True, -1, 0, 1)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports "Dynamic Step" as a Double field with the arguments False, 0, 5 and 1.
    ''' </summary>
    Private Sub lstDynamicStep_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstDynamicStep.MouseUp
        Const sFuncName As String = "lstDynamicStep_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = "Dynamic Step"
            mdelAddParam(saTemp, enuFieldType.enuDouble, False, 0, 5, 1)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Both the cluster and the individual option report the one "Cluster Network" field.
    ''' </summary>
    Private Sub optCluster_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optCluster.MouseUp, optIndividual.MouseUp
        Const sFuncName As String = "optCluster_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = "Cluster Network"
            mdelAddParam(saTemp, enuFieldType.enuBoolean, True, -1, 0, 1)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports "Number of Individuals" as a Double field with the arguments False, 0, 0 and 0, the
    ''' same pattern used for the other text-box fields below.
    ''' </summary>
    Private Sub txtNumIndividuals_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtNumIndividuals.MouseUp
        Const sFuncName As String = "txtNumIndividuals_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = "Number of Individuals"
            mdelAddParam(saTemp, enuFieldType.enuDouble, False, 0, 0, 0)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports "Number of Bars". txtLastDate has no matching handler and stays disabled in
    ''' parameter mode.
    ''' </summary>
    Private Sub txtBarsPriorTo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBarsPriorTo.MouseUp
        Const sFuncName As String = "txtBarsPriorTo_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = "Number of Bars"
            mdelAddParam(saTemp, enuFieldType.enuDouble, False, 0, 0, 0)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports "Samples Out of Range" with the same Double arguments as the other text boxes.
    ''' </summary>
    Private Sub txtSamplesOutOfRange_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSamplesOutOfRange.MouseUp
        Const sFuncName As String = "txtSamplesOutOfRange_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = "Samples Out of Range"
            mdelAddParam(saTemp, enuFieldType.enuDouble, False, 0, 0, 0)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports "Iterations"; iterations are a general field, so the name carries no side prefix.
    ''' </summary>
    Private Sub txtIterations_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtIterations.MouseUp
        Const sFuncName As String = "txtIterations_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = "Iterations"
            mdelAddParam(saTemp, enuFieldType.enuDouble, False, 0, 0, 0)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' One handler for all three precision options. It reports "Precision" as a Double with the
    ''' arguments False, 0, 2 and 1.
    ''' </summary>
    Private Sub optLowMediumHigh_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optLow.MouseUp, optMedium.MouseUp, optHigh.MouseUp
        Const sFuncName As String = "optLowMediumHigh_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = "Precision"
            mdelAddParam(saTemp, enuFieldType.enuDouble, False, 0, 2, 1)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Per-side fields get a "Long" or "Short" prefix taken from the list's shown side. For
    ''' example, with the short side shown the name sent is "Short Transfer Function".
    ''' </summary>
    Private Sub lstTransferFunction_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstTransferFunction.MouseUp
        Const sFuncName As String = "lstTransferFunction_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = IIf(lstShowSettings.SelectedIndex = 0, "Long", "Short") & " Transfer Function"
            mdelAddParam(saTemp, enuFieldType.enuBoolean, True, -1, 0, 1)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports "Long Hidden Neurons" or "Short Hidden Neurons", depending on the list's shown side.
    ''' </summary>
    Private Sub txtHiddenNeurons_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtHiddenNeurons.MouseUp
        Const sFuncName As String = "txtHiddenNeurons_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = IIf(lstShowSettings.SelectedIndex = 0, "Long", "Short") & " Hidden Neurons"
            mdelAddParam(saTemp, enuFieldType.enuDouble, False, 0, 0, 0)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the shown side's "Max Samples" field with a "Long" or "Short" prefix.
    ''' </summary>
    Private Sub txtMaxSamples_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxSamples.MouseUp
        Const sFuncName As String = "txtMaxSamples_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = IIf(lstShowSettings.SelectedIndex = 0, "Long", "Short") & " Max Samples"
            mdelAddParam(saTemp, enuFieldType.enuDouble, False, 0, 0, 0)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the shown side's "Hidden Neurons EL" field with a "Long" or "Short" prefix.
    ''' </summary>
    Private Sub txtHiddenNeuronsEL_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtHiddenNeuronsEL.MouseUp
        Const sFuncName As String = "txtHiddenNeuronsEL_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = IIf(lstShowSettings.SelectedIndex = 0, "Long", "Short") & " Hidden Neurons EL"
            mdelAddParam(saTemp, enuFieldType.enuDouble, False, 0, 0, 0)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the shown side's "Extra Layer" field with the same Boolean arguments as the other
    ''' option fields.
    ''' </summary>
    Private Sub lstExtraLayer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstExtraLayer.MouseUp
        Const sFuncName As String = "lstExtraLayer_MouseUp"
        Dim sProcessName As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            Dim saTemp(2) As String
            saTemp(2) = IIf(lstShowSettings.SelectedIndex = 0, "Long", "Short") & " Extra Layer"
            mdelAddParam(saTemp, enuFieldType.enuBoolean, True, -1, 0, 1)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, True)
        End Try
    End Sub

    ''' <summary>
    ''' True once any watched control has changed since Initialize, even if the value was not saved
    ''' or was later set back.
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean
        Get
            Const sFuncName As String = "Dirty"
            Dim sProcessName As String = String.Empty
            Try
                Return mbDirty
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcessName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcessName, False)
            End Try
        End Get
    End Property
End Class
