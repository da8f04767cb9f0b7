' Holds shared constants for separators, a root tag name and SQL text, plus a process-wide
' assembly-name cache and Win32 declarations for listing network servers through Netapi32.
Namespace Brarevia.NetData
    Partial Public Class DataShared
        Friend Const CommaSeparator As String = ","
        ''' <summary>
        ''' Holds PipeSeparator twice, so splitting on "|" alone would also cut this separator
        ''' apart.
        ''' </summary>
        Friend Const DoublePipeSeparator As String = "||"
        Friend Const RootTag As String = "Brarevia"
        Friend Const PipeSeparator As String = "|"
        Friend Const SemicolonSeparator As String = ";"

        Friend Const MySqlDateTimeTypeName As String = "MySqlDateTime"
        Friend Const NULLVALUE As String = NULLS
        Friend Const SPECIALLIKE As String = "SIMILAR TO"
        Friend Const KeyLastPathBackup As String = "Backup_Path"

        ''' <summary>
        ''' Shared, so one cache serves every instance in the process.
        ''' </summary>
        Private Shared _assemblyNameCache As System.Collections.Generic.Dictionary(Of String, System.Reflection.AssemblyName)

        ''' <summary>
        ''' Auto lets the runtime pick the ANSI or Unicode entry point; the buffer it returns must
        ''' be released with NetApiBufferFree.
        ''' </summary>
        Friend Declare Auto Function NetServerEnum Lib "Netapi32.dll" (ByVal ServerNameString As String, ByVal lLevel As Integer, ByRef ServerInfoBufferPointer As IntPtr, ByVal PreferedMaximumLength As Integer, ByRef ServerEnteries As Integer, ByRef TotalEntries As Integer, ByVal ServerType As Integer, ByVal Domain As String, ByRef ResumeHandle As IntPtr) As Integer

        ''' <summary>
        ''' SetLastError keeps the Win32 error code for Marshal.GetLastWin32Error.
        ''' </summary>
        <System.Runtime.InteropServices.DllImportAttribute("Netapi32.dll", EntryPoint:="NetApiBufferFree", SetLastError:=True)> _
        Private Shared Function NetApiBufferFree(ByVal BufferHandle As IntPtr) As Int32
        End Function

        Public Sub New()

        End Sub

    End Class

End Namespace
