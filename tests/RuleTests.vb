''' <summary>
''' The rules, branches and error paths that the jobs rest on.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub KeysSelectTheRowsOfGlobalDynamicAndClusterNetworks()
        Dim oNN As CNeuralNetwork = NewNetwork("a.db")
        ' A plain network filters on the symbol alone, and the single quote inside O'K is doubled
        ' so that it stays within the SQL string literal.
        Assert.Equal(" WHERE Symbol = 'O''K'", oNN.AddWhereStatement("O'K", #1/2/2024#, #3/4/2024#, 1, False))
        oNN.Global = True
        ' With Global set, no filter is built at all, whatever the symbol.
        Assert.Equal("", oNN.AddWhereStatement("X", #1/2/2024#, #3/4/2024#, 1, False))
        oNN.Cluster = True
        ' With Cluster set, rows are chosen by the individual number, but the same call with the
        ' final argument True (next line) yields no filter.
        Assert.Equal(" WHERE Individual = 1", oNN.AddWhereStatement("X", #1/2/2024#, #3/4/2024#, 1, False))
        Assert.Equal("", oNN.AddWhereStatement("X", #1/2/2024#, #3/4/2024#, 1, True))
        oNN.Dynamic = True
        ' Dynamic plus Cluster picks one day, the second date, for the individual when the last
        ' argument is False; with True it picks a span from the first date on Date up to the
        ' second date on TargetDate, with no individual filter. Dates are written month/day/year
        ' between # signs.
        Assert.Equal(" WHERE Date = #03/04/2024 00:00:00# AND Individual = 1", oNN.AddWhereStatement("X", #1/2/2024#, #3/4/2024#, 1, False))
        Assert.Equal(" WHERE Date >= #01/02/2024 00:00:00# AND TargetDate <= #03/04/2024 00:00:00#", oNN.AddWhereStatement("X", #1/2/2024#, #3/4/2024#, 1, True))

        Dim sPath As String = NewDatabase()
        Dim afData(,) As Single = Nothing
        Dim aafExpected As New List(Of Single())
        oNN = NewNetwork(sPath, bDynamic:=True, bCluster:=True)
        ' Offsets 0, 1 and 2 give three different nets saved under the keys (1/1/2024, individual
        ' 0), (1/1/2024, 1) and (2/1/2024, 0), since nNet Mod 2 gives 0, 1, 0. afData keeps the
        ' last run's rescaled inputs, and all outputs are compared on them.
        For nNet As Integer = 0 To 2
            afData = Train(oNN, nNet)
            aafExpected.Add(Outputs(oNN, afData))
            oNN.SaveNetwork(True, ID, "AAA", If(nNet = 2, #2/1/2024#, #1/1/2024#), nNet Mod 2)
        Next
        Dim oScorer As CNeuralNetwork = NewNetwork(sPath, bDynamic:=True, bCluster:=True)
        ' Each key must bring back the net saved under it: net 1 for (1/1, 1) and net 2 for (2/1,
        ' 0). No row exists for 3/1, so LoadNetwork returns False.
        Assert.True(oScorer.LoadNetwork(True, ID, "AAA", #1/1/2024#, 1))
        Assert.Equal(aafExpected(1), Outputs(oScorer, afData))
        Assert.True(oScorer.LoadNetwork(True, ID, "AAA", #2/1/2024#, 0))
        Assert.Equal(aafExpected(2), Outputs(oScorer, afData))
        Assert.False(oScorer.LoadNetwork(True, ID, "AAA", #3/1/2024#, 0))
        Dim adDates() As Date = Nothing
        Dim oConn As OTUtility2009.CADOConnection = Connect(sPath)
        ' Asking for enuDate is expected to give each saved date once, in ascending order: two
        ' dates for three saved nets.
        Assert.True(oScorer.GetTrainedNets(oConn, ID, CNeuralNetwork.enuNetworkType.enuDate, Nothing, adDates, Nothing))
        oConn.Close()
        Assert.Equal({#1/1/2024#, #2/1/2024#}, adDates)
    End Sub

    <Fact>
    Public Sub ExtraLayerIsSavedAndLoaded()
        Dim sPath As String = NewDatabase()
        ' The saver and the scorer are built by the same function, so both have the second hidden
        ' layer of two sigmoid neurons.
        Dim NewExtraLayerNetwork = Function() As CNeuralNetwork
                                       Dim oNew As CNeuralNetwork = NewNetwork(sPath)
                                       oNew.ExtraLayer = True
                                       oNew.HiddenNeuronsTwo = 2
                                       oNew.TransferFunction = CNeuralNetwork.enuTransferFunction.enuSigmoid
                                       Return oNew
                                   End Function
        Dim oNN As CNeuralNetwork = NewExtraLayerNetwork()
        Dim afData(,) As Single = Train(oNN)
        Dim afExpected() As Single = Outputs(oNN, afData)
        oNN.SaveNetwork(True, ID, "AAA", Today, 0)

        Dim oScorer As CNeuralNetwork = NewExtraLayerNetwork()
        Assert.True(oScorer.LoadNetwork(True, ID, "AAA", Today, 0))
        Assert.Equal(afExpected, Outputs(oScorer, afData))
        Dim dtWih As DataTable = Nothing, dtWhh As DataTable = Nothing, dtWho As DataTable = Nothing, dtGrid As DataTable = Nothing
        Dim oConn As OTUtility2009.CADOConnection = Connect(sPath)
        ' The tables read here, passed to the table overload of LoadNetwork after ResetNetwork,
        ' must give the same outputs as loading straight from the database.
        Assert.True(oScorer.LoadDataTables(oConn, True, ID, dtWih, dtWhh, dtWho, dtGrid))
        oConn.Close()
        oScorer.ResetNetwork()
        Assert.True(oScorer.LoadNetwork(dtWih, dtWhh, dtWho, dtGrid, "AAA", Today, 0))
        Assert.Equal(afExpected, Outputs(oScorer, afData))

        ' A batch of one sample twice moves the weights as that sample alone does.
        oScorer.LearningRate = oNN.LearningRate
        ' At this point both networks hold the same weights and learning rate, so equal outputs
        ' afterwards mean that doubling every sample in a batch does not double the step.
        oNN.BatchTrain(New Single(,) {{afData(0, 0), afData(0, 1)}}, {0.5})
        oScorer.BatchTrain(New Single(,) {{afData(0, 0), afData(0, 1)}, {afData(0, 0), afData(0, 1)}}, {0.5, 0.5})
        Assert.Equal(Outputs(oNN, afData), Outputs(oScorer, afData))
    End Sub

    <Fact>
    Public Sub SecondSaveWithTheSameKeyIsRefusedAndLogged()
        Dim sPath As String = NewDatabase()
        Dim oNN As CNeuralNetwork = NewNetwork(sPath, bGlobal:=True)
        Dim afData(,) As Single = Train(oNN)
        Dim afExpected() As Single = Outputs(oNN, afData)
        oNN.SaveNetwork(False, ID, "", Today, 0)
        ' Retraining with offset 2 changes the weights, so a second save that overwrote the first
        ' would show in the outputs checked below.
        Train(oNN, 2)
        Dim oLog As New IO.StringWriter
        Dim oStandardError As IO.TextWriter = Console.Error
        ' The error stream is captured so the refusal message can be inspected; Finally restores
        ' the real stream even if SaveNetwork throws.
        Console.SetError(oLog)
        Try
            oNN.SaveNetwork(False, ID, "", Today, 0)
        Finally
            Console.SetError(oStandardError)
        End Try

        ' The refused insert is expected to be reported with the database's constraint message.
        ' The reload below must still give the first training's outputs.
        Assert.Contains("constraint", oLog.ToString())
        Dim oScorer As CNeuralNetwork = NewNetwork(sPath, bGlobal:=True)
        Assert.True(oScorer.LoadNetwork(False, ID, "", Today, 0))
        Assert.Equal(afExpected, Outputs(oScorer, afData))
    End Sub

    <Fact>
    Public Sub CollectedSamplesAreReadBySymbolAndDate()
        Dim sPath As String = NewDatabase()
        ' Both symbols go to the long side with dates starting 1/1/2024: 10 rows for AAA and 5 for
        ' BBB.
        CollectSamples(sPath, True, "AAA", 10, #1/1/2024#)
        CollectSamples(sPath, True, "BBB", 5, #1/1/2024#)
        Dim oNN As CNeuralNetwork = NewNetwork(sPath)
        Assert.Equal(5, oNN.GetDataSetSize(ID, True, "BBB", #1/1/1970#, Today))
        ' Nothing was collected on the short side, so the count there is 0.
        Assert.Equal(0, oNN.GetDataSetSize(ID, False, "BBB", #1/1/1970#, Today))

        oNN.Dynamic = True
        ' With Dynamic set, rows have Date = 1/1 + i and TargetDate = 1/3 + i. Date >= 1/3 needs i
        ' >= 2, and TargetDate <= 1/8 needs i <= 5, leaving the 4 rows i = 2 to 5.
        Dim nSize As Integer = oNN.GetDataSetSize(ID, True, "AAA", #1/3/2024#, #1/8/2024#)
        Dim afData(nSize - 1, 1) As Single, afTarget(nSize - 1) As Single
        Dim afAll(,) As Single = Nothing, afAllTargets() As Single = Nothing
        ' The same samples are regenerated with the 0.5 offset that CollectSamples used for the
        ' long side.
        MakeSamples(10, 0.5, afAll, afAllTargets)
        Assert.Equal(4, nSize)
        ' The rows come back in date order: targets equal samples 2 to 5, and the last row's
        ' second input equals that of sample 5.
        Assert.Equal(4, oNN.GetDataSet(ID, 2, afData, afTarget, True, "AAA", #1/3/2024#, #1/8/2024#))
        Assert.Equal(afAllTargets.Skip(2).Take(4), afTarget)
        Assert.Equal(afAll(5, 1), afData(3, 1))
    End Sub

    <Fact>
    Public Sub SettingsPanelRefusesBadValues()
        Dim oPanel As ctlNNSettings = JobTests.ShowPanel(NewNetwork("a.db"), NewNetwork("a.db"), Nothing)
        ' Each case gives a field, a value that must be refused and a value that must then be
        ' accepted. Individuals must be at least 2 and numeric, bars may not be empty, samples out
        ' of range must lie from 0 to 49, and the last date must parse as a date.
        For Each asCase() As String In {({"txtNumIndividuals", "1", "2"}), ({"txtNumIndividuals", "x", "3"}), ({"txtBarsPriorTo", "", "10"}), _
                                        ({"txtSamplesOutOfRange", "50", "49"}), ({"txtSamplesOutOfRange", "-1", "0"}), ({"txtLastDate", "soon", "1/2/2024"})}
            Dim oBox As TextBox = JobTests.Find(Of TextBox)(oPanel, asCase(0))
            oBox.Text = asCase(1)
            Assert.False(oPanel.ValidateInput(False), asCase(0) & " = " & asCase(1))
            oBox.Text = asCase(2)
            Assert.True(oPanel.ValidateInput(False), asCase(0) & " = " & asCase(2))
        Next
        oPanel.FindForm().Close()
    End Sub

    <Fact>
    Public Sub AutomaticSettingsFollowTheInputs()
        Dim oLongNN As CNeuralNetwork = NewNetwork("a.db"), oShortNN As CNeuralNetwork = NewNetwork("a.db")
        Dim oPanel As ctlNNSettings = JobTests.ShowPanel(oLongNN, oShortNN, Nothing)
        Dim bShowLong As Boolean
        ' The Boolean picks the side: True fills the long network, False the short one. Ten inputs
        ' give 15 hidden neurons and 825 samples.
        oPanel.SetAutomaticSettings(10, True)
        oPanel.GetValues(oLongNN, oShortNN, bShowLong)
        Assert.Equal({15, 825}, {CInt(oLongNN.HiddenNeurons), oLongNN.MaxSamples})
        oPanel.SetAutomaticSettings(4, True)
        ' Setting the short side must leave the long values from the call before it (4 inputs: 6
        ' neurons, 500 samples). Sixty inputs give 90 neurons and 20000 samples, so hidden neurons
        ' are one and a half times the input count in all three cases.
        oPanel.SetAutomaticSettings(60, False)
        oPanel.GetValues(oLongNN, oShortNN, bShowLong)
        oPanel.FindForm().Close()
        Assert.Equal({6, 500}, {CInt(oLongNN.HiddenNeurons), oLongNN.MaxSamples})
        Assert.Equal({90, 20000}, {CInt(oShortNN.HiddenNeurons), oShortNN.MaxSamples})
    End Sub

    <Fact>
    Public Sub GridRescalesWithinTheCutTails()
        Dim oNN As CNeuralNetwork = NewNetwork("a.db")
        Dim afData(99, 2) As Single, afTarget(99) As Single
        Dim afOut(,) As Single = Nothing, afOutTarget() As Single = Nothing
        ' Before any data set is rescaled, Rescale returns 0 and no value counts as within range.
        Assert.Equal(0, oNN.Rescale(5, 0))
        Assert.False(oNN.IsWithinRange(5, 0, 5))
        ' Column 0 runs down from 99 to 0, column 1 runs 0 to 198, column 2 is constant at 7, and
        ' targets run -50 to 49.
        For i As Integer = 0 To 99
            afData(99 - i, 0) = i
            afData(i, 1) = i * 2
            afData(i, 2) = 7
            afTarget(i) = i - 50
        Next
        oNN.Inputs = 3
        oNN.SamplesOutOfRange = 5
        ' The flags {0, 1, 0} leave column 1 unscaled: it passes through Rescale and InvRescale
        ' unchanged and every value is within range. SamplesOutOfRange cuts the tails of the other
        ' columns.
        oNN.RescaleDataSet(3, afData, afTarget, afOut, afOutTarget, 100, {0, 1, 0}, False)

        Assert.Equal(0.5, oNN.Rescale(50, 0), 5)
        ' Row 49 holds 99 - 49 = 50 in column 0, so it matches Rescale(50, 0) at 0.5.
        Assert.Equal(0.5, afOut(49, 0), 5)
        Assert.Equal(140, oNN.Rescale(140, 1))
        ' A column with no spread rescales to 0.
        Assert.Equal(0, oNN.Rescale(7, 2))
        ' The target sits at index Inputs (3). Row 50's target is 0, which maps to 0.5, and
        ' InvRescale maps 0.5 back to 0.
        Assert.Equal(0.5, afOutTarget(50), 5)
        Assert.Equal(0, oNN.InvRescale(0.5, 3), 5)
        Assert.Equal(140, oNN.InvRescale(140, 1))
        ' After the 5-sample tails are cut, 95 is expected to lie inside column 0's range and 96
        ' outside.
        Assert.True(oNN.IsWithinRange(95, 0, 5))
        Assert.False(oNN.IsWithinRange(96, 0, 5))
        Assert.True(oNN.IsWithinRange(1000, 1, 5))
    End Sub

    <Fact>
    Public Sub LargeDataSetsAreSampledDown()
        Dim oNN As CNeuralNetwork = NewNetwork("a.db")
        Dim afData(999, 1) As Single, afTarget(999) As Single
        Dim afOut(,) As Single = Nothing, afOutTarget() As Single = Nothing
        For i As Integer = 0 To 999
            afData(i, 0) = i * 10
            afTarget(i) = i
        Next
        ' A limit of 960 for 1000 samples still keeps all of them, in their original order.
        Assert.Equal(1000, oNN.ResizeDataSet(2, afData, afTarget, afOut, afOutTarget, 1000, 960))
        Assert.Equal(afTarget, afOutTarget)

        ' Halving the limit keeps 500 different rows. Each row stays whole, so input 0 is always
        ' ten times its target.
        Assert.Equal(500, oNN.ResizeDataSet(2, afData, afTarget, afOut, afOutTarget, 1000, 500))
        Assert.Equal(500, afOutTarget.Distinct().Count())
        For i As Integer = 0 To 499
            Assert.Equal(afOutTarget(i) * 10, afOut(i, 0))
        Next
    End Sub

    <Fact>
    Public Sub BatchTrainingStopsOnPlateauQuitOrEpochLimit()
        Dim afRaw(,) As Single = Nothing, afRawTarget() As Single = Nothing
        Dim afData(,) As Single = Nothing, afTarget() As Single = Nothing, afCertainty() As Single = Nothing
        Dim nLastEpoch As Integer
        Dim oNN As CNeuralNetwork = NewNetwork("a.db")
        MakeSamples(40, 0, afRaw, afRawTarget)
        oNN.RescaleDataSet(2, afRaw, afRawTarget, afData, afTarget, 40, {0, 0}, False)
        oNN.InitializeNetwork()
        oNN.LearningRate = 0.05
        oNN.Epochs = 2000
        oNN.Precision = 0

        ' With Precision 0, training is expected to stop early on a plateau: the certainty at the
        ' last epoch equals the value two epochs before, and the result is False because nothing
        ' quit.
        Assert.False(oNN.PerformBatchTrain(afData, afTarget, afCertainty, nLastEpoch, True))
        Assert.InRange(nLastEpoch, 3, 1999)
        Assert.Equal(afCertainty(nLastEpoch - 2), afCertainty(nLastEpoch))

        oNN.Epochs = 60
        oNN.Manual = True
        Assert.False(oNN.PerformBatchTrain(afData, afTarget, afCertainty, nLastEpoch, True))
        ' In manual mode the run is expected to reach exactly the 60-epoch limit.
        Assert.Equal(60, nLastEpoch)

        oNN.Quit(True)
        ' After Quit, batch training returns True after one epoch and online training also returns
        ' True. The private paused flag of the global process must then be False.
        Assert.True(oNN.PerformBatchTrain(afData, afTarget, afCertainty, nLastEpoch, True))
        Assert.Equal(1, nLastEpoch)
        Assert.True(oNN.PerformOnlineTrain(afData, afTarget))
        Assert.False(CBool(GetType(OTBase2009.CProcess).GetField("mbPaused", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(OTBase2009.goProcess)))
    End Sub

    <Fact>
    Public Sub DivergedNetworksAreNotSavedAndFailedRunsAreReported()
        Dim sPath As String = NewDatabase()
        Dim oNN As CNeuralNetwork = NewNetwork(sPath, bGlobal:=True)
        Dim bLong, bShort As Boolean
        Dim sLong As String = "", sShort As String = ""
        Train(oNN)
        ' A batch of zero rows is expected to leave the network unconverged, and SaveNetwork must
        ' then write nothing, so the file is either absent or empty.
        oNN.BatchTrain(New Single(-1, 1) {}, New Single() {})
        Assert.False(oNN.CheckConvergence())
        oNN.SaveNetwork(True, ID, "", Today, 0)
        Assert.False(IO.File.Exists(sPath) AndAlso New IO.FileInfo(sPath).Length > 0)

        Train(oNN)
        ' The certainty is set by hand for epochs 0 to 2. This save still goes through, but the
        ' stored info for the short side reports that training did not converge.
        oNN.SetCertainty(2, {0, 10, -5})
        oNN.SaveNetwork(False, ID, "", Today, 0)
        oNN.GetNetworkInfo(sPath, ID, "", Today, 0, bLong, bShort, sLong, sShort, Nothing, Nothing)
        Assert.Contains("The training process did not converge.", sShort)
    End Sub

End Class
