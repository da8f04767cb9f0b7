' Two serializable exception types, built the same way, each carrying the name of the database it
' concerns, set by the public constructor and read through DatabaseName.
Imports System.Runtime.Serialization

Namespace Brarevia.NetData
 <Serializable()> _
  Public Class TransactionAlreadyActiveException
  Inherits Exception

  Private m_DatabaseName As String

  ''' <summary>
  ''' The deserialization constructor restores only base Exception state; m_DatabaseName is not part
  ''' of the serialized data, so DatabaseName is Nothing on an instance built here.
  ''' </summary>
  <System.Security.SecuritySafeCritical()> _
  <Obsolete("This contructor is obsolete")> _
  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
   MyBase.New(info, context)
  End Sub

  Public Sub New(ByVal databaseName As String)
   ' The parameterless base constructor leaves Message at its default text, so the database name
   ' is available only through DatabaseName.
   MyBase.New()
   m_DatabaseName = databaseName
  End Sub

  Public ReadOnly Property DatabaseName() As String
   Get
    Return m_DatabaseName
   End Get
  End Property

 End Class

 <Serializable()> _
  Public Class TransactionNotActivated
  Inherits Exception

  Private m_DatabaseName As String

  ''' <summary>
  ''' As in the class above, the database name does not survive serialization.
  ''' </summary>
  <Obsolete("This constructor is obsolete")> _
  <System.Security.SecuritySafeCritical()> _
  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
   MyBase.New(info, context)
  End Sub

  Public Sub New(ByVal databaseName As String)
   MyBase.New()
   m_DatabaseName = databaseName
  End Sub

  Public ReadOnly Property DatabaseName() As String
   Get
    Return m_DatabaseName
   End Get
  End Property

 End Class

End Namespace
