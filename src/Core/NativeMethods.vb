Namespace Global.Install.Core
    Friend Module NativeMethods
        ''' <summary>
        ''' SendMessage blocks until the target window's procedure has handled the message, then
        ''' returns that procedure's result.
        ''' </summary>
        <DllImport("user32.dll")>
        Friend Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
        End Function
    End Module
End Namespace

Namespace Global.Install.Core.NativeTypes
    ''' <summary>
    ''' The shell's taskbar list, with the methods of ITaskbarList and ITaskbarList2 before its
    ''' own, in the order of the vtable.
    ''' </summary>
    <ComImport, Guid("ea1afb91-9e28-4b86-90e9-9e9f8a5eefaf"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Friend Interface ITaskbarList3
        ''' <summary>
        ''' HrInit must be called once on a new taskbar list before any of the other methods are
        ''' used.
        ''' </summary>
        Sub HrInit()
        Sub AddTab(ByVal hwnd As IntPtr)
        Sub DeleteTab(ByVal hwnd As IntPtr)
        Sub ActivateTab(ByVal hwnd As IntPtr)
        Sub SetActiveAlt(ByVal hwnd As IntPtr)
        Sub MarkFullscreenWindow(ByVal hwnd As IntPtr, <MarshalAs(UnmanagedType.Bool)> ByVal fullscreen As Boolean)
        ''' <summary>
        ''' The bar shows completed as a share of total, so completed 30 and total 100 fill it to 30
        ''' percent.
        ''' </summary>
        Sub SetProgressValue(ByVal hwnd As IntPtr, ByVal completed As ULong, ByVal total As ULong)
        Sub SetProgressState(ByVal hwnd As IntPtr, ByVal flags As TBPFLAG)
    End Interface

    ''' <summary>
    ''' Creating this class with New has COM create the shell's taskbar list, which is then used
    ''' through ITaskbarList3.
    ''' </summary>
    <ComImport, Guid("56FDF344-FD6D-11d0-958A-006097C9A090"), ClassInterface(ClassInterfaceType.None)>
    Friend Class CTaskbarList
    End Class

    Friend Enum TBPFLAG
        TBPF_INDETERMINATE = 1
        TBPF_NORMAL = 2
        TBPF_ERROR = 4
        TBPF_PAUSED = 8
    End Enum
End Namespace
