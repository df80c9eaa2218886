Option Strict Off
Option Explicit On

Namespace Interfaces

    ''' <summary>
    ''' The control's COM source interface (event IID 291EB116-EA73-48B6-A1B1-907FCEC015CD). The
    ''' control raises no events, so it declares none.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("291EB116-EA73-48B6-A1B1-907FCEC015CD"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
    Public Interface __CtrlDataContext
    End Interface

    ''' <summary>
    ''' The control's class interface; the control adds no public members of its own.
    ''' </summary>
    Public Interface _CtrlDataContext
    End Interface

    ''' <summary>
    ''' The .NET event interface of __CtrlDataContext, with the same (empty) set of events.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Interface __CtrlDataContext_Event
    End Interface

End Namespace
