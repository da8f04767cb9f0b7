Imports System.Runtime.InteropServices
Imports System.Text

Namespace About

    ''' <summary>
    ''' Flags for CreateAssemblyNameObject (fusion.dll).
    ''' </summary>
    <Flags()>
    Friend Enum CreateAssemblyNameObjectFlags As Integer
        None = 0
        ParseDisplayName = 1
    End Enum

    ''' <summary>
    ''' Cache flags for CreateAssemblyEnum (fusion.dll): Gac enumerates the global assembly cache.
    ''' </summary>
    <Flags()>
    Friend Enum AssemblyCacheFlags As Integer
        None = 0
        Gac = 2
    End Enum

    ''' <summary>
    ''' Assembly name object of fusion.dll; GetDisplayName writes its display name.
    ''' </summary>
    <ComImport(), Guid("CD193BC0-B4BC-11d2-9833-00C04FC31D2E"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Friend Interface IAssemblyName
        <PreserveSig()> Function SetProperty(ByVal propertyId As Integer, ByVal value As IntPtr, ByVal size As Integer) As Integer
        <PreserveSig()> Function GetProperty(ByVal propertyId As Integer, ByVal value As IntPtr, ByRef size As Integer) As Integer
        <PreserveSig()> Function FinalizeName() As Integer
        <PreserveSig()> Function GetDisplayName(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal displayName As StringBuilder, ByRef size As Integer, ByVal flags As Integer) As Integer
    End Interface

    ''' <summary>
    ''' Assembly enumerator of fusion.dll; GetNextAssembly yields the next name, Nothing at the end.
    ''' </summary>
    <ComImport(), Guid("21B8916C-F28E-11D2-A473-00C04F8EF448"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Friend Interface IAssemblyEnum
        <PreserveSig()> Function GetNextAssembly(ByVal reserved As IntPtr, <Out()> ByRef name As IAssemblyName, ByVal flags As Integer) As Integer
    End Interface

End Namespace
