Option Strict On

Imports System.IO
Imports System
Imports System.Runtime.InteropServices
Imports About

Namespace Brarevia.NetData

 Partial Public Class DataShared

#Region " GetConnectionString "

   ''' <summary>
   ''' Get the ConnectionString.
   ''' </summary>
   ''' <param name="eProviderType">The type of Provider.</param>
   ''' <param name="sServerName">The Server Name.</param>
   ''' <param name="sDatabaseName">The Database Name.</param>
   ''' <param name="sUserName">The username.</param>
   ''' <param name="sPassword">The username's password.</param>
   ''' <returns>The ConnectionString.</returns>
   ''' <remarks>
   ''' This function is similar to the GetConnectionString function 
   ''' wherein a Server Name is required.
   ''' </remarks>
   Public Shared Function GetConnectionString(ByVal eProviderType As ProviderTypeEnum, ByVal sServerName As String, ByVal sDatabaseName As String, ByVal sUserName As String, ByVal sPassword As String) As String
    ' Passes False for both the system database and OS sign-in, so the user name and password are
    ' applied whenever the driver initializes.
    Return GetConnectionString(eProviderType, sServerName, sDatabaseName, False, sUserName, sPassword, False)
   End Function

   ''' <summary>
   ''' Get the ConnectionString.
   ''' </summary>
   ''' <param name="eProviderType">The type of Provider.</param>
   ''' <param name="sServerName">The Server Name.</param>
   ''' <param name="sDatabaseName">The Database Name.</param>
   ''' <param name="sUserName">The username.</param>
   ''' <param name="sPassword">The username's password.</param>
   ''' <param name="bOSAuthentication">Are using OS Autentication?.</param>
   ''' <returns>The ConnectionString.</returns>
   Public Shared Function GetConnectionString(ByVal eProviderType As ProviderTypeEnum, ByVal sServerName As String, ByVal sDatabaseName As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bOSAuthentication As Boolean) As String
    ' Same as the overload above, but forwards the OS sign-in choice; no system database is set.
    Return GetConnectionString(eProviderType, sServerName, sDatabaseName, False, sUserName, sPassword, bOSAuthentication)
   End Function

   ''' <summary>
   ''' Get the ConnectionString.
   ''' </summary>
   ''' <param name="eProviderType">The type of Provider.</param>
   ''' <param name="sDatabaseName">The Database Name.</param>
   ''' <param name="sUserName">The username.</param>
   ''' <param name="sPassword">The username's password.</param>
   ''' <returns>The ConnectionString.</returns>
   ''' <remarks>
   ''' This function is similar to the GetConnectionString function 
   ''' wherein a Server Name is not required.
   ''' </remarks>
   Public Shared Function GetConnectionString(ByVal eProviderType As ProviderTypeEnum, ByVal sDatabaseName As String, ByVal sUserName As String, ByVal sPassword As String) As String
    ' Passes an empty server name and True for the system database, so a driver that requires one
    ' gets a system database file beside the database file.
    Return GetConnectionString(eProviderType, String.Empty, sDatabaseName, True, sUserName, sPassword, False)
   End Function

   ''' <summary>
   ''' Get the ConnectionString.
   ''' </summary>
   ''' <param name="eProviderType">The type of Provider.</param>
   ''' <param name="sServerName">The Server Name.</param>
   ''' <param name="sDatabaseName">The Database Name.</param>
   ''' <param name="bSystemDatabase">Is a SystemDatabase?.</param>
   ''' <param name="sUserName">The username.</param>
   ''' <param name="sPassword">The username's password.</param>
   ''' <returns>The ConnectionString.</returns>
   ''' <remarks></remarks>
   Public Shared Function GetConnectionString(ByVal eProviderType As ProviderTypeEnum, ByVal sServerName As String, ByVal sDatabaseName As String, ByVal bSystemDatabase As Boolean, ByVal sUserName As String, ByVal sPassword As String, ByVal bOSAuthentication As Boolean) As String
    Dim sConnectionString As String = String.Empty
    Dim sProgID As String = String.Empty
    Dim oConnection As Connection

    ' /// *******************************************
    ' /// Select possible provider type
    ' /// *******************************************
    Select Case eProviderType
     ' Access uses one of two provider IDs chosen by Is64Bit(), so the ID depends on the bitness
     ' of the running process.
     Case ProviderTypeEnum.Access
      If Is64Bit() Then
       sProgID = StringTable.ReadPackedString(72527)
      Else
       sProgID = StringTable.ReadPackedString(72697)
      End If

     Case ProviderTypeEnum.Firebird
      sProgID = StringTable.ReadPackedString(109402)

     Case ProviderTypeEnum.SQLite
      sProgID = StringTable.ReadPackedString(109467)

     Case ProviderTypeEnum.MSSQL
      sProgID = StringTable.ReadPackedString(38147)

     Case ProviderTypeEnum.MySQL
      sProgID = StringTable.ReadPackedString(51576)

     Case ProviderTypeEnum.PostgreSql
      sProgID = StringTable.ReadPackedString(65795)

     ' Any other value, including an integer cast to the enum, throws here before a connection
     ' exists, so nothing needs disposing.
     Case Else
      Throw New Exception(StringTable.ReadPackedString(109514))

    End Select

    ' /// *******************************************
    ' /// Create a new instance of the connection
    ' /// *******************************************
    oConnection = New Connection()
    ' The Try starts after construction, so the Finally block disposes the connection even when
    ' DriverInit or ConnectionString throws.
    Try
     With oConnection

      ' /// *******************************************
      ' /// Initialize connection
      ' /// *******************************************
      If .DriverInit(sProgID) Then

       ' /// *******************************************
       ' /// Set database name
       ' /// *******************************************
       If .Require(RequireEnum.DatabaseName) Then
        Select Case 1
         Case 1
          .DatabaseName = sDatabaseName
        End Select
       End If

       ' /// *******************************************
       ' /// Set datasource
       ' /// *******************************************
       If .Require(RequireEnum.ServerDNS) Then
        .DataSource = sServerName
       End If

       ' /// *******************************************
       ' /// Set system database
       ' /// *******************************************
       If .Require(RequireEnum.SystemDatabase) Then
        If bSystemDatabase Then
         ' The system database lies in the folder of sDatabaseName, so that must be a file path:
         ' for C:\Data\Shop.mdb the folder is C:\Data. An empty or root-only name makes this line
         ' throw.
         .SystemDatabaseName = Path.Combine(Path.GetDirectoryName(sDatabaseName), StringTable.ReadPackedString(68583))
        End If
       End If

       ' /// *******************************************
       ' /// Set username and password
       ' /// *******************************************
       If bOSAuthentication Then
        ' If the driver cannot use OS sign-in, the supplied user name and password are used
        ' instead, so callers asking for OS sign-in should still pass them.
        If .Supports(SupportsEnum.OSAuthentication) Then
         .OSAuthentication = True
        Else
         .UserName = sUserName
         .UserPassword = sPassword
        End If
       Else
        .UserName = sUserName
        .UserPassword = sPassword
       End If

      End If

      ' /// *******************************************
      ' /// eConnectionString
      ' /// *******************************************
      sConnectionString = .ConnectionString(True)

     End With

    Finally

     ' /// *******************************************
     ' /// Deallocate the connection
     ' /// *******************************************
     If Not oConnection Is Nothing Then
      oConnection.Dispose()
      oConnection = Nothing
     End If

    End Try

    ' /// *******************************************
    ' /// Return the ConnectionString
    ' /// *******************************************
    Return sConnectionString
   End Function

#End Region

#Region " Structures "


   ''' <summary>
   ''' Sequential layout keeps the fields in declared order for marshaling; CharSet.Auto marshals
   ''' both strings as Unicode on current Windows.
   ''' </summary>
   <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
   Private Structure ServerInfo101
    Public PlatformId As Integer
    Public Name As String
    Public VersionMajor As Integer
    Public VersionMinor As Integer
    Public ServerType As Integer
    Public Comment As String
   End Structure

#End Region

 End Class

End Namespace
