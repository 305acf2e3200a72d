' Trains a long network and a short network for one symbol and saves each result. The loops run
' over cluster individuals and, for dynamic networks, over date windows. Run fetches samples for
' each side, resizes and rescales them, then calls RunNetwork, which does online training and then
' batch training and saves the network. While training runs, the OTRun and BTRun events of
' whichever network is assigned to moNeuralNet drive the status bar and the certainty plot. The
' Stop and Reset buttons call Quit on that network, and mbQuit, set from the training calls, ends
' both loops. The process queue stays paused for the whole of Run.
Imports OTBase2009
Imports OTUtility2009

Public Class frmNNRun
    Inherits frmBase

    ''' <summary>
    ''' The network being trained right now. Run points it at oLongNN or oShortNN in turn, so the
    ''' handled events always come from the active side. It is set to Nothing once Run finishes, and
    ''' FormClosed checks for that.
    ''' </summary>
    Private WithEvents moNeuralNet As CNeuralNetwork
    Private WithEvents ctlFitnessCurve1 As OTUtility2009.ctlCurvePlot
    ''' <summary>
    ''' Set from the return values of PerformOnlineTrain and PerformBatchTrain, and cleared at the
    ''' start of each RunNetwork call. Run checks it to skip the short side and to leave both loops.
    ''' </summary>
    Private mbQuit As Boolean

    ''' <summary>
    ''' Last batch iteration of the most recent RunNetwork call. While a short network trains, it
    ''' still holds the long run's count, which BTRun uses as the length of the long curve.
    ''' </summary>
    Private mnLastIter As Integer
    ''' <summary>
    ''' PrepareControls sizes these to 0..Epochs. Batch training fills them per epoch, and BTRun
    ''' reads the entry at the current epoch.
    ''' </summary>
    Private mafCertaintyLong() As Single
    Private mafCertaintyShort() As Single
    ''' <summary>
    ''' Side chosen by the latest PrepareControls call; the event handlers use it for labels and to
    ''' pick the plot layout.
    ''' </summary>
    Private mbLong As Boolean
    ''' <summary>
    ''' Number of long samples left after ResizeDataSet, shown by OTRun as the sample total;
    ''' mnNumShorts is the same for shorts.
    ''' </summary>
    Private mnNumLongs As Integer
    Private WithEvents ctlNNSettings1 As ctlNNSettings

    Private mnNumShorts As Integer

    ''' <summary>
    ''' Creates the designer's controls and the two run-time controls that InitializeNSComponents
    ''' puts in the places of their placeholder labels when the form loads.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ctlFitnessCurve1 = New OTUtility2009.ctlCurvePlot
        ctlNNSettings1 = New ctlNNSettings
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ctlFitnessCurve1.SetControlSize(lblctlFitnessCurve1)

        ctlNNSettings1.SetControlSize(lblctlNNSettings1)
    End Sub

    ''' <summary>
    ''' Run later replaces the caption through PrepareControls, adding symbol, individual and end
    ''' date.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Text = TL("Train NN")

        fraCertaintyResults.Text = TL("Certainty Results")

        cmdStopNN.Text = TL("&Stop")

        cmdOk.Text = TL("&OK")
    End Sub

    ''' <summary>
    ''' Quits without disabling cmdStopNN. RunNetwork saves only if training did not quit or
    ''' cmdStopNN is disabled, so a quit caused here discards the network.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Dim sError As String = String.Empty
        Try
            Dim sMessage As String
            sMessage = "Do you want to stop training and discard the current network?"
            If MsgBox(TL(sMessage), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, TL("Reset")) = MsgBoxResult.Yes Then
                sbMainStatus.Panels(0).Text = TL("Wait please...")
                sbMainStatus.Panels(1).Text = TL("")
                moNeuralNet.Quit(True)
            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sError, True)

        End Try

    End Sub

    ''' <summary>
    ''' Disabling cmdStopNN after Quit is what makes RunNetwork still save the partly trained
    ''' network. RunNetwork enables the button again after saving.
    ''' </summary>
    Private Sub cmdStopNN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStopNN.Click
        Dim sError As String = String.Empty

        Try
            Dim sMessage As String
            sMessage = "The training process is not over.  Do you want to stop and save the current network?"
            If MsgBox(TL(sMessage), MsgBoxStyle.OKCancel Or _
                MsgBoxStyle.Question, TL("Stop Training")) = MsgBoxResult.Ok Then

                sbMainStatus.Panels(0).Text = TL("Wait please...")
                sbMainStatus.Panels(1).Text = TL("")
                moNeuralNet.Quit(True)
                cmdStopNN.Enabled = False
            End If
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sError, True)

        End Try

    End Sub

    ''' <summary>
    ''' Raised during online training, once per sample.
    ''' </summary>
    Private Sub moNeuralNet_OTRun(ByVal nSample As Integer) Handles moNeuralNet.OTRun
        Dim sError As String = String.Empty

        Try
            ' Updates only while the status bar still belongs to a form, so late events after it
            ' is released change nothing.
            If sbMainStatus.FindForm Is Nothing = False Then
                ' nSample is zero-based, so it is shown plus one against the sample count of
                ' the current side.
                sbMainStatus.Panels(0).Text = TL("Initializing Network for " & _
                    IIf(mbLong = True, "Longs", "Shorts") & " - Sample: " & nSample + 1 & " of " & _
                    IIf(mbLong = True, mnNumLongs, mnNumShorts))

                sbMainStatus.Panels(1).Text = TL("")
            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sError, True)

        End Try

    End Sub

    ''' <summary>
    ''' Raised once per batch epoch. It shows certainty, redraws the curve from epoch 2 on, and
    ''' estimates the time left.
    ''' </summary>
    Private Sub moNeuralNet_BTRun(ByVal nEpoch As Integer, ByVal afCertainty() As Single) Handles moNeuralNet.BTRun
        Dim nMinutesRemaining As Integer
        Dim sError As String = String.Empty

        ' Static locals keep their values between calls and between runs; epoch 1 resets the start
        ' time.
        Static nHourStart As Integer
        Static nMinuteStart As Integer
        Static nSecondStart As Integer
        Static nMSStart As Integer
        Static fEpochMinutes As Single

        Try
            ' A negative certainty is shown as 0.
            If sbMainStatus.FindForm Is Nothing = False Then
                sbMainStatus.Panels(0).Text = TL("Training Network for " & _
                    IIf(mbLong = True, "Longs", "Shorts") & " - Epoch: " & nEpoch & ". Certainty: " & IIf(afCertainty(nEpoch) > 0, afCertainty(nEpoch), 0) & " %.")

                If nEpoch = 1 Then
                    nHourStart = DateTime.Now.Hour
                    nMinuteStart = DateTime.Now.Minute
                    nSecondStart = DateTime.Now.Second
                    nMSStart = DateTime.Now.Millisecond
                End If

                ' Minutes per epoch are measured once, as the time from epoch 1 to epoch 2.
                ' Example: epoch 1 at 10:59:30.000 and epoch 2 at 11:00:15.500 gives 60 - 59 -
                ' 0.25 + 0.0083, about 0.758 minutes.
                If nEpoch = 2 Then
                    fEpochMinutes = ((DateTime.Now.Hour - nHourStart) * 60) + (DateTime.Now.Minute - nMinuteStart) + ((DateTime.Now.Second - nSecondStart) / 60) + ((DateTime.Now.Millisecond - nMSStart) / (60 * 1000))
                    ' Past midnight the hours run from 0 again, so a day is added back.
                    If fEpochMinutes < 0 Then fEpochMinutes = fEpochMinutes + 24 * 60
                End If

                ' From epoch 2 on, a per-epoch time exists, so the plot and estimate can be
                ' updated.
                If nEpoch > 1 Then

                    If mbLong = True Then
                        Call ctlFitnessCurve1.Initialize(TL("Certainty"), "", TL("Epochs"), 99, nEpoch, Nothing, Nothing, mafCertaintyLong, 0, Nothing, Nothing, False)
                    Else
                        'For Short Run, we want to see the Long training run
                        Call ctlFitnessCurve1.Initialize(TL("Certainty"), "", TL("Epochs"), 99, mnLastIter, Nothing, Nothing, mafCertaintyLong, nEpoch, Nothing, mafCertaintyShort, False)
                    End If

                    ctlFitnessCurve1.Refresh()

                    ' Example: Epochs 100, nEpoch 10, 0.758 min per epoch gives 90 × 0.758 =
                    ' 68.25, which is stored in the Integer as 68.
                    nMinutesRemaining = (moNeuralNet.Epochs - nEpoch) * fEpochMinutes

                    sbMainStatus.Panels(1).Text = TL(nMinutesRemaining & " minute" & IIf(nMinutesRemaining <> 1, "s", "") & " remaining.")
                End If
            End If
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sError, True)

        End Try
    End Sub

    ''' <summary>
    ''' The status bar is released before closing, so OTRun and BTRun stop writing to it.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim sError As String = String.Empty

        Try
            sbMainStatus.Dispose()

            Me.Close()

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sError, True)

        End Try

    End Sub

    ''' <summary>
    ''' Skipped when Run has already finished, because Run sets moNeuralNet to Nothing.
    ''' </summary>
    Private Sub frmNNRun_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim sError As String = String.Empty

        Try
            If moNeuralNet Is Nothing = False Then moNeuralNet.Quit(True)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sError, True)

        End Try

    End Sub

    ''' <summary>
    ''' Outer loop runs once per cluster individual and inner loop once per dynamic window. Both
    ''' counts come from oLongNN's Dynamic and Cluster flags, so the short side uses the same
    ''' counts. Each pass handles the long side, then the short side.
    ''' </summary>
    Public Sub Run(ByVal sUniqueID As String, _
                   ByVal sSymbol As String, _
                   ByVal atDynamicNN() As CDynamicClusterNetwork, _
                   ByVal oLongNN As CNeuralNetwork, _
                   ByVal oShortNN As CNeuralNetwork, _
                   ByVal anLongInputTypes() As Integer, _
                   ByVal anShortInputTypes() As Integer, _
                   ByVal bCheckConvergence As Boolean)

        Dim afSampledDataSet(,) As Single
        Dim afSampledTarget() As Single
        Dim afScaledDataSet(,) As Single
        Dim afScaledTarget() As Single

        Dim sError As String = String.Empty

        Try
            Dim afRawInputsData(,) As Single
            Dim afRawOutputs() As Single
            Dim bEmptyNetwork As Boolean
            Dim tLastDataCollectionDate As DateTime
            Dim tFirstDataCollectionDate As DateTime
            Dim nLongDataSetSize As Integer
            Dim nShortDataSetSize As Integer
            Dim nCluster As Integer
            Dim nDynamic As Integer

            ' Stay 1 when the network is not dynamic or clustered, giving exactly one pass.
            Dim nNumDynamicNN As Integer = 1
            Dim nNumClusterNN As Integer = 1

            ' Default window is 1970-01-01 to today, used by non-dynamic networks. Dynamic
            ' networks replace it with the window of atDynamicNN before training.
            tLastDataCollectionDate = Today
            tFirstDataCollectionDate = #1/1/1970#

            ' Kept paused until the Finally block below, which also runs if training throws.
            goProcess.PauseQueue(True)

            Try
                goProcess.DoEvents(True)

                cmdStopNN.Enabled = True
                cmdReset.Enabled = True

                If oLongNN.Dynamic = True Then
                    If atDynamicNN Is Nothing = False Then
                        nNumDynamicNN = atDynamicNN.Length
                    End If
                End If

                If oLongNN.Cluster = True Then
                    nNumClusterNN = oLongNN.NumIndividuals
                End If

                ' A fresh network so that the Quit(False) after the loops has an object even when
                ' neither side is trained.
                moNeuralNet = New CNeuralNetwork

                For nCluster = 0 To nNumClusterNN - 1
                    For nDynamic = 0 To nNumDynamicNN - 1

                        If oLongNN Is Nothing = False Then
                            If oLongNN.Inputs > 0 Then
                                If oLongNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuShort Then

                                    ' Assigning to the WithEvents field moves the OTRun and BTRun
                                    ' handlers onto this network.
                                    moNeuralNet = oLongNN

                                    'Load Long Network, If it Exists
                                    If moNeuralNet.Dynamic = True Then
                                        If atDynamicNN Is Nothing = True Then
                                            ' Leaves only the inner dynamic loop.
                                            Exit For
                                        End If

                                        ' If a saved network already exists for this window and
                                        ' individual, LoadNetwork succeeds and this side is not
                                        ' retrained. Non-dynamic networks always retrain.
                                        bEmptyNetwork = Not moNeuralNet.LoadNetwork(True, sUniqueID, _
                                            sSymbol, atDynamicNN(nDynamic).EndDataCollection, nCluster)

                                        If bEmptyNetwork = True Then
                                            tFirstDataCollectionDate = atDynamicNN(nDynamic).StartDataCollection
                                            tLastDataCollectionDate = atDynamicNN(nDynamic).EndDataCollection
                                        End If
                                    Else
                                        bEmptyNetwork = True
                                    End If

                                    If bEmptyNetwork = True Then

                                        PrepareControls(oLongNN, oShortNN, True, nCluster, sSymbol, tFirstDataCollectionDate, tLastDataCollectionDate)

                                        sbMainStatus.Panels(0).Text = TL("Getting Data Samples for Long Network.")

                                        ' The size is read first so the raw arrays can be
                                        ' allocated: rows are samples and columns are inputs.
                                        nLongDataSetSize = moNeuralNet.GetDataSetSize(sUniqueID, True, sSymbol, tFirstDataCollectionDate, tLastDataCollectionDate)

                                        If nLongDataSetSize > 0 Then

                                            ReDim afRawInputsData(0 To nLongDataSetSize - 1, 0 To moNeuralNet.Inputs - 1)
                                            ReDim afRawOutputs(0 To nLongDataSetSize - 1)

                                            ' The count stored in Longs here is overwritten by the
                                            ' resized count a few lines below.
                                            moNeuralNet.Longs = moNeuralNet.GetDataSet(sUniqueID, moNeuralNet.Inputs, afRawInputsData, afRawOutputs, True, sSymbol, tFirstDataCollectionDate, tLastDataCollectionDate) - 1

                                            sbMainStatus.Panels(0).Text = TL("Resizing Data Set for Long Network.")
                                            ' ResizeDataSet samples into the afSampled* buffers,
                                            ' and RescaleDataSet rescales those into the afScaled*
                                            ' buffers that are trained. The short path below
                                            ' reuses the same buffers in the same way.
                                            mnNumLongs = moNeuralNet.ResizeDataSet(moNeuralNet.Inputs, afRawInputsData, afRawOutputs, afSampledDataSet, afSampledTarget, nLongDataSetSize, moNeuralNet.MaxSamples)

                                            moNeuralNet.Longs = mnNumLongs
                                            sbMainStatus.Panels(0).Text = TL("Rescaling Data Samples for Long Network.")
                                            moNeuralNet.RescaleDataSet(moNeuralNet.Inputs, afSampledDataSet, afSampledTarget, afScaledDataSet, afScaledTarget, mnNumLongs, anLongInputTypes, False)

                                            sbMainStatus.Panels(0).Text = TL("Training Neural Network for Longs.")
                                            ' mafCertaintyLong is passed ByRef, so batch training
                                            ' writes long certainty into the array BTRun plots.
                                            RunNetwork(sUniqueID, afScaledDataSet, afScaledTarget, mafCertaintyLong, True, sSymbol, tLastDataCollectionDate, nCluster, bCheckConvergence)
                                        End If

                                        ' Called after each long attempt, even when the data set
                                        ' was empty.
                                        ctlNNSettings1.Terminate()

                                    End If
                                End If
                            End If
                        End If

                        'Load Short Network, If it Exists
                        If oShortNN Is Nothing = False Then
                            If oShortNN.Inputs > 0 Then
                                If oShortNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuLong Then

                                    ' A quit during long training skips the short side of this
                                    ' pass.
                                    If mbQuit = True Then Exit For

                                    moNeuralNet = oShortNN

                                    'Load Short Network, If it Exists
                                    If moNeuralNet.Dynamic = True Then
                                        If atDynamicNN Is Nothing = True Then
                                            Exit For
                                        End If

                                        bEmptyNetwork = Not moNeuralNet.LoadNetwork(False, sUniqueID, _
                                            sSymbol, atDynamicNN(nDynamic).EndDataCollection, nCluster)

                                        If bEmptyNetwork = True Then
                                            tFirstDataCollectionDate = atDynamicNN(nDynamic).StartDataCollection
                                            tLastDataCollectionDate = atDynamicNN(nDynamic).EndDataCollection
                                        End If
                                    Else
                                        bEmptyNetwork = True
                                    End If

                                    If bEmptyNetwork = True Then

                                        ' The short side reuses the window dates left by the long
                                        ' side, unless its own dynamic window replaces them.
                                        PrepareControls(oLongNN, oShortNN, False, nCluster, sSymbol, tFirstDataCollectionDate, tLastDataCollectionDate)

                                        sbMainStatus.Panels(0).Text = TL("Getting Data Samples for Short Network.")

                                        nShortDataSetSize = moNeuralNet.GetDataSetSize(sUniqueID, False, sSymbol, tFirstDataCollectionDate, tLastDataCollectionDate)

                                        If nShortDataSetSize > 0 Then

                                            ReDim afRawInputsData(0 To nShortDataSetSize - 1, 0 To moNeuralNet.Inputs - 1)
                                            ReDim afRawOutputs(0 To nShortDataSetSize - 1)

                                            moNeuralNet.Shorts = moNeuralNet.GetDataSet(sUniqueID, moNeuralNet.Inputs, afRawInputsData, afRawOutputs, False, sSymbol, tFirstDataCollectionDate, tLastDataCollectionDate) - 1

                                            sbMainStatus.Panels(0).Text = TL("Resizing Data Set for Short Network.")
                                            ' Reuses the sampled and scaled buffers from the long
                                            ' side, overwriting them.
                                            mnNumShorts = moNeuralNet.ResizeDataSet(moNeuralNet.Inputs, afRawInputsData, afRawOutputs, afSampledDataSet, afSampledTarget, nShortDataSetSize, moNeuralNet.MaxSamples)

                                            moNeuralNet.Shorts = mnNumShorts
                                            sbMainStatus.Panels(0).Text = TL("Rescaling Data Samples for Short Network.")
                                            moNeuralNet.RescaleDataSet(moNeuralNet.Inputs, afSampledDataSet, afSampledTarget, afScaledDataSet, afScaledTarget, mnNumShorts, anShortInputTypes, False)

                                            sbMainStatus.Panels(0).Text = TL("Training Neural Network for Shorts.")
                                            RunNetwork(sUniqueID, afScaledDataSet, afScaledTarget, mafCertaintyShort, False, sSymbol, tLastDataCollectionDate, nCluster, bCheckConvergence)
                                        End If

                                        ctlNNSettings1.Terminate()
                                    End If
                                End If
                            End If
                        End If

                        ' mbQuit ends the inner loop here and the outer loop below, so no further
                        ' individuals or windows are trained.
                        If mbQuit = True Then Exit For
                    Next

                    If mbQuit = True Then Exit For
                Next

                ' Cleanup order: stop the network, disable both buttons, release the status bar,
                ' then clear moNeuralNet so FormClosed does not call Quit again.
                moNeuralNet.Quit(False)
                cmdStopNN.Enabled = False
                cmdReset.Enabled = False

                sbMainStatus.Dispose()

                moNeuralNet = Nothing

                goProcess.DoEvents(True)

                Me.Close()

            Finally
                goProcess.PauseQueue(False)
            End Try

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sError, False)

        End Try
    End Sub

    ''' <summary>
    ''' Sets mbLong and the certainty array for the side about to train, resets the settings
    ''' control, and builds the caption. Example: symbol X, clustered, individual 0 gives "Train NN
    ''' - Symbol: X - Individual: 1".
    ''' </summary>
    Private Sub PrepareControls(ByVal oLongNN As CNeuralNetwork, _
                                ByVal oShortNN As CNeuralNetwork, _
                                ByVal bLong As Boolean, _
                                ByVal nIndividual As Integer, _
                                ByVal sSymbol As String, _
                                ByVal dStartDate As Date, _
                                ByVal dEndDate As Date)
        Dim sTitle As String

        mbLong = bLong

        ctlNNSettings1.Initialize(oLongNN, oShortNN, bLong, False, False, Nothing)
        ctlNNSettings1.Refresh()

        If bLong = True Then
            ' ReDim with upper bound Epochs gives Epochs + 1 entries, so each epoch number can
            ' index directly.
            ReDim mafCertaintyLong(moNeuralNet.Epochs)
        Else
            ReDim mafCertaintyShort(moNeuralNet.Epochs)
        End If


        ' sTitle starts as Nothing, which VB joins as an empty string when no symbol is given.
        If sSymbol Is Nothing = False AndAlso sSymbol <> vbNullString Then
            sTitle = TL(" - Symbol: " & sSymbol)
        End If

        If moNeuralNet.Cluster = True Then
            sTitle = TL(sTitle & " - Individual: " & nIndividual + 1)
        End If

        If moNeuralNet.Dynamic = True Then
            sTitle = TL(sTitle & " - End Date: " & dEndDate)
        End If

        Me.Text = TL("Train NN" & sTitle)
    End Sub

    ''' <summary>
    ''' Trains one prepared data set in two stages and saves the result unless training was
    ''' discarded. The network is reset afterwards whatever the outcome.
    ''' </summary>
    Private Sub RunNetwork(ByVal sUniqueID As String, _
                           ByVal afDataSet(,) As Single, _
                           ByVal afTarget() As Single, _
                           ByRef afCertainty() As Single, _
                           ByVal bLong As Boolean, _
                           ByVal sSymbol As String, _
                           ByVal dEndDate As Date, _
                           ByVal nIndividual As Integer, _
                           ByVal bCheckConvergence As Boolean)

        Dim fLearningRate As Single
        Dim nLastIter As Integer

        moNeuralNet.InitializeNetwork()

        ' The configured rate is kept for batch training; 0 means 0.05. Example: LearningRate 0
        ' gives online at 0.01, then batch at 0.05.
        fLearningRate = IIf(moNeuralNet.LearningRate <> 0, moNeuralNet.LearningRate, 0.05)

        mbQuit = False
        moNeuralNet.LearningRate = 0.01

        ' Online training always runs at 0.01. Batch training runs only if online training did not
        ' quit.
        mbQuit = moNeuralNet.PerformOnlineTrain(afDataSet, afTarget)
        If mbQuit = False Then
            moNeuralNet.LearningRate = fLearningRate

            mbQuit = moNeuralNet.PerformBatchTrain(afDataSet, afTarget, afCertainty, nLastIter, bCheckConvergence)
            mnLastIter = nLastIter
        End If

        ' Saves on normal completion, or after Stop, which disables cmdStopNN. Reset leaves it
        ' enabled, so nothing is saved.
        If mbQuit = False Or cmdStopNN.Enabled = False Then
            ' If online training quit, nLastIter is still 0 when it is passed here.
            moNeuralNet.SetCertainty(nLastIter, afCertainty)
            moNeuralNet.SaveNetwork(bLong, sUniqueID, sSymbol, dEndDate, nIndividual)
            ' Enabled again so Stop works for the next network in the loop.
            cmdStopNN.Enabled = True
        End If

        moNeuralNet.ResetNetwork()

    End Sub

End Class
