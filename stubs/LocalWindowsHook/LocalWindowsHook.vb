' Stand-in for the LocalWindowsHook helper (a Win32 thread hook over user32's SetWindowsHookEx),
' which can't be had here. Only the members 006 calls. Where user32 is missing (Linux, Mono) no
' hook can be installed: Install leaves it uninstalled and HookInvoked never fires.
Imports System.Runtime.InteropServices

Namespace Global.Devices.Win32

    ''' <summary>
    ''' Hooks the calling thread through SetWindowsHookEx. Install stores the handle, and Uninstall
    ''' releases a stored handle once and clears it. CoreHookProc raises HookInvoked only for codes
    ''' of zero and above, but it passes every call on with CallNextHookEx.
    ''' </summary>
    Public Enum HookType As Integer
        WH_JOURNALRECORD = 0
        WH_JOURNALPLAYBACK = 1
        WH_KEYBOARD = 2
        WH_GETMESSAGE = 3
        WH_CALLWNDPROC = 4
        WH_CBT = 5
        WH_SYSMSGFILTER = 6
        WH_MOUSE = 7
        WH_HARDWARE = 8
        WH_DEBUG = 9
        WH_SHELL = 10
        WH_FOREGROUNDIDLE = 11
        WH_CALLWNDPROCRET = 12
        WH_KEYBOARD_LL = 13
        WH_MOUSE_LL = 14
    End Enum

    Public Class HookEventArgs
        Inherits EventArgs
        Public HookCode As Integer
        Public wParam As IntPtr
        Public lParam As IntPtr
    End Class

    Public Class LocalWindowsHook
        Public Delegate Function HookProc(ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        Public Event HookInvoked As EventHandler(Of HookEventArgs)

        Protected m_hhook As IntPtr = IntPtr.Zero
        Protected m_filterFunc As HookProc
        Protected m_hookType As HookType

        Public Sub New(ByVal hook As HookType)
            m_hookType = hook
            m_filterFunc = AddressOf CoreHookProc
        End Sub

        Protected Function CoreHookProc(ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
            If code >= 0 Then
                RaiseEvent HookInvoked(Me, New HookEventArgs With {.HookCode = code, .wParam = wParam, .lParam = lParam})
            End If
            Return CallNextHookEx(m_hhook, code, wParam, lParam)
        End Function

        ''' <summary>Hooks the calling thread.</summary>
        Public Sub Install()
            Try
                m_hhook = SetWindowsHookEx(m_hookType, m_filterFunc, IntPtr.Zero, GetCurrentThreadId())
            Catch ex As DllNotFoundException
                m_hhook = IntPtr.Zero
            Catch ex As EntryPointNotFoundException
                m_hhook = IntPtr.Zero
            End Try
        End Sub

        Public Sub Uninstall()
            If m_hhook <> IntPtr.Zero Then
                UnhookWindowsHookEx(m_hhook)
                m_hhook = IntPtr.Zero
            End If
        End Sub

        <DllImport("user32.dll")> Private Shared Function SetWindowsHookEx(ByVal code As HookType, ByVal func As HookProc, ByVal hInstance As IntPtr, ByVal threadID As Integer) As IntPtr
        End Function
        <DllImport("user32.dll")> Private Shared Function UnhookWindowsHookEx(ByVal hhook As IntPtr) As Integer
        End Function
        <DllImport("user32.dll")> Private Shared Function CallNextHookEx(ByVal hhook As IntPtr, ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        End Function
        <DllImport("kernel32.dll")> Private Shared Function GetCurrentThreadId() As Integer
        End Function
    End Class
End Namespace
