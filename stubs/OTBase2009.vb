' Stand-in for the maker's base library OTBase2009, which is not to be had. It holds only the members
' that ObsaRex calls: the base form and control, the optimiser's parameter delegate, translation,
' error filtering and logging, and the host's process queue.
Namespace OTBase2009

    ''' <summary>
    ''' Base of the library's forms. When the form loads it runs InitializeNSComponents, which places
    ''' the controls created at run time, and then TranslateForm, which sets the captions.
    ''' </summary>
    Public Class frmBase
        Inherits Form

        Protected Overridable Sub InitializeNSComponents()
        End Sub

        Protected Overridable Sub TranslateForm()
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            InitializeNSComponents()
            TranslateForm()
            MyBase.OnLoad(e)
        End Sub
    End Class

    ''' <summary>
    ''' Base of the library's user controls. TranslateForm runs when the control loads.
    ''' </summary>
    Public Class ctlBase
        Inherits UserControl

        Protected Overridable Sub TranslateForm()
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            TranslateForm()
            MyBase.OnLoad(e)
        End Sub

        ''' <summary>
        ''' Puts this control in the place of a designer placeholder: same parent, location and size.
        ''' </summary>
        Public Sub SetControlSize(ByVal oPlaceholder As Control)
            oPlaceholder.Parent.Controls.Add(Me)
            Location = oPlaceholder.Location
            Size = oPlaceholder.Size
            BringToFront()
        End Sub
    End Class

    Public Class CStrategyBlockBase
        ''' <summary>
        ''' Hands a clicked setting to the strategy optimiser: asParameter(2) holds the parameter's
        ''' name, followed by its field type, whether it is a two-way switch, and its lowest value,
        ''' highest value and step (all 0 when the optimiser chooses them).
        ''' </summary>
        Public Delegate Sub DelegateAddStrategyFinderParameter(ByVal asParameter() As String, _
                                                               ByVal nFieldType As enuFieldType, _
                                                               ByVal bSwitch As Boolean, _
                                                               ByVal fLowest As Double, _
                                                               ByVal fHighest As Double, _
                                                               ByVal fStep As Double)
    End Class

    Public Enum enuFieldType As Integer
        enuBoolean = 0
        enuDouble = 1
    End Enum

    Public Module modLocalize
        ''' <summary>
        ''' There are no translation tables here, so the text is returned as it is.
        ''' </summary>
        Public Function TL(ByVal sText As String) As String
            Return sText
        End Function
    End Module

    Public Module modOTError
        ''' <summary>
        ''' The When filter of every handler in the library: the handler always runs.
        ''' </summary>
        Public Function FilterNativeException(ByVal pExceptionPointers As IntPtr, ByRef sInfo As String) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Writes the error and its details to standard error; there is no dialog, whatever bShow says.
        ''' </summary>
        Public Sub LogError(ByVal ex As Exception, ByVal nNumber As Integer, ByVal sDescription As String, _
                            ByVal sDetails As String, ByVal bShow As Boolean)
            Console.Error.WriteLine("Error " & nNumber & ": " & sDescription & vbCrLf & ex.ToString() & vbCrLf & sDetails)
        End Sub
    End Module

    ''' <summary>
    ''' The host's process queue. Training pauses it and lets the window messages run between steps.
    ''' </summary>
    Public Class CProcess
        Private mbPaused As Boolean

        Public Sub PauseQueue(ByVal bPause As Boolean)
            mbPaused = bPause
        End Sub

        Public Sub DoEvents(ByVal bAll As Boolean)
            Application.DoEvents()
        End Sub
    End Class

    Public Module modMain
        Public goProcess As New CProcess
    End Module

End Namespace
