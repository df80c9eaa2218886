Option Strict Off
Option Explicit On

Partial Public Class Interfaces

    ''' <summary>
    ''' The control's COM source interface (event IID CDCA6EDA-097E-4AA9-AA55-E3D2A9A47100, the one its
    ''' event provider looks up). The control raises no events, so it declares none.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("CDCA6EDA-097E-4AA9-AA55-E3D2A9A47100"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
    Public Interface __ctrlValidation
    End Interface

    ''' <summary>
    ''' The control's class interface; the control adds no public members of its own.
    ''' </summary>
    Public Interface _ctrlValidation
    End Interface

    ''' <summary>
    ''' The .NET event interface of __ctrlValidation, with the same (empty) set of events.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Interface __ctrlValidation_Event
    End Interface

End Class
