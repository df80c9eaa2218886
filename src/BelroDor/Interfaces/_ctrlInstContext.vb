Option Strict Off
Option Explicit On

Namespace Interfaces

    ''' <summary>
    ''' The control's COM source interface (event IID 5243B2D8-4EDA-42B1-8B1F-C969A74C03F9). The
    ''' control raises no events, so it declares none.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("5243B2D8-4EDA-42B1-8B1F-C969A74C03F9"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
    Public Interface __ctrlInstContext
    End Interface

    ''' <summary>
    ''' The control's class interface; the control adds no public members of its own.
    ''' </summary>
    Public Interface _ctrlInstContext
    End Interface

    ''' <summary>
    ''' The .NET event interface of __ctrlInstContext, with the same (empty) set of events.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Interface __ctrlInstContext_Event
    End Interface

End Namespace
