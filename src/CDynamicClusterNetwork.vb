''' <summary>
''' The dates of one dynamic training window, as frmNNRun.Run trains a network for each.
''' </summary>
Public Structure CDynamicClusterNetwork
    Public StartDataCollection As Date
    Public EndDataCollection As Date
End Structure
