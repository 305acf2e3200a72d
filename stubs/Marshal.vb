' Stand-in for one member of System.Runtime.InteropServices.Marshal, compiled into ObsaRex itself.
' Every Catch in the library filters with FilterNativeException(Marshal.GetExceptionPointers(), ...).
' Under Mono, GetExceptionPointers throws NotImplementedException, and an exception thrown inside a
' When filter escapes instead of letting the Catch run. This source type shadows mscorlib's Marshal
' inside the library's assembly only, so the existing calls bind to it and the handlers run.
Namespace Global.System.Runtime.InteropServices

    Friend NotInheritable Class Marshal

        ''' <summary>
        ''' There are no native exception pointers to hand on here.
        ''' </summary>
        Friend Shared Function GetExceptionPointers() As IntPtr
            Return IntPtr.Zero
        End Function

    End Class

End Namespace
