' Holds project-wide constants that name the program and give the path of its .snk key file; the
' extra module imports are pulled in only when the OTPROJECT compile symbol is defined.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports BradaTia.modMain
Imports ObroVia.modMain

#If OTPROJECT Then
Imports BradaTia.modStringFunctions2009
Imports ObroVia.modVarConversions2009
Imports ObroVia.modFileProcedures2009
Imports ObroVia.modKeysnTypes2009
#End If

''' <summary>
''' Friend limits these constants to this assembly.
''' </summary>
Friend Module modMain

#Region "CONSTANTS"

    '*******************************************************
    '********        General constants    ******************
    Friend Const PROJECT_NAME As String = "Neural Network Solver"
    ''' <summary>
    ''' The short name has no spaces, unlike PROJECT_NAME.
    ''' </summary>
    Friend Const PROJECT_NAME_SHORT As String = "NeuralNetworkSolver"
    Friend Const PROJECT_NAMESPACE As String = "ObsaRex"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "W:\VB60\Dlls\NeuralNetworkSolver.snk"
    '********        General constants    ******************
    '*******************************************************

#End Region 'CONSTANTS

End Module
