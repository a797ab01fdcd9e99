' Keeps one connection to the X server open for as long as the test host runs. Xvfb, as xvfb-run
' starts it, resets when its last client leaves and drops the connections made meanwhile, so forms
' made in one test host (or a program a test starts) failed to open the display when another host
' had just closed its own. Test projects that make forms name this class as their xunit framework.
Namespace Global.TestSupport
    Public Class XServerHold
        Inherits Xunit.Sdk.XunitTestFramework

        Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
        Private Shared display As IntPtr

        Public Sub New(ByVal sink As Xunit.Abstractions.IMessageSink)
            MyBase.New(sink)
            If display <> IntPtr.Zero OrElse String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then Return
            Try
                For attempt As Integer = 1 To 100 ' a connection made during a reset is refused: try again
                    display = XOpenDisplay(IntPtr.Zero)
                    If display <> IntPtr.Zero Then Return
                    Threading.Thread.Sleep(100)
                Next
            Catch ex As DllNotFoundException
            End Try
        End Sub
    End Class
End Namespace
