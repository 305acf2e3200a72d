Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Samples, databases and trained networks for the tests, made as the host program makes them.
''' </summary>
Friend Module modTestData
    ''' <summary>
    ''' The identifier is the prefix of each data table name and the key under which networks are
    ''' saved and loaded.
    ''' </summary>
    Friend Const ID As String = "NN1"

    ''' <summary>
    ''' A new database file in a folder of its own, where the block's INI file goes too.
    ''' </summary>
    Friend Function NewDatabase() As String
        ' A new GUID folder keeps tests from sharing files. Only the folder is created here; the
        ' database file appears on the first write, which the divergence test relies on when it
        ' finds the file absent or empty.
        Dim sFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "obsarex-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(sFolder)
        Return IO.Path.Combine(sFolder, "nn.db")
    End Function

    ''' <summary>
    ''' Two inputs per sample and a target that depends on them; dates one day apart.
    ''' </summary>
    Friend Sub MakeSamples(ByVal nCount As Integer, ByVal fOffset As Single, ByRef afData(,) As Single, ByRef afTarget() As Single)
        ' ReDim replaces the caller's arrays, so any earlier contents are discarded.
        ReDim afData(nCount - 1, 1)
        ReDim afTarget(nCount - 1)
        For i As Integer = 0 To nCount - 1
            afData(i, 0) = CSng(Math.Sin(i * 1.3))
            afData(i, 1) = CSng(Math.Cos(i * 0.7))
            ' For example, sample 0 has inputs sin 0 = 0 and cos 0 = 1, so its target is 0 - 0.5 +
            ' fOffset.
            afTarget(i) = afData(i, 0) - afData(i, 1) / 2 + fOffset
        Next
    End Sub

    ''' <summary>
    ''' Writes samples into the side's data table with parameters, as the host's data collection does.
    ''' </summary>
    Friend Sub CollectSamples(ByVal sPath As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal nCount As Integer, ByVal dFirst As Date)
        Dim afData(,) As Single = Nothing, afTarget() As Single = Nothing
        ' The table name is the identifier followed by the side's suffix constant.
        Dim sTable As String = ID & If(bLong, CNeuralNetwork.LONG_DATA_TABLE, CNeuralNetwork.SHORT_DATA_TABLE)
        ' Offsets of +0.5 for long and -0.5 for short make the two sides' targets differ.
        MakeSamples(nCount, If(bLong, 0.5F, -0.5F), afData, afTarget)
        Using oConn As New SqliteConnection("Data Source=" & sPath & ";Version=3")
            oConn.Open()
            ' The columns are declared in the same order as the positional VALUES list in the
            ' insert below.
            Using oCmd As New SqliteCommand("CREATE TABLE IF NOT EXISTS [" & sTable & "] ([Symbol] TEXT(255), [Date] DATE, [TargetDate] DATE, [Target] FLOAT, [Input1] FLOAT, [Input2] FLOAT)", oConn)
                oCmd.ExecuteNonQuery()
            End Using
            For i As Integer = 0 To nCount - 1
                Using oCmd As New SqliteCommand("INSERT INTO [" & sTable & "] VALUES (@s, @d, @t, @y, @x1, @x2)", oConn)
                    oCmd.Parameters.AddWithValue("@s", sSymbol)
                    oCmd.Parameters.AddWithValue("@d", dFirst.AddDays(i))
                    ' TargetDate is always two days after Date, which the Dynamic date-range
                    ' filter tests depend on.
                    oCmd.Parameters.AddWithValue("@t", dFirst.AddDays(i + 2))
                    oCmd.Parameters.AddWithValue("@y", afTarget(i))
                    oCmd.Parameters.AddWithValue("@x1", afData(i, 0))
                    oCmd.Parameters.AddWithValue("@x2", afData(i, 1))
                    oCmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Friend Function NewNetwork(ByVal sPath As String, Optional ByVal bGlobal As Boolean = False, Optional ByVal bDynamic As Boolean = False, Optional ByVal bCluster As Boolean = False) As CNeuralNetwork
        Dim oNN As New CNeuralNetwork
        ' Two inputs match the two columns that MakeSamples produces and that Outputs passes in.
        oNN.Inputs = 2
        oNN.InitializeSettings()
        oNN.Path = sPath
        ' A short epoch limit and low precision keep each training run in the tests quick.
        oNN.Epochs = 30
        oNN.Precision = 2
        oNN.NumIndividuals = 2
        oNN.Global = bGlobal
        oNN.Dynamic = bDynamic
        oNN.Cluster = bCluster
        Return oNN
    End Function

    ''' <summary>
    ''' Rescales the samples and trains as frmNNRun.RunNetwork does, without the dialog. Returns the
    ''' rescaled inputs.
    ''' </summary>
    Friend Function Train(ByVal oNN As CNeuralNetwork, Optional ByVal fOffset As Single = 0) As Single(,)
        Dim afRaw(,) As Single = Nothing, afRawTarget() As Single = Nothing
        Dim afData(,) As Single = Nothing, afTarget() As Single = Nothing, afCertainty() As Single = Nothing
        Dim nLastEpoch As Integer
        MakeSamples(40, fOffset, afRaw, afRawTarget)
        ' The {0, 0} flags rescale both inputs. The returned rescaled data is what RunNetwork
        ' expects.
        oNN.RescaleDataSet(2, afRaw, afRawTarget, afData, afTarget, 40, {0, 0}, False)
        oNN.InitializeNetwork()
        oNN.LearningRate = 0.01
        ' A single online pass at a smaller rate comes before batch training at 0.05. SetCertainty
        ' then records the batch run's certainty curve up to the last epoch.
        oNN.PerformOnlineTrain(afData, afTarget)
        oNN.LearningRate = 0.05
        oNN.PerformBatchTrain(afData, afTarget, afCertainty, nLastEpoch, True)
        oNN.SetCertainty(nLastEpoch, afCertainty)
        Return afData
    End Function

    Friend Function Outputs(ByVal oNN As CNeuralNetwork, ByVal afData(,) As Single) As Single()
        Dim afOut(afData.GetLength(0) - 1) As Single
        For i As Integer = 0 To afOut.Length - 1
            ' Only columns 0 and 1 are passed, so the data must hold two inputs per row.
            afOut(i) = oNN.RunNetwork({afData(i, 0), afData(i, 1)})
        Next
        Return afOut
    End Function

    Friend Function Connect(ByVal sPath As String) As OTUtility2009.CADOConnection
        ' This opens the same file through the Jet OLE DB provider; the caller must close the
        ' connection.
        Dim oConn As New OTUtility2009.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
        oConn.Open()
        Return oConn
    End Function
End Module
