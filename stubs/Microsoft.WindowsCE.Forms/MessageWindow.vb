' Stand-in for Microsoft.WindowsCE.Forms (.NET Compact Framework), only the members the program uses.
' A MessageWindow owns a window handle; the coredll.dll stand-in (stubs/native/coredll.c) queues
' messages for that handle, and a Forms timer polls PeekMessageW so that WndProc runs on the UI thread.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms

Namespace Microsoft.WindowsCE.Forms

    Public Structure Message
        Public HWnd As IntPtr
        Public Msg As Integer
        Public WParam As IntPtr
        Public LParam As IntPtr
    End Structure

    Public Class MessageWindow
        Implements IDisposable

        Private Declare Function PeekMessageW Lib "coredll.dll" (ByRef msg As Message, ByVal hwnd As IntPtr, ByVal first As UInteger, ByVal last As UInteger, ByVal remove As UInteger) As Integer

        Private Shared lasthandle As Integer = &H1000
        Private handle As IntPtr
        Private WithEvents pump As New System.Windows.Forms.Timer

        Public Sub New()
            handle = New IntPtr(Interlocked.Increment(lasthandle))
            pump.Interval = 10
            pump.Enabled = True
        End Sub

        Public ReadOnly Property Hwnd() As IntPtr
            Get
                Return handle
            End Get
        End Property

        Protected Overridable Sub WndProc(ByRef m As Message)
        End Sub

        Private Sub pump_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles pump.Tick
            Dim m As Message
            While PeekMessageW(m, handle, 0, 0, 1) <> 0
                WndProc(m)
            End While
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            pump.Dispose()
        End Sub
    End Class

End Namespace
