Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' One test a job, through the library as the host joins it.
''' </summary>
Public Class JobTests

    Friend Shared Function Find(Of T As Control)(ByVal oParent As Control, ByVal sName As String) As T
        ' Searches all descendants by Name and takes the first match. A control that is renamed or
        ' missing throws here, which fails the test.
        Return DirectCast(oParent.Controls.Find(sName, True)(0), T)
    End Function

    ''' <summary>
    ''' The settings panel on a form of its own, as a host shows it.
    ''' </summary>
    Friend Shared Function ShowPanel(ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork, _
                                     ByVal delAddParam As OTBase2009.CStrategyBlockBase.DelegateAddStrategyFinderParameter) As ctlNNSettings
        ' The form is shown before Initialize, so the panel has loaded when it is filled.
        Dim oForm As New Form
        Dim oPanel As New ctlNNSettings
        oForm.Controls.Add(oPanel)
        oForm.Show()
        oPanel.Initialize(oLongNN, oShortNN, True, True, False, delAddParam)
        Return oPanel
    End Function

    <Fact>
    Public Sub SettingsPanelEditsBothSidesAndTheGeneralSettings()
        Dim oLongNN As CNeuralNetwork = NewNetwork("a.db"), oShortNN As CNeuralNetwork = NewNetwork("a.db")
        Dim oPanel As ctlNNSettings = ShowPanel(oLongNN, oShortNN, Nothing)
        Dim bShowLong As Boolean

        ' Automatic is turned off so the hidden-neuron and sample boxes take the typed values.
        Find(Of CheckBox)(oPanel, "chkAutomatic").Checked = False
        Find(Of TextBox)(oPanel, "txtHiddenNeurons").Text = "7"
        ' The box is cleared before 600 is typed, so an empty value passes through the panel on
        ' the way, as it would while typing.
        Find(Of TextBox)(oPanel, "txtMaxSamples").Text = ""
        Find(Of TextBox)(oPanel, "txtMaxSamples").Text = "600"
        ' Selecting index 1 switches the side-specific boxes from long to short. The asserts show
        ' long keeps 7 hidden neurons and 600 samples, while short gets 900 samples and keeps 3
        ' hidden neurons.
        Find(Of ComboBox)(oPanel, "lstShowSettings").SelectedIndex = 1
        Find(Of TextBox)(oPanel, "txtMaxSamples").Text = "900"
        ' Iterations, Cluster and the date option are general settings, and the asserts expect
        ' both networks to receive them.
        Find(Of TextBox)(oPanel, "txtIterations").Text = "123"
        Find(Of RadioButton)(oPanel, "optCluster").Checked = True
        Find(Of RadioButton)(oPanel, "optCustomDate").Checked = True
        ' Choosing a custom date enables the last-date box.
        Assert.True(Find(Of TextBox)(oPanel, "txtLastDate").Enabled)
        Assert.True(oPanel.ValidateInput(False))
        oPanel.GetValues(oLongNN, oShortNN, bShowLong)
        oPanel.FindForm().Close()

        ' bShowLong is False because the panel was left on the short side.
        Assert.False(bShowLong)
        Assert.Equal(7S, oLongNN.HiddenNeurons)
        Assert.Equal(600, oLongNN.MaxSamples)
        Assert.False(oLongNN.Automatic)
        Assert.Equal(900, oShortNN.MaxSamples)
        Assert.Equal(3S, oShortNN.HiddenNeurons)
        Assert.Equal({123, 123}, {oLongNN.Epochs, oShortNN.Epochs})
        Assert.True(oLongNN.Cluster AndAlso oShortNN.Cluster)
        ' Path is not edited in the panel and comes back unchanged.
        Assert.Equal("a.db", oShortNN.Path)
    End Sub

    <Fact>
    Public Sub SettingsPanelHandsClickedParametersToTheOptimiser()
        Dim asNames As New List(Of String)
        Dim oLongNN As CNeuralNetwork = NewNetwork("a.db"), oShortNN As CNeuralNetwork = NewNetwork("a.db")
        Dim oPanel As ctlNNSettings = ShowPanel(oLongNN, oShortNN, Sub(asParameter, nType, bSwitch, fLow, fHigh, fStep) asNames.Add(asParameter(2)))
        ' OnMouseUp is protected, so reflection raises it to simulate releasing a click on each
        ' control.
        Dim oClick As Reflection.MethodInfo = GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim bShowLong As Boolean

        ' Each click hands that setting to the delegate. The names asserted below arrive in click
        ' order, with asParameter(2) as the name.
        For Each sName As String In {"txtHiddenNeurons", "optCluster", "lstDynamicStep"}
            oClick.Invoke(Find(Of Control)(oPanel, sName), {New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0)})
        Next
        ' The asserts check that these option changes do not reach the networks when a parameter
        ' delegate is given: Cluster stays False and the short precision stays 2.
        Find(Of RadioButton)(oPanel, "optCluster").Checked = True
        Find(Of RadioButton)(oPanel, "optHigh").Checked = False
        Find(Of RadioButton)(oPanel, "optLow").Checked = True
        oPanel.GetValues(oLongNN, oShortNN, bShowLong)
        oPanel.FindForm().Close()

        Assert.Equal({"Long Hidden Neurons", "Cluster Network", "Dynamic Step"}, asNames)
        Assert.False(oLongNN.Cluster)
        Assert.Equal(2, oShortNN.Precision)
    End Sub

    <Fact>
    Public Sub TrainingDialogTrainsAndSavesBothSides()
        Dim sPath As String = NewDatabase()
        ' Thirty samples are collected on each side for one symbol before training.
        CollectSamples(sPath, True, "AAA", 30, #1/1/2024#)
        CollectSamples(sPath, False, "AAA", 30, #1/1/2024#)
        Dim oForm As New frmNNRun
        Dim nLong, nShort As Integer
        Dim afLong() As Single = Nothing, afShort() As Single = Nothing

        oForm.Show()
        oForm.Run(ID, "AAA", Nothing, NewNetwork(sPath), NewNetwork(sPath), {0, 0}, {0, 0}, True)

        ' Run returns only once the form has been disposed.
        Assert.True(oForm.IsDisposed)
        ' For both sides, the epoch count must lie between 3 and 30 and the second stored
        ' certainty between 1 and 100.
        NewNetwork(sPath).GetCertainty(sPath, ID, False, "AAA", Today, 0, nLong, afLong, nShort, afShort)
        Assert.InRange(nLong, 3, 30)
        Assert.InRange(nShort, 3, 30)
        Assert.InRange(afLong(2), 1, 100)
        Assert.InRange(afShort(2), 1, 100)
    End Sub

    <Fact>
    Public Sub TrainingDialogStopSavesTheRunSoFarWhileResetAndCloseDiscardIt()
        ' Each action gets a fresh database, so no run carries over into the next.
        For Each sAction As String In {"Stop", "Reset", "Close"}
            Dim sPath As String = NewDatabase()
            CollectSamples(sPath, True, "AAA", 30, #1/1/2024#)
            CollectSamples(sPath, False, "AAA", 30, #1/1/2024#)
            Dim oLongNN As CNeuralNetwork = NewNetwork(sPath)
            ' Manual and 500 epochs keep the run going long enough for the action at epoch 5 to
            ' interrupt it.
            oLongNN.Manual = True
            oLongNN.Epochs = 500
            Dim oForm As New frmNNRun
            Dim oAnswer As New Timer
            oAnswer.Interval = 100
            ' Every 100 ms, any open form other than the training form gets an answer: OK for
            ' Stop, Yes for Reset and Close.
            AddHandler oAnswer.Tick, Sub()
                                         For Each oMessage As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o IsNot oForm).ToArray()
                                             oMessage.DialogResult = If(sAction = "Stop", DialogResult.OK, DialogResult.Yes)
                                         Next
                                     End Sub
            ' BTRun is raised per epoch, and at epoch 5 the test triggers the action under test.
            AddHandler oLongNN.BTRun, Sub(nEpoch, afCertainty)
                                          If nEpoch <> 5 Then Exit Sub
                                          Select Case sAction
                                              Case "Stop" : oForm.cmdStopNN.PerformClick()
                                              Case "Reset" : oForm.cmdReset.PerformClick()
                                              Case Else : oForm.Close()
                                          End Select
                                      End Sub
            oForm.Show()
            oAnswer.Start()
            oForm.Run(ID, "AAA", Nothing, oLongNN, NewNetwork(sPath), {0, 0}, {0, 0}, True)
            oAnswer.Stop()

            ' Stop saves the 5 epochs run so far, while Reset and Close save none. The short side
            ' is never trained because the long side runs first and the action ends the run.
            Assert.Equal(If(sAction = "Stop", 5, 0), oLongNN.GetNoOfIterations(sPath, ID, True, "AAA", Today, 0))
            Assert.Equal(0, oLongNN.GetNoOfIterations(sPath, ID, False, "AAA", Today, 0))
            Assert.True(oForm.IsDisposed)
        Next
    End Sub

    <Fact>
    Public Sub NetworkInfoTellsWhatWasTrained()
        Dim sPath As String = NewDatabase()
        Dim oNN As CNeuralNetwork = NewNetwork(sPath, bGlobal:=True)
        Dim bLong, bShort As Boolean
        Dim sLong As String = "", sShort As String = ""

        oNN.GetNetworkInfo(sPath, ID, "", Today, 0, bLong, bShort, sLong, sShort, Nothing, Nothing)
        ' With nothing trained, the long text is the fixed message.
        Assert.Equal("No networks for this NN Score block were trained yet.", sLong)

        Train(oNN)
        oNN.SaveNetwork(True, ID, "", Today, 0)
        ' This writes the INI the way CollectSamples does, which is where the sample count and
        ' date range in the info come from.
        IO.File.WriteAllLines(IO.Path.Combine(IO.Path.GetDirectoryName(sPath), ID & ".ini"), _
                              {"[Samples]", "NumLong=40", "StartDate=2024-01-01", "EndDate=2024-03-31"})
        oNN.GetNetworkInfo(sPath, ID, "", Today, 0, bLong, bShort, sLong, sShort, NewNetwork(sPath, bGlobal:=True), Nothing)

        Assert.True(bLong)
        Assert.False(bShort)
        Assert.StartsWith("A neural network for longs was trained on ", sLong)
        Assert.Contains("Number of epochs: " & oNN.GetNoOfIterations(sPath, ID, True, "", Today, 0) & ". ", sLong)
        Assert.Matches("Final certainty: \d+(\.\d+)? %", sLong)
        Assert.Contains("Number of collected samples: 40. ", sLong)
        Assert.Matches("Breakeven Score: \d+\. ", sLong)
        ' Date & String uses the current culture's short date, so the expected text follows the
        ' machine's format.
        Assert.Contains("Data Collection Date Range: " & #1/1/2024# & " to " & #3/31/2024# & ".", sLong)
    End Sub

    <Fact>
    Public Sub TrainedNetworkScoresTheSameAfterLoading()
        Dim sPath As String = NewDatabase()
        Dim oNN As CNeuralNetwork = NewNetwork(sPath)
        Dim afData(,) As Single = Train(oNN)
        Dim afExpected() As Single = Outputs(oNN, afData)
        ' The output row is mapped back with index 2, the index after the two inputs.
        Dim fTarget As Single = oNN.InvRescale(afExpected(5), 2)
        oNN.SaveNetwork(True, ID, "AAA", Today, 0)

        Dim oScorer As CNeuralNetwork = NewNetwork(sPath)
        Assert.True(oScorer.LoadNetwork(True, ID, "AAA", Today, 0))
        Assert.Equal(afExpected, Outputs(oScorer, afData))
        ' Two raw inputs are rescaled by indices 0 and 1, and the output is expected to match row
        ' 5's target to 4 decimal places.
        Assert.Equal(fTarget, oScorer.InvRescale(oScorer.RunNetwork({oScorer.Rescale(Math.Sin(6.5), 0), oScorer.Rescale(Math.Cos(3.5), 1)}), 2), 4)
        ' A symbol that was never saved does not load.
        Assert.False(NewNetwork(sPath).LoadNetwork(True, ID, "BBB", Today, 0))

        Dim afLong() As Single = {9, 9, 9, 9}, afShort() As Single = {9, 9, 9, 9}
        ' The expected arrays show that positions flagged 1 receive data rows 0 and 1 in turn,
        ' other positions become 0, and afShort is untouched by a long call.
        oScorer.CalculatePlotOutput(True, 3, {1S, 0S, 2S, 1S}, New Single(1) {}, afData, New Single(0, 1) {}, afLong, afShort)
        Assert.Equal({afExpected(0), 0, 0, afExpected(1)}, afLong)
        Assert.Equal({9.0F, 9, 9, 9}, afShort)
        ' A stored network loads only when the input count matches.
        oScorer.Inputs = 1
        Assert.False(oScorer.LoadNetwork(True, ID, "AAA", Today, 0))
    End Sub

    <Fact>
    Public Sub NetworkLoadsFromTablesReadOnce()
        Dim sPath As String = NewDatabase()
        Dim oNN As CNeuralNetwork = NewNetwork(sPath)
        Dim afData(,) As Single = Nothing
        Dim afExpected() As Single = Nothing
        ' A symbol with a quote checks that quoting works through save and load. afData keeps the
        ' last, B'B, training set.
        For Each sSymbol As String In {"AAA", "B'B"}
            afData = Train(oNN, If(sSymbol = "AAA", 0, 3))
            afExpected = Outputs(oNN, afData)
            oNN.SaveNetwork(False, ID, sSymbol, Today, 0)
        Next
        Dim dtWih As DataTable = Nothing, dtWhh As DataTable = Nothing, dtWho As DataTable = Nothing, dtGrid As DataTable = Nothing
        Dim oConn As OTUtility2009.CADOConnection = Connect(sPath)

        ' LoadDataTables reads the weight and grid tables once. LoadNetwork then picks a symbol
        ' from them after the connection has been closed.
        Assert.True(oNN.LoadDataTables(oConn, False, ID, dtWih, dtWhh, dtWho, dtGrid))
        oConn.Close()
        Dim oScorer As CNeuralNetwork = NewNetwork(sPath)
        Assert.True(oScorer.LoadNetwork(dtWih, dtWhh, dtWho, dtGrid, "B'B", Today, 0))
        Assert.Equal(afExpected, Outputs(oScorer, afData))
        Assert.False(oScorer.LoadNetwork(dtWih, dtWhh, dtWho, dtGrid, "CCC", Today, 0))
    End Sub

    <Fact>
    Public Sub StoredNetworksAreListedWithTheirCertainty()
        Dim sPath As String = NewDatabase()
        Dim oNN As CNeuralNetwork = NewNetwork(sPath)
        Dim asSymbols() As String = Nothing
        Dim nLong, nShort As Integer
        Dim afLong() As Single = Nothing, afShort() As Single = Nothing
        Train(oNN)
        oNN.SaveNetwork(True, ID, "BBB", Today, 0)
        oNN.SaveNetwork(False, ID, "AAA", Today, 0)
        oNN.SaveNetwork(False, ID, "BBB", Today, 0)
        Dim oConn As OTUtility2009.CADOConnection = Connect(sPath)

        Assert.True(oNN.GetTrainedNets(oConn, ID, CNeuralNetwork.enuNetworkType.enuSymbol, asSymbols, Nothing, Nothing))
        ' BBB is expected before AAA, and each symbol appears once even though BBB has both sides
        ' stored.
        Assert.Equal({"BBB", "AAA"}, asSymbols)
        Assert.True(oNN.IsTrainedSymbol(oConn, ID, "AAA"))
        Assert.False(oNN.IsTrainedSymbol(oConn, ID, "CCC"))
        oConn.Close()

        oNN.GetCertainty(sPath, ID, False, "BBB", Today, 0, nLong, afLong, nShort, afShort)
        Dim nEpochs As Integer = oNN.GetNoOfIterations(sPath, ID, True, "BBB", Today, 0)
        Assert.InRange(nEpochs, 3, 30)
        Assert.Equal({nEpochs, nEpochs}, {nLong, nShort})
        ' The arrays are sized nEpochs + 1 so that epochs 1..nEpochs fit with index 0 unused.
        ' GetInfo must return the same values as GetCertainty.
        Dim afStoredLong(nEpochs) As Single, afStoredShort(nEpochs) As Single
        oNN.GetInfo(sPath, ID, True, "BBB", Today, 0, afStoredLong)
        oNN.GetInfo(sPath, ID, False, "BBB", Today, 0, afStoredShort)
        Assert.Equal(afStoredLong, afLong)
        Assert.Equal(afStoredShort, afShort)
        Assert.NotEqual(0, afShort(1))
    End Sub

    <Fact>
    Public Sub DeletingKeepsTheWeightsOnlyWhenResuming()
        Dim sPath As String = NewDatabase()
        Dim oNN As CNeuralNetwork = NewNetwork(sPath)
        Dim bLongNet, bShortNet, bLongData, bShortData As Boolean
        CollectSamples(sPath, True, "AAA", 5, #1/1/2024#)
        Train(oNN)
        oNN.SaveNetwork(True, ID, "AAA", Today, 0)

        ' Passing True drops the collected data but keeps the weights, so the long network still
        ' loads.
        CNeuralNetwork.DeleteResults(sPath, ID, True)
        Dim oConn As OTUtility2009.CADOConnection = Connect(sPath)
        oNN.CheckNetworkExistance(oConn, ID, bLongNet, bShortNet, bLongData, bShortData)
        Assert.Equal({True, False, False, False}, {bLongNet, bShortNet, bLongData, bShortData})
        Assert.True(NewNetwork(sPath).LoadNetwork(True, ID, "AAA", Today, 0))

        ' Passing False also drops the stored networks. The same open connection sees the change.
        CNeuralNetwork.DeleteResults(sPath, ID, False)
        oNN.CheckNetworkExistance(oConn, ID, bLongNet, bShortNet, bLongData, bShortData)
        oConn.Close()
        Assert.False(bLongNet)
        Assert.False(NewNetwork(sPath).LoadNetwork(True, ID, "AAA", Today, 0))
    End Sub

    <Fact>
    Public Sub SerializedNetworkScoresTheSame()
        Dim oNN As CNeuralNetwork = NewNetwork(NewDatabase())
        Dim afData(,) As Single = Train(oNN)
        Dim oStream As New IO.MemoryStream
        ' A BinaryFormatter round trip must keep the weights, the scaling and the settings, such
        ' as Epochs of 30.
        Call New BinaryFormatter().Serialize(oStream, oNN)
        oStream.Position = 0

        Dim oCopy As CNeuralNetwork = DirectCast(New BinaryFormatter().Deserialize(oStream), CNeuralNetwork)
        Assert.Equal(Outputs(oNN, afData), Outputs(oCopy, afData))
        Assert.Equal(oNN.Rescale(0.3, 2), oCopy.Rescale(0.3, 2))
        Assert.Equal(30, oCopy.Epochs)
    End Sub

End Class
