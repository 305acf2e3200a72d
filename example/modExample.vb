Imports System.Globalization
Imports Mono.Data.Sqlite

''' <summary>
''' Plays the host program's part for ObsaRex: data collection into the database, the settings
''' dialog, training in frmNNRun, the network info and scoring of the collected samples.
''' Usage: Example.exe samples.csv database-file
''' </summary>
Module modExample

    ''' <summary>
    ''' The unique ID of the host's neural-network score block; every table name starts with it.
    ''' </summary>
    Private Const UNIQUE_ID As String = "NNScore1"

    ''' <summary>
    ''' One row of the samples file. bLong picks the long or short data table and network, and
    ''' afInputs holds every field after the target in file order. Main takes the first sample's
    ''' input count for all tables and networks.
    ''' </summary>
    Private Class CSample
        Public bLong As Boolean
        Public sSymbol As String
        Public dDate As Date
        Public dTargetDate As Date
        Public fTarget As Single
        Public afInputs() As Single
    End Class

    ''' <summary>
    ''' WinForms dialogs and forms shown from Main need a single-threaded apartment.
    ''' </summary>
    <STAThread()> _
    Function Main(ByVal asArgs() As String) As Integer
        ' Both the samples file and the database path are required; without them the exit code is
        ' 1.
        If asArgs.Length < 2 Then
            Console.Error.WriteLine("Usage: Example.exe <samples.csv> <database file>")
            Return 1
        End If
        ' An absolute path puts the networks' Path, the data tables and the INI file written
        ' beside the database in the same place, whatever the working directory.
        Dim sDatabase As String = IO.Path.GetFullPath(asArgs(1))
        Dim aoSamples As List(Of CSample) = ReadSamples(asArgs(0))
        ' At least one sample is needed: an empty samples file fails here.
        Dim nInputs As Short = CShort(aoSamples(0).afInputs.Length)

        ' 1. Data collection: a new collection discards what was collected and trained before.
        CNeuralNetwork.DeleteResults(sDatabase, UNIQUE_ID, False)
        ' DeleteResults has to run first because CollectSamples issues plain CREATE TABLE
        ' statements, which fail while the data tables still exist. JobTests shows that
        ' DeleteResults drops the data tables in both modes, and with False it also drops the
        ' stored networks.
        CollectSamples(sDatabase, nInputs, aoSamples)

        ' 2. Settings.
        Dim oLongNN As CNeuralNetwork = NewNetwork(nInputs, sDatabase)
        ' Each side gets its own object so the settings panel can give the long and short networks
        ' different values.
        Dim oShortNN As CNeuralNetwork = NewNetwork(nInputs, sDatabase)
        ' If the dialog does not end with OK, the program stops with code 0 before training, and
        ' the collected data stays in the database.
        If Not ShowSettings(oLongNN, oShortNN) Then Return 0

        ' 3. Training, per symbol or once for all symbols.
        Dim asSymbols As New List(Of String)
        For Each oSample As CSample In aoSamples
            ' Keeps distinct symbols in the order they first appear, so each symbol is trained
            ' once.
            If Not asSymbols.Contains(oSample.sSymbol) Then asSymbols.Add(oSample.sSymbol)
        Next
        ' The long network's settings decide Global and Dynamic for both sides. A global network
        ' is trained once under the empty symbol.
        If oLongNN.Global Then asSymbols = New List(Of String) From {""}
        Dim atWindows() As CDynamicClusterNetwork = Nothing
        ' Windows exist only for dynamic networks. Otherwise atWindows stays Nothing, which
        ' WindowEnd reads as not dynamic and which Run also receives.
        If oLongNN.Dynamic Then atWindows = DynamicWindows(oLongNN.DynamicStep, aoSamples)
        For Each sSymbol As String In asSymbols
            Dim oForm As New frmNNRun
            oForm.Show()
            ' Each symbol gets a new frmNNRun that is shown before Run is called. Run trains both
            ' sides, and JobTests shows the form is disposed when Run returns.
            oForm.Run(UNIQUE_ID, sSymbol, atWindows, oLongNN, oShortNN, New Integer(nInputs - 1) {}, New Integer(nInputs - 1) {}, True)
        Next

        ' 4. Network info.
        Dim dInfoDate As Date = WindowEnd(atWindows, Date.MaxValue)
        ' dInfoDate comes from Date.MaxValue, which is later than every window end, so WindowEnd
        ' returns the last window's end. The info therefore describes the newest dynamic network,
        ' or today's network when the networks are not dynamic.
        For Each sSymbol As String In asSymbols
            Dim bLong, bShort As Boolean
            Dim sLong As String = "", sShort As String = ""
            oLongNN.GetNetworkInfo(sDatabase, UNIQUE_ID, sSymbol, dInfoDate, 0, bLong, bShort, sLong, sShort, oLongNN, oShortNN)
            Console.WriteLine("== " & sSymbol & " long ==" & vbCrLf & sLong & vbCrLf & "== " & sSymbol & " short ==" & vbCrLf & sShort)
        Next

        ' 5. Scores, with the network of the sample's side, symbol and dynamic window.
        Dim sLoaded As String = ""
        Console.WriteLine("Side Symbol Date Target Score")
        For Each oSample As CSample In aoSamples
            Dim oNN As CNeuralNetwork = If(oSample.bLong, oLongNN, oShortNN)
            Dim dWindow As Date = WindowEnd(atWindows, oSample.dDate)
            ' The key joins side, symbol and window end, so a network is reloaded only when one of
            ' them changes. For example, three consecutive long AAA samples in the same window
            ' load once, and samples sorted by side and symbol keep reloads to a minimum.
            Dim sKey As String = oSample.bLong & oSample.sSymbol & dWindow
            If sKey <> sLoaded Then oNN.LoadNetwork(oSample.bLong, UNIQUE_ID, oSample.sSymbol, dWindow, 0)
            sLoaded = sKey
            Dim afInputs(nInputs - 1) As Single
            For j As Integer = 0 To nInputs - 1
                ' Each input is rescaled by its own index. The output is mapped back with index
                ' nInputs, so with 2 inputs the inputs use indices 0 and 1 and the output uses 2,
                ' as JobTests does.
                afInputs(j) = oNN.Rescale(oSample.afInputs(j), j)
            Next
            ' The invariant culture always prints '.' as the decimal point. {3,7:0.000}
            ' right-aligns in seven characters, so a target of 0.5 prints as "  0.500".
            Console.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0} {1} {2:yyyy-MM-dd} {3,7:0.000} {4,7:0.000}", _
                              If(oSample.bLong, "L", "S"), oSample.sSymbol, oSample.dDate, oSample.fTarget, _
                              oNN.InvRescale(oNN.RunNetwork(afInputs), nInputs)))
        Next
        Return 0
    End Function

    ''' <summary>
    ''' One sample a line after the header: side (L or S), symbol, date, target date, target, inputs.
    ''' </summary>
    Private Function ReadSamples(ByVal sFile As String) As List(Of CSample)
        Dim aoSamples As New List(Of CSample)
        ' The first line is a header and is skipped.
        For Each sLine As String In IO.File.ReadAllLines(sFile).Skip(1)
            ' Blank lines are ignored rather than parsed into an empty sample.
            If sLine.Trim().Length = 0 Then Continue For
            Dim asFields() As String = sLine.Split(","c)
            Dim oSample As New CSample
            ' Only "L" marks a long, after trimming and ignoring case; any other side text counts
            ' as short.
            oSample.bLong = asFields(0).Trim().ToUpperInvariant() = "L"
            oSample.sSymbol = asFields(1).Trim()
            ' Invariant-culture parsing accepts ISO dates such as 2024-01-31 and month-first dates
            ' such as 01/31/2024 on any machine.
            oSample.dDate = Date.Parse(asFields(2), CultureInfo.InvariantCulture)
            oSample.dTargetDate = Date.Parse(asFields(3), CultureInfo.InvariantCulture)
            oSample.fTarget = Single.Parse(asFields(4), CultureInfo.InvariantCulture)
            ' An upper bound of Length - 6 gives Length - 5 elements, one for each field from
            ' index 5 on. For example, 8 fields give 3 inputs.
            ReDim oSample.afInputs(asFields.Length - 6)
            For j As Integer = 5 To asFields.Length - 1
                oSample.afInputs(j - 5) = Single.Parse(asFields(j), CultureInfo.InvariantCulture)
            Next
            aoSamples.Add(oSample)
        Next
        Return aoSamples
    End Function

    ''' <summary>
    ''' Writes the samples into the block's data tables, and the sample counts and date range into
    ''' the block's INI file beside the database, where GetNetworkInfo reads them.
    ''' </summary>
    Private Sub CollectSamples(ByVal sDatabase As String, ByVal nInputs As Integer, ByVal aoSamples As List(Of CSample))
        Dim nLongs As Integer, nShorts As Integer
        ' These are sentinels that the first sample always replaces.
        Dim dFirst As Date = Date.MaxValue, dLast As Date = Date.MinValue

        Using oConn As New SqliteConnection("Data Source=" & sDatabase & ";Version=3")
            oConn.Open()
            ' Both data tables are created even when one side has no samples.
            For Each sSuffix As String In {CNeuralNetwork.LONG_DATA_TABLE, CNeuralNetwork.SHORT_DATA_TABLE}
                ' The columns are Symbol, Date, TargetDate, Target and then Input1..InputN,
                ' numbered from 1. The INSERT below lists no column names, so its values must
                ' follow this exact order.
                Dim sSql As String = "CREATE TABLE [" & UNIQUE_ID & sSuffix & "] ([Symbol] TEXT(255), [Date] DATE, [TargetDate] DATE, [Target] FLOAT"
                For j As Integer = 1 To nInputs
                    sSql = sSql & ", [Input" & j & "] FLOAT"
                Next
                Using oCmd As New SqliteCommand(sSql & ")", oConn)
                    oCmd.ExecuteNonQuery()
                End Using
            Next

            Dim sValues As String = "@Symbol, @Date, @TargetDate, @Target"
            For j As Integer = 1 To nInputs
                sValues = sValues & ", @Input" & j
            Next
            ' All inserts share one transaction. If an insert throws, the Using disposes it
            ' without Commit and no sample rows are kept, though the created tables remain.
            Using oTrans As SqliteTransaction = oConn.BeginTransaction()
                For Each oSample As CSample In aoSamples
                    Dim sSuffix As String = If(oSample.bLong, CNeuralNetwork.LONG_DATA_TABLE, CNeuralNetwork.SHORT_DATA_TABLE)
                    Using oCmd As New SqliteCommand("INSERT INTO [" & UNIQUE_ID & sSuffix & "] VALUES (" & sValues & ")", oConn, oTrans)
                        oCmd.Parameters.AddWithValue("@Symbol", oSample.sSymbol)
                        ' The Date parameter is stored as the text Mono.Data.Sqlite writes for a
                        ' DateTime, the same form that the library's Jet date literals are
                        ' rewritten to, so stored dates and query dates compare alike.
                        oCmd.Parameters.AddWithValue("@Date", oSample.dDate)
                        oCmd.Parameters.AddWithValue("@TargetDate", oSample.dTargetDate)
                        oCmd.Parameters.AddWithValue("@Target", oSample.fTarget)
                        For j As Integer = 1 To nInputs
                            oCmd.Parameters.AddWithValue("@Input" & j, oSample.afInputs(j - 1))
                        Next
                        oCmd.ExecuteNonQuery()
                    End Using
                    ' The counts and the date range go into the INI file below.
                    If oSample.bLong Then nLongs += 1 Else nShorts += 1
                    If oSample.dDate < dFirst Then dFirst = oSample.dDate
                    If oSample.dDate > dLast Then dLast = oSample.dDate
                Next
                oTrans.Commit()
            End Using
        End Using

        ' The [Samples] section of <UNIQUE_ID>.ini beside the database is where CIni reads
        ' NumLong, NumShort, StartDate and EndDate; the yyyy-MM-dd dates convert back under the
        ' invariant culture.
        IO.File.WriteAllLines(IO.Path.Combine(IO.Path.GetDirectoryName(sDatabase), UNIQUE_ID & ".ini"), _
            {"[Samples]", "NumLong=" & nLongs, "NumShort=" & nShorts, _
             "StartDate=" & dFirst.ToString("yyyy-MM-dd"), "EndDate=" & dLast.ToString("yyyy-MM-dd")})
    End Sub

    ''' <summary>
    ''' Both sides start from the same values, and the settings dialog may then change either one.
    ''' </summary>
    Private Function NewNetwork(ByVal nInputs As Short, ByVal sDatabase As String) As CNeuralNetwork
        Dim oNN As New CNeuralNetwork
        oNN.Inputs = nInputs
        oNN.InitializeSettings()
        oNN.Path = sDatabase
        oNN.NumIndividuals = 2
        oNN.Epochs = 1000
        oNN.Precision = 2
        Return oNN
    End Function

    ''' <summary>
    ''' Shows both networks in an editable settings panel and takes them back on OK. Where nobody
    ''' edits the panel within a few seconds, as under Xvfb, OK is pressed by itself.
    ''' </summary>
    Private Function ShowSettings(ByRef oLongNN As CNeuralNetwork, ByRef oShortNN As CNeuralNetwork) As Boolean
        Dim oPanel As New ctlNNSettings
        Dim oDialog As New Form
        Dim cmdOk As New Button
        Dim oTimer As New Timer
        Dim bShowLong As Boolean

        oDialog.Text = "Neural Network Settings"
        oDialog.FormBorderStyle = FormBorderStyle.FixedDialog
        oDialog.StartPosition = FormStartPosition.CenterScreen
        ' The dialog is 36 pixels taller than the panel to leave a row for OK, which sits 8 pixels
        ' from the right edge and 6 below the panel.
        oDialog.ClientSize = New Size(oPanel.Width, oPanel.Height + 36)
        cmdOk.Text = "OK"
        cmdOk.Location = New Point(oPanel.Width - cmdOk.Width - 8, oPanel.Height + 6)
        oDialog.Controls.Add(oPanel)
        oDialog.Controls.Add(cmdOk)
        oDialog.AcceptButton = cmdOk
        oPanel.Initialize(oLongNN, oShortNN, True, True, False, Nothing)

        ' DialogResult is set only after ValidateInput passes, so an invalid entry keeps the
        ' dialog open.
        AddHandler cmdOk.Click, Sub() If oPanel.ValidateInput(True) Then oDialog.DialogResult = DialogResult.OK
        ' The timer fires once because it stops itself. If the panel has not been edited after 5
        ' seconds, it clicks OK, which still goes through validation. It is a WinForms timer, so
        ' it ticks on the UI thread inside ShowDialog's message loop.
        AddHandler oTimer.Tick, Sub()
                                    oTimer.Stop()
                                    If Not oPanel.Dirty Then cmdOk.PerformClick()
                                End Sub
        oTimer.Interval = 5000
        oTimer.Start()
        ' Closing the dialog any other way returns False.
        If oDialog.ShowDialog() <> DialogResult.OK Then Return False
        ' GetValues writes the edited settings back into the networks the caller passed.
        oPanel.GetValues(oLongNN, oShortNN, bShowLong)
        Return True
    End Function

    ''' <summary>
    ''' One training window per DynamicStep period, from the first sample's date to the last target
    ''' date.
    ''' </summary>
    Private Function DynamicWindows(ByVal nStep As CNeuralNetwork.enuDynamicStepType, ByVal aoSamples As List(Of CSample)) As CDynamicClusterNetwork()
        Dim atWindows As New List(Of CDynamicClusterNetwork)
        ' Windows are half-open and back to back: each window's end is the next window's start.
        ' For example, with a monthly step from 2024-01-15 and a last target of 2024-03-20, the
        ' windows are Jan 15–Feb 15, Feb 15–Mar 15 and Mar 15–Apr 15.
        Dim dStart As Date = aoSamples.Min(Function(o) o.dDate)
        ' The span runs to the last target date, not the last sample date, so every target falls
        ' inside a window.
        Dim dLast As Date = aoSamples.Max(Function(o) o.dTargetDate)
        Do While dStart <= dLast
            Dim tWindow As New CDynamicClusterNetwork
            tWindow.StartDataCollection = dStart
            Select Case nStep
                Case CNeuralNetwork.enuDynamicStepType.enuDaily : dStart = dStart.AddDays(1)
                Case CNeuralNetwork.enuDynamicStepType.enuWeekly : dStart = dStart.AddDays(7)
                ' AddMonths clips to the month's last day. A Jan 31, 2024 start moves to Feb 29
                ' and then stays on the 29th.
                Case CNeuralNetwork.enuDynamicStepType.enuMonthly : dStart = dStart.AddMonths(1)
                Case CNeuralNetwork.enuDynamicStepType.enuQuarterly : dStart = dStart.AddMonths(3)
                Case CNeuralNetwork.enuDynamicStepType.enuBiyearly : dStart = dStart.AddMonths(6)
                Case CNeuralNetwork.enuDynamicStepType.enuYearly : dStart = dStart.AddYears(1)
            End Select
            tWindow.EndDataCollection = dStart
            atWindows.Add(tWindow)
        Loop
        Return atWindows.ToArray()
    End Function

    ''' <summary>
    ''' The end of the window that holds dDate (the last window for a later date), or today when the
    ''' networks are not dynamic.
    ''' </summary>
    Private Function WindowEnd(ByVal atWindows() As CDynamicClusterNetwork, ByVal dDate As Date) As Date
        ' With no windows, everything is trained and stored under today's date.
        If atWindows Is Nothing Then Return Today
        For Each tWindow As CDynamicClusterNetwork In atWindows
            ' The strict comparison follows the half-open windows: a date equal to a window's end
            ' belongs to the next window. With windows ending Feb 15 and Mar 15, a Feb 15 sample
            ' gets Mar 15.
            If dDate < tWindow.EndDataCollection Then Return tWindow.EndDataCollection
        Next
        ' A date past every window falls back to the last window.
        Return atWindows(atWindows.Length - 1).EndDataCollection
    End Function

End Module
