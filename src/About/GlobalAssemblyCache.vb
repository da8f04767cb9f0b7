' Lists the assemblies in the global assembly cache through the native fusion enumeration API and
' returns a dictionary keyed by simple assembly name. GetGacAssemblies creates an enumerator and
' pulls name objects from it one at a time. It turns each object's display name into an
' AssemblyName and keeps one entry per simple name. Any negative HRESULT is raised as an
' exception, so the caller gets either the full dictionary or an exception.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Text

Namespace About
Friend Class GlobalAssemblyCache

    <DllImport("fusion.dll", EntryPoint:="CreateAssemblyEnum")>
    Private Shared Function CreateAssemblyEnum(<Out()> ByRef ppEnum As IAssemblyEnum, ByVal pUnkReserved As IntPtr, ByVal pName As IAssemblyName, ByVal dwFlags As AssemblyCacheFlags, ByVal pvReserved As IntPtr) As Integer
    End Function

    <DllImport("fusion.dll", EntryPoint:="CreateAssemblyNameObject")>
    Private Shared Function CreateAssemblyNameObject(<Out()> ByRef ppAssemblyNameObj As IAssemblyName, <MarshalAs(UnmanagedType.LPWStr)> ByVal szAssemblyName As String, ByVal dwFlags As CreateAssemblyNameObjectFlags, ByVal pvReserved As IntPtr) As Integer
    End Function

    Public Shared Function GetGacAssemblies() As Dictionary(Of String, AssemblyName)
        Dim Elenco As New Dictionary(Of String, AssemblyName)
        Dim IAssemblyName As IAssemblyName = Nothing
        Dim IAssemblyEnumerator As IAssemblyEnum = Nothing
        Dim Hr As Integer
        ' A Nothing name filter combined with the Gac flag asks for every assembly in the cache.
        Hr = CreateAssemblyEnum(IAssemblyEnumerator, IntPtr.Zero, IAssemblyName, AssemblyCacheFlags.Gac, IntPtr.Zero)
        If Hr < 0 Then
            Marshal.ThrowExceptionForHR(Hr)
        Else
            While True
                ' The same variable is overwritten on each call, and the loop treats a Nothing
                ' name as the end of the enumeration.
                Hr = IAssemblyEnumerator.GetNextAssembly(IntPtr.Zero, IAssemblyName, 0)
                If Hr < 0 Then
                    Marshal.ThrowExceptionForHR(Hr)
                Else
                    If IAssemblyName Is Nothing Then
                        Exit While
                    End If
                    Dim SStr As New StringBuilder(1024)
                    ' The buffer holds at most 1024 characters, and the flag value chooses which
                    ' parts appear in the display name; the text must parse as an AssemblyName, or
                    ' the constructor below throws.
                    Dim Hr1 As Integer = IAssemblyName.GetDisplayName(SStr, 1024, 167)
                    If Hr1 < 0 Then
                        Marshal.ThrowExceptionForHR(Hr1)
                    Else
                        Dim AName As AssemblyName = New AssemblyName(SStr.ToString())
                        If Elenco.ContainsKey(AName.Name) = True Then
                            ' gestisce l'eventualità che ci siano diverse versioni del componente NET
                            ' se ci sono diverse versioni tiene solo quella con la versione più alta
                            If AName.Version.CompareTo(Elenco.Item(AName.Name).Version) >= 0 Then
                                Elenco.Remove(AName.Name)
                                Elenco.Add(AName.Name, AName)
                            End If
                        Else
                            Elenco.Add(AName.Name, AName)
                        End If
                    End If
                End If
            End While
        End If
        Return Elenco
    End Function

End Class
End Namespace
