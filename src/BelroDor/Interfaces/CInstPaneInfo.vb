Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Namespace Interfaces
''' <summary>
''' COM clients bind through this GUID and these DispIds, so changing them breaks existing callers.
''' ConnectionHandle has no explicit DispId. The string properties are marshalled as BSTR.
''' </summary>
<TypeLibType(CShort(4304)), Guid("42D23488-4411-4D86-B9BE-C55C0EC6A6C1"), ComVisible(True)> Public Interface CInstPaneInfo
    Property ConnectionHandle() As Integer
    <DispId(1745027090)> Property Port() As Integer
    <DispId(1745027089)> Property LastClickedTab() As Integer
    ''' <summary>
    ''' MarshalAs Interface passes the Assay across COM as an interface pointer to the same object.
    ''' </summary>
    <DispId(1745027087)> Property IAssayPtr() As <MarshalAs(UnmanagedType.Interface)> Interop.AgtAssayManagement.Assay
    ''' <summary>
    ''' The BStr marshalling on the property type applies both to the getter's result and to the
    ''' setter's value.
    ''' </summary>
    <DispId(1745027085)> Property AssayFile() As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027084)> Property DataFile() As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027083)> Property DownloadedFW() As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027082)> Property FilePrefix() As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027081)> Property CustomDir() As <MarshalAs(UnmanagedType.BStr)> String
    ''' <summary>
    ''' Boolean members of a COM-visible interface marshal as VARIANT_BOOL by default, so COM
    ''' callers see True as -1.
    ''' </summary>
    <DispId(1745027079)> Property IsCustomDataPath() As Boolean
    <DispId(1745027073)> Property IsOnGoingInstRun() As Boolean
    <DispId(1610809364)> Sub Reset()
    ''' <summary>
    ''' Both arguments are In/Out by reference, so the implementation can read and overwrite the
    ''' caller's window handle and show flag.
    ''' </summary>
    <DispId(1610809368)> Sub StartReaderUI(<[In](), Out()> ByRef hWnd As Integer, <[In](), Out()> ByRef blnShow As Boolean)
    ''' <summary>
    ''' Read-only, so COM callers get only a getter for this DispId and cannot set it.
    ''' </summary>
    <DispId(1745027093)> ReadOnly Property IsReaderUIVisible() As Boolean
    <DispId(1745027098)> Property FilePrefixModified() As Boolean
    <DispId(1745027101)> Property ChipSummaryWasChanged() As Boolean
End Interface
End Namespace
