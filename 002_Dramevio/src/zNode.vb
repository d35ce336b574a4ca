Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.ComponentModel

<Serializable()> _
Public Class zNode
    Inherits TreeNode
    Public Sub New()
    End Sub 'New

    ' This constructor is needed during deserialization of an instance
    ' of this class.
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' The base restores the TreeNode state (text, children) from the same info.
        MyBase.New(info, context)
        ' The key names read here must match those written in GetObjectData and Serialize.
        ' GetInt32 and GetString throw a SerializationException when a key is absent.
        _MajorVersion = info.GetInt32("_MajorVersion")
        sServer = info.GetString("sServer")
        _ConnectionString = info.GetString("_ConnectionString")
    End Sub 'New

    <SecurityPermissionAttribute(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("sServer", Me.sServer)
        info.AddValue("_MajorVersion", Me._MajorVersion)
        info.AddValue("_ConnectionString", Me._ConnectionString)
    End Sub

    ' Serialize this instance and call the base class so all its
    ' fields get serialized too.
    Protected Overloads Overrides Sub Serialize(ByVal si As SerializationInfo, ByVal context As StreamingContext)
        ' These are the same three keys that GetObjectData writes, so the constructor and
        ' Deserialize can read data from either writer.
        si.AddValue("sServer", Me.sServer)
        si.AddValue("_MajorVersion", Me._MajorVersion)
        si.AddValue("_ConnectionString", Me._ConnectionString)
        ' The base call comes after these values so TreeNode adds its own fields to the same
        ' SerializationInfo.
        MyBase.Serialize(si, context)
    End Sub 'Serialize

    ' Deserialize this instance and let the base class restore its
    ' own fields.
    Protected Overloads Overrides Sub Deserialize(ByVal si As SerializationInfo, ByVal context As StreamingContext)
        _MajorVersion = si.GetInt32("_MajorVersion")
        sServer = si.GetString("sServer")
        _ConnectionString = si.GetString("_ConnectionString")
        ' These three values are read first, then the base restores the TreeNode fields from the
        ' same info.
        MyBase.Deserialize(si, context)
    End Sub 'Deserialize

    ''' <summary>
    ''' A property grid shows this under the Connection category. The next two properties show under
    ''' INTERNAL USE ONLY.
    ''' </summary>
    <DescriptionAttribute("Connection String"), CategoryAttribute("Connection"), BrowsableAttribute(True)> _
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property
    Private _ConnectionString As String

    <DescriptionAttribute("Major Version of SQL Server"), CategoryAttribute("INTERNAL USE ONLY"), BrowsableAttribute(True)> _
    Public Property MajorVersion() As Integer
        Get
            Return _MajorVersion
        End Get
        Set(ByVal Value As Integer)
            _MajorVersion = Value
        End Set
    End Property
    Private _MajorVersion As Integer

    <DescriptionAttribute("Real Name of SQL Server"), CategoryAttribute("INTERNAL USE ONLY"), BrowsableAttribute(True)> _
    Public Property SQLServer() As String
        Get
            Return sServer
        End Get
        Set(ByVal Value As String)
            sServer = Value
        End Set
    End Property
    Private sServer As String

End Class
