' Holds the user-facing text for the backup, restore, connect, driver and database dialogs and
' their validation prompts, as shared properties with English defaults. Each property is Shared
' and writable, so a caller can assign translated text once and every later read anywhere in the
' process sees it. No value is fixed, so text read before an assignment still gets the default.
Namespace Brarevia.NetData

  ''' <summary>
  ''' Common strings that are translatable.
  ''' </summary>
  ''' <remarks>These strings should be overridden by the caller if localization is desired.</remarks>
  Public NotInheritable Class Localize

    ''' <summary>
    ''' Button captions are kept apart from the dialog-specific labels, so one translation of OK and
    ''' Cancel covers every dialog that reads them.
    ''' </summary>
    Public Shared Property ButtonTextOK As String = "OK"
    Public Shared Property ButtonTextCancel As String = "Cancel"

    Public Shared Property DialogBackupDestinationPath As String = "Backup file path"
    Public Shared Property DialogBackupAppendDateTime As String = "Append date/time to filename"

    Public Shared Property DialogRestoreSourcePath As String = "Source backup file path"

    Public Shared Property DialogConnectServerDNS As String = "Server DNS:"
    Public Shared Property DialogConnectDatabaseName As String = "Database name:"
    Public Shared Property DialogConnectDatabasePassword As String = "Database password:"
    Public Shared Property DialogConnectSystemDatabase As String = "System database:"
    Public Shared Property DialogConnectUserName As String = "User name:"
    Public Shared Property DialogConnectConnect As String = "Connect"
    Public Shared Property DialogConnectLogin As String = "Login name:"
    Public Shared Property DialogConnectPassword As String = "Password:"
    Public Shared Property DialogConnectOSAuthentication As String = "Use OS authentication for connection:"
    Public Shared Property DialogConnectUseMicrosoftADO As String = "Use Microsoft ADO for Connection:"
    Public Shared Property DialogConnectOpenMode As String = "Open Mode:"
    ''' <summary>
    ''' The two browse captions default to the same "..." text but are separate properties, so each
    ''' browse button can be relabelled on its own.
    ''' </summary>
    Public Shared Property DialogConnectBrowseDatabase As String = "..."
    Public Shared Property DialogConnectBrowseSystemDatabase As String = "..."
    Public Shared Property DialogConnectDatabaseCreate As String = "Create"
    Public Shared Property DialogConnectDatabaseConnection As String = "Connection"
    ''' <summary>
    ''' The unspecified mode and the explicit DenyNone mode both describe share-deny none, but their
    ''' labels differ so a user can tell the two choices apart.
    ''' </summary>
    Public Shared Property DialogConnectOpenModeUnspecified As String = "Unspecified (share-deny none)"
    Public Shared Property DialogConnectOpenModeRead As String = "Read"
    Public Shared Property DialogConnectOpenModeWrite As String = "Write"
    Public Shared Property DialogConnectOpenModeReadWrite As String = "Read/Write"
    Public Shared Property DialogConnectOpenModeDenyRead As String = "Share-Deny Read"
    Public Shared Property DialogConnectOpenModeDenyWrite As String = "Share-Deny Write"
    Public Shared Property DialogConnectOpenModeDenyNone As String = "Share-Deny None"
    Public Shared Property DialogConnectOpenModeExclusive As String = "Share-Exclusive"

    Public Shared Property DialogDriverText As String = "Driver:"
    ''' <summary>
    ''' This default matches DialogDatabaseSelect, yet the two stay separate so the driver and
    ''' database selectors can be translated differently.
    ''' </summary>
    Public Shared Property DialogDriverSelect As String = "Select..."
    Public Shared Property DialogDriverUnicodeEnable As String = "Enable Unicode:"
    Public Shared Property DialogDatabasesText As String = "Available databases:"
    Public Shared Property DialogDatabaseSelect As String = "Select..."

    ''' <summary>
    ''' Prompt wording for a missing database path; like the other messages here it is plain text
    ''' with no format placeholders.
    ''' </summary>
    Public Shared Property MessageEnterDatabasePath As String = "Please enter a database path."
    Public Shared Property MessageMissingServerDNS As String = "Please enter a server DNS."

  End Class

End Namespace
