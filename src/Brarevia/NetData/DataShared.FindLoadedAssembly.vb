' Finds an assembly already loaded into the current application domain by its exact full name, and
' holds shared lookup tables for the DataShared class. The three char arrays and the string array
' are each filled from StringResources.StringTable.ReadPackedString as field initializers. Visual
' Basic runs those initializers before the body of the shared constructor, and that body then
' sorts ReservedWords and QuoteAnyChars in place. Because the class declares an explicit shared
' constructor, the first use of any shared member builds every table and performs both sorts, and
' that includes a call to FindLoadedAssembly. If any table read throws, the type fails with a
' TypeInitializationException and stays unusable for the rest of the application domain.
Imports System.Reflection
Namespace Brarevia.NetData
Partial Public Class DataShared
    ''' <summary>
    ''' Scans the loaded assemblies and returns the first one whose FullName equals fullName as a
    ''' whole string, so the caller must pass the complete display name. A bare simple name will not
    ''' match, and neither will a name with a different version, culture or public key token. The
    ''' method never loads anything, so an assembly that has not yet been loaded yields Nothing even
    ''' if it could be found on disk.
    ''' </summary>
    Friend Shared Function FindLoadedAssembly(fullName As String) As [Assembly]
        ' GetAssemblies returns an array taken at the moment of the call, so assemblies loaded on
        ' other threads while the loop runs are not seen and do not disturb the enumeration.
        For Each asm As [Assembly] In AppDomain.CurrentDomain.GetAssemblies()
            ' Visual Basic's = on strings follows the file's Option Compare setting, and a Nothing
            ' argument is treated as an empty string rather than causing an exception.
            If asm.FullName = fullName Then
                ' When the same full name is loaded more than once, for example into different
                ' load contexts, the earliest one in the array wins.
                Return asm
            End If
        Next
        ' Nothing signals that no loaded assembly matched, so callers have to check for it before
        ' using the result.
        Return Nothing
    End Function
    ''' <summary>
    ''' Each field gets its own char array built once at type initialization. Order is kept as read
    ''' for QuoteFirstChars and InvalidNameChars; only QuoteAnyChars is reordered in the shared
    ''' constructor.
    ''' </summary>
    Friend Shared QuoteFirstChars As Char() = StringResources.StringTable.ReadPackedString(109603).ToCharArray
    ''' <summary>
    ''' Unlike the other two char arrays, this one is reordered by Array.Sort in the shared
    ''' constructor, so once initialization completes, readers see it in ascending character order
    ''' rather than in the order the string table returned.
    ''' </summary>
    Friend Shared QuoteAnyChars As Char() = StringResources.StringTable.ReadPackedString(109624).ToCharArray
    ''' <summary>
    ''' The field holds a single shared array that any code in the assembly can write to, so
    ''' changing an element changes it for every caller in the application domain.
    ''' </summary>
    Friend Shared InvalidNameChars As Char() = StringResources.StringTable.ReadPackedString(109669).ToCharArray
    ''' <summary>
    ''' Each entry is read by its own call during type initialization, so the length of the array is
    ''' fixed by this list. The position of an entry here says nothing about its index afterwards,
    ''' because the shared constructor sorts the whole array in place. Duplicate entries, if the
    ''' table held any, would simply sit next to each other after sorting.
    ''' </summary>
    Friend Shared ReservedWords As String() = New String() {
        StringResources.StringTable.ReadPackedString(109686), StringResources.StringTable.ReadPackedString(109693), StringResources.StringTable.ReadPackedString(109700), StringResources.StringTable.ReadPackedString(109725),
        StringResources.StringTable.ReadPackedString(109736), StringResources.StringTable.ReadPackedString(109743), StringResources.StringTable.ReadPackedString(109750), StringResources.StringTable.ReadPackedString(109773),
        StringResources.StringTable.ReadPackedString(109778), StringResources.StringTable.ReadPackedString(109785), StringResources.StringTable.ReadPackedString(109804), StringResources.StringTable.ReadPackedString(109831),
        StringResources.StringTable.ReadPackedString(109838), StringResources.StringTable.ReadPackedString(109853), StringResources.StringTable.ReadPackedString(108367), StringResources.StringTable.ReadPackedString(109866),
        StringResources.StringTable.ReadPackedString(109881), StringResources.StringTable.ReadPackedString(109886), StringResources.StringTable.ReadPackedString(108381), StringResources.StringTable.ReadPackedString(109895),
        StringResources.StringTable.ReadPackedString(109914), StringResources.StringTable.ReadPackedString(109927), StringResources.StringTable.ReadPackedString(109958), StringResources.StringTable.ReadPackedString(109979),
        StringResources.StringTable.ReadPackedString(109998), StringResources.StringTable.ReadPackedString(110009), StringResources.StringTable.ReadPackedString(110024), StringResources.StringTable.ReadPackedString(110037),
        StringResources.StringTable.ReadPackedString(110066), StringResources.StringTable.ReadPackedString(110089), StringResources.StringTable.ReadPackedString(110112), StringResources.StringTable.ReadPackedString(110135),
        StringResources.StringTable.ReadPackedString(110160), StringResources.StringTable.ReadPackedString(110189), StringResources.StringTable.ReadPackedString(110218), StringResources.StringTable.ReadPackedString(110247),
        StringResources.StringTable.ReadPackedString(110268), StringResources.StringTable.ReadPackedString(110299), StringResources.StringTable.ReadPackedString(110316), StringResources.StringTable.ReadPackedString(110339),
        StringResources.StringTable.ReadPackedString(60967), StringResources.StringTable.ReadPackedString(110356), StringResources.StringTable.ReadPackedString(110373), StringResources.StringTable.ReadPackedString(110388),
        StringResources.StringTable.ReadPackedString(110403), StringResources.StringTable.ReadPackedString(110416), StringResources.StringTable.ReadPackedString(110425), StringResources.StringTable.ReadPackedString(110448),
        StringResources.StringTable.ReadPackedString(110465), StringResources.StringTable.ReadPackedString(110482), StringResources.StringTable.ReadPackedString(110505), StringResources.StringTable.ReadPackedString(110522),
        StringResources.StringTable.ReadPackedString(110535), StringResources.StringTable.ReadPackedString(110544), StringResources.StringTable.ReadPackedString(110553), StringResources.StringTable.ReadPackedString(110562),
        StringResources.StringTable.ReadPackedString(110569), StringResources.StringTable.ReadPackedString(110576), StringResources.StringTable.ReadPackedString(110587), StringResources.StringTable.ReadPackedString(110600),
        StringResources.StringTable.ReadPackedString(823), StringResources.StringTable.ReadPackedString(110609), StringResources.StringTable.ReadPackedString(110620), StringResources.StringTable.ReadPackedString(110633),
        StringResources.StringTable.ReadPackedString(110652), StringResources.StringTable.ReadPackedString(61492), StringResources.StringTable.ReadPackedString(61003), StringResources.StringTable.ReadPackedString(110663),
        StringResources.StringTable.ReadPackedString(110678), StringResources.StringTable.ReadPackedString(110687), StringResources.StringTable.ReadPackedString(110698), StringResources.StringTable.ReadPackedString(110707),
        StringResources.StringTable.ReadPackedString(110716), StringResources.StringTable.ReadPackedString(110733), StringResources.StringTable.ReadPackedString(110748), StringResources.StringTable.ReadPackedString(110767),
        StringResources.StringTable.ReadPackedString(110786), StringResources.StringTable.ReadPackedString(110803), StringResources.StringTable.ReadPackedString(110814), StringResources.StringTable.ReadPackedString(110831),
        StringResources.StringTable.ReadPackedString(110840), StringResources.StringTable.ReadPackedString(110853), StringResources.StringTable.ReadPackedString(110862), StringResources.StringTable.ReadPackedString(110883),
        StringResources.StringTable.ReadPackedString(110904), StringResources.StringTable.ReadPackedString(110909), StringResources.StringTable.ReadPackedString(110922), StringResources.StringTable.ReadPackedString(110929),
        StringResources.StringTable.ReadPackedString(110934), StringResources.StringTable.ReadPackedString(110945), StringResources.StringTable.ReadPackedString(110960), StringResources.StringTable.ReadPackedString(110971),
        StringResources.StringTable.ReadPackedString(110984), StringResources.StringTable.ReadPackedString(111005), StringResources.StringTable.ReadPackedString(111012), StringResources.StringTable.ReadPackedString(111027),
        StringResources.StringTable.ReadPackedString(111044), StringResources.StringTable.ReadPackedString(111061), StringResources.StringTable.ReadPackedString(111078), StringResources.StringTable.ReadPackedString(111087),
        StringResources.StringTable.ReadPackedString(111092), StringResources.StringTable.ReadPackedString(111101), StringResources.StringTable.ReadPackedString(111108), StringResources.StringTable.ReadPackedString(111133),
        StringResources.StringTable.ReadPackedString(111142), StringResources.StringTable.ReadPackedString(111153), StringResources.StringTable.ReadPackedString(111162), StringResources.StringTable.ReadPackedString(111177),
        StringResources.StringTable.ReadPackedString(111194), StringResources.StringTable.ReadPackedString(111203), StringResources.StringTable.ReadPackedString(111224), StringResources.StringTable.ReadPackedString(111241),
        StringResources.StringTable.ReadPackedString(111252), StringResources.StringTable.ReadPackedString(111263), StringResources.StringTable.ReadPackedString(111270), StringResources.StringTable.ReadPackedString(111277),
        StringResources.StringTable.ReadPackedString(111286), StringResources.StringTable.ReadPackedString(111293), StringResources.StringTable.ReadPackedString(108456), StringResources.StringTable.ReadPackedString(111306),
        StringResources.StringTable.ReadPackedString(29076), StringResources.StringTable.ReadPackedString(111315), StringResources.StringTable.ReadPackedString(1883), StringResources.StringTable.ReadPackedString(111338),
        StringResources.StringTable.ReadPackedString(111345), StringResources.StringTable.ReadPackedString(87959), StringResources.StringTable.ReadPackedString(111354), StringResources.StringTable.ReadPackedString(108467),
        StringResources.StringTable.ReadPackedString(111367), StringResources.StringTable.ReadPackedString(111380), StringResources.StringTable.ReadPackedString(111399), StringResources.StringTable.ReadPackedString(111406),
        StringResources.StringTable.ReadPackedString(111411), StringResources.StringTable.ReadPackedString(111438), StringResources.StringTable.ReadPackedString(111451), StringResources.StringTable.ReadPackedString(111468),
        StringResources.StringTable.ReadPackedString(111473), StringResources.StringTable.ReadPackedString(111484), StringResources.StringTable.ReadPackedString(111507), StringResources.StringTable.ReadPackedString(111518),
        StringResources.StringTable.ReadPackedString(111541), StringResources.StringTable.ReadPackedString(111560), StringResources.StringTable.ReadPackedString(111577), StringResources.StringTable.ReadPackedString(111598),
        StringResources.StringTable.ReadPackedString(111613), StringResources.StringTable.ReadPackedString(111628), StringResources.StringTable.ReadPackedString(111639), StringResources.StringTable.ReadPackedString(111656),
        StringResources.StringTable.ReadPackedString(111671), StringResources.StringTable.ReadPackedString(111690), StringResources.StringTable.ReadPackedString(111707), StringResources.StringTable.ReadPackedString(111722),
        StringResources.StringTable.ReadPackedString(111733), StringResources.StringTable.ReadPackedString(111742), StringResources.StringTable.ReadPackedString(111751), StringResources.StringTable.ReadPackedString(111764),
        StringResources.StringTable.ReadPackedString(111783), StringResources.StringTable.ReadPackedString(111804), StringResources.StringTable.ReadPackedString(111819), StringResources.StringTable.ReadPackedString(111842),
        StringResources.StringTable.ReadPackedString(111875), StringResources.StringTable.ReadPackedString(111892), StringResources.StringTable.ReadPackedString(111907), StringResources.StringTable.ReadPackedString(111936),
        StringResources.StringTable.ReadPackedString(111949), StringResources.StringTable.ReadPackedString(111964), StringResources.StringTable.ReadPackedString(111979), StringResources.StringTable.ReadPackedString(111990),
        StringResources.StringTable.ReadPackedString(112003), StringResources.StringTable.ReadPackedString(112018), StringResources.StringTable.ReadPackedString(112031), StringResources.StringTable.ReadPackedString(112038),
        StringResources.StringTable.ReadPackedString(112055), StringResources.StringTable.ReadPackedString(112074), StringResources.StringTable.ReadPackedString(112085), StringResources.StringTable.ReadPackedString(112098),
        StringResources.StringTable.ReadPackedString(112115), StringResources.StringTable.ReadPackedString(112124), StringResources.StringTable.ReadPackedString(112131), StringResources.StringTable.ReadPackedString(112142),
        StringResources.StringTable.ReadPackedString(112155), StringResources.StringTable.ReadPackedString(112168), StringResources.StringTable.ReadPackedString(75425), StringResources.StringTable.ReadPackedString(112175),
        StringResources.StringTable.ReadPackedString(112192), StringResources.StringTable.ReadPackedString(112211), StringResources.StringTable.ReadPackedString(61235), StringResources.StringTable.ReadPackedString(61536),
        StringResources.StringTable.ReadPackedString(108517), StringResources.StringTable.ReadPackedString(112226), StringResources.StringTable.ReadPackedString(112233), StringResources.StringTable.ReadPackedString(814),
        StringResources.StringTable.ReadPackedString(112252), StringResources.StringTable.ReadPackedString(112261), StringResources.StringTable.ReadPackedString(112272), StringResources.StringTable.ReadPackedString(112285),
        StringResources.StringTable.ReadPackedString(112318), StringResources.StringTable.ReadPackedString(112331), StringResources.StringTable.ReadPackedString(112340), StringResources.StringTable.ReadPackedString(112351),
        StringResources.StringTable.ReadPackedString(112364), StringResources.StringTable.ReadPackedString(112371), StringResources.StringTable.ReadPackedString(112380), StringResources.StringTable.ReadPackedString(108585),
        StringResources.StringTable.ReadPackedString(112399), StringResources.StringTable.ReadPackedString(112414), StringResources.StringTable.ReadPackedString(112425), StringResources.StringTable.ReadPackedString(112434),
        StringResources.StringTable.ReadPackedString(112453), StringResources.StringTable.ReadPackedString(112460), StringResources.StringTable.ReadPackedString(1876), StringResources.StringTable.ReadPackedString(112469),
        StringResources.StringTable.ReadPackedString(112480)}
    ''' <summary>
    ''' Public and mutable with a default of True, so any code that can see DataShared, inside or
    ''' outside this assembly, can change it. The new value then applies to every user of the class
    ''' in the application domain.
    ''' </summary>
    Public Shared MySqlAllowZeroDatetime As Boolean = True
    ''' <summary>
    ''' Starts as False and, being Friend, can only be changed by code in this assembly. Like the
    ''' public flag above, it holds one value shared by all users of the class.
    ''' </summary>
    Friend Shared ZeroDateSupport As Boolean = False
    ''' <summary>
    ''' Runs once per application domain, after all the field initializers above have completed, so
    ''' both arrays are already filled when the sorts start. Another thread that touches the type
    ''' meanwhile waits until this finishes.
    ''' </summary>
    Shared Sub New()
        ' Array.Sort on strings uses the default comparer, which follows the current culture at
        ' the time the type is initialized. A BinarySearch over ReservedWords must use the same comparer,
        ' or it can miss entries that are present. With an ordinal comparer, for example, entries
        ' that differ only in case can fall in a different order.
        Array.Sort(ReservedWords)
        ' Sorting a Char array compares the numeric UTF-16 code units and ignores culture, unlike
        ' the string sort above. For example, 'Z' (90) lands before 'a' (97), and '0' (48) lands
        ' before both. A search over this array must therefore use the default Char comparison
        ' too.
        Array.Sort(QuoteAnyChars)
    End Sub
End Class
End Namespace
