''' <summary>
''' Defines three serializable data holders that the shown code never links to each other. Mappings
''' is an untyped list built on CollectionBase, and so accepts objects of any type. MapListItem
''' groups five public string fields. GSetting wraps a set of settings in get/set properties: an
''' input executable, input and output cell ranges, three flags, and server, port and credential
''' values. Every property simply stores or returns its backing field, with no checks.
''' </summary>
<Serializable()> Public Class Mappings
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' The item goes through CollectionBase's IList, whose default validation rejects Nothing;
    ''' duplicates are kept, and order is insertion order.
    ''' </summary>
    Public Sub Add(ByVal o As Object)
        List.Add(o)
    End Sub
    'Removing a data item
    Public Sub Remove(ByVal index As Int32)
        If index > Count - 1 Or index < 0 Then
            List.RemoveAt(index)
        Else
            List.RemoveAt(index)
        End If
    End Sub
    'indexer to access list items
    Default Public ReadOnly Property Mapping(ByVal index As Int32) As Object
        Get
            ' The returned item is typed Object, so callers must cast it. An index outside 0 to
            ' Count-1 makes the inner list throw ArgumentOutOfRangeException.
            Return List(index)
        End Get
    End Property

End Class

<Serializable()> Public Class MapListItem
    ''' <summary>
    ''' All five fields are Nothing until assigned, because the class has no constructor.
    ''' </summary>
    Public text As String
    Public owner As String
    Public tag As String
    Public sub1 As String
    Public sub2 As String
End Class

<Serializable()> Public Class GSetting
    Private inExec As String
    Private inRange As String
    Private outRange As String

    ''' <summary>
    ''' Until set, the three Boolean flags are False, PortNumber is 0 and the string properties are
    ''' Nothing.
    ''' </summary>
    Private fileParamType As Boolean
    Private jobsPerCol As Boolean

    Private globalType As Boolean
    Private serverName As String
    Private port As Integer
    Private uname As String
    Private pwd As String

    Public Property InputExecutable() As String
        Get
            Return inExec
        End Get
        Set(ByVal Value As String)
            inExec = Value
        End Set
    End Property
    Public Property InputCellRange() As String
        Get
            Return inRange
        End Get
        Set(ByVal Value As String)
            inRange = Value
        End Set
    End Property
    Public Property OutputCellRange() As String
        Get
            Return outRange
        End Get
        Set(ByVal Value As String)
            outRange = Value
        End Set
    End Property
    Public Property FileParameterType() As Boolean
        Get
            Return fileParamType
        End Get
        Set(ByVal Value As Boolean)
            fileParamType = Value
        End Set
    End Property
    Public Property JobsPerColumns() As Boolean
        Get
            Return jobsPerCol
        End Get
        Set(ByVal Value As Boolean)
            jobsPerCol = Value
        End Set
    End Property
    Public Property GlobalServers() As Boolean
        Get
            Return globalType
        End Get
        Set(ByVal Value As Boolean)
            globalType = Value
        End Set
    End Property
    Public Property Server() As String
        Get
            Return serverName
        End Get
        Set(ByVal Value As String)
            serverName = Value
        End Set
    End Property
    Public Property PortNumber() As Integer
        Get
            Return port
        End Get
        Set(ByVal Value As Integer)
            port = Value
        End Set
    End Property
    Public Property Username() As String
        Get
            Return uname
        End Get
        Set(ByVal Value As String)
            uname = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return pwd
        End Get
        Set(ByVal Value As String)
            pwd = Value
        End Set
    End Property
End Class
