' Plugin definitions let a loader test whether a loaded object fits a target type T and record
' each fitting object once. The simple definition keeps accepted instances in an ArrayList and
' turns away any that are already in it. The complex definition creates a fresh key provider V for
' each instance, passes the instance to it, and stores the instance in a Hashtable under the
' provider's key, turning away a second instance with the same key. Each key provider casts the
' instance to one interface and reads one number or string from it as the key. Callers must assign
' InstanceTracker before calling DoInterfaceCheckAndStore.
Imports EvvaLin.Interfaces


'These first two are sort of generic
'These interface definitions are used to help the loader determine the correct way to
'handle each plugin object instance returned
Public Interface IPluginInterfaceDefinition
    Property LoadingName() As String

    ''' <summary>
    ''' Passes when objectType equals the definition's target type, derives from it or implements
    ''' it, so the loader can screen a type before it creates an instance.
    ''' </summary>
    Function IsAssignableFrom(ByVal objectType As Type) As Boolean
    ''' <summary>
    ''' Returns True only when the instance fits the target type and has just been stored; False
    ''' means wrong type or already held.
    ''' </summary>
    Function DoInterfaceCheckAndStore(ByVal instance As Object) As Boolean
End Interface
Public Class PluginInterfaceSimpleDefinition(Of T)
    Implements IPluginInterfaceDefinition

    Public Property LoadingName() As String Implements IPluginInterfaceDefinition.LoadingName

    ''' <summary>
    ''' Caller-supplied list that receives every accepted instance; it must be set before any check,
    ''' and the caller keeps a reference to the same list, so additions show up there.
    ''' </summary>
    Public Property InstanceTracker() As ArrayList

    Public Function IsAssignableFrom(ByVal objectType As Type) As Boolean Implements IPluginInterfaceDefinition.IsAssignableFrom
        ' Example: with T as an interface, a class that implements it returns True, while an
        ' unrelated class returns False.
        Return GetType(T).IsAssignableFrom(objectType)
    End Function
    Public Function DoInterfaceCheckAndStore(ByVal instance As Object) As Boolean Implements IPluginInterfaceDefinition.DoInterfaceCheckAndStore
        If Not GetType(T).IsAssignableFrom(instance.GetType) Then
            Return False
        Else
            ' Only keep one of these No matter what
            If InstanceTracker.Contains(instance) Then
                ' Contains compares with Equals, so an instance that equals one already stored
                ' counts as a duplicate and is not added a second time.
                Return False
            End If
            InstanceTracker.Add(instance)
            Return True
        End If
    End Function
End Class
''' <summary>
''' T is the type an instance must fit, U is the key type, and V builds the key; V's cast target has
''' to match T, or setting Instance throws an InvalidCastException once the type check has passed.
''' </summary>
Public Class PluginInterfaceComplexDefinition(Of T, U, V As {New, IPluginInterfaceKeyProvider(Of U)})
    Implements IPluginInterfaceDefinition

    Public Property LoadingName() As String Implements IPluginInterfaceDefinition.LoadingName

    Public Property InstanceTracker() As Hashtable

    Public Function IsAssignableFrom(ByVal objectType As Type) As Boolean Implements IPluginInterfaceDefinition.IsAssignableFrom
        Return GetType(T).IsAssignableFrom(objectType)
    End Function
    Public Function DoInterfaceCheckAndStore(ByVal instance As Object) As Boolean Implements IPluginInterfaceDefinition.DoInterfaceCheckAndStore
        If Not GetType(T).IsAssignableFrom(instance.GetType) Then
            Return False
        Else
            ' A new provider is made for every call, so no key state carries over from one
            ' instance to the next.
            Dim keyProvider As New V()
            keyProvider.Instance = instance

            ' Only keep one of these No matter what
            If InstanceTracker.ContainsKey(keyProvider.Key) Then
                ' Checking first matters because Hashtable.Add throws an ArgumentException on a
                ' key it already holds; for example, a second alert whose AlertNumber is 5 returns
                ' False and leaves the first one in place.
                Return False
            End If

            InstanceTracker.Add(keyProvider.Key, instance)
            Return True
        End If
    End Function
End Class


'These interface key providers will allow the loader to know how to store the loaded object
Public Class PluginInterfaceAlertKeyProvider
    Implements IPluginInterfaceKeyProvider(Of Integer)

    Public Alert As IAlert
    Public ReadOnly Property Key() As Integer Implements IPluginInterfaceKeyProvider(Of Integer).Key
        Get
            ' Instance must be set before Key is read; if it is not, Alert is Nothing and reading
            ' the key throws a NullReferenceException.
            Return Alert.AlertNumber
        End Get
    End Property
    Public WriteOnly Property Instance() As Object Implements IPluginInterfaceKeyProvider(Of Integer).Instance
        Set(ByVal value As Object)
            ' CType throws an InvalidCastException when value does not implement IAlert, so
            ' DoInterfaceCheckAndStore stops before anything is stored.
            Alert = CType(value, IAlert)
        End Set
    End Property
End Class
Public Class PluginInterfaceConfigKeyProvider
    Implements IPluginInterfaceKeyProvider(Of Integer)

    Public Config As IConfig
    Public ReadOnly Property Key() As Integer Implements IPluginInterfaceKeyProvider(Of Integer).Key
        Get
            Return Config.ConfigurationNumber
        End Get
    End Property
    Public WriteOnly Property Instance() As Object Implements IPluginInterfaceKeyProvider(Of Integer).Instance
        Set(ByVal value As Object)
            Config = CType(value, IConfig)
        End Set
    End Property
End Class
Public Class PluginInterfaceGatherKeyProvider
    Implements IPluginInterfaceKeyProvider(Of Integer)

    Public Gather As IGather
    Public ReadOnly Property Key() As Integer Implements IPluginInterfaceKeyProvider(Of Integer).Key
        Get
            ' The gather key uses ConfigurationNumber, the same property name the config provider
            ' reads, so the two kinds can yield equal numbers.
            Return Gather.ConfigurationNumber
        End Get
    End Property
    Public WriteOnly Property Instance() As Object Implements IPluginInterfaceKeyProvider(Of Integer).Instance
        Set(ByVal value As Object)
            Gather = CType(value, IGather)
        End Set
    End Property
End Class
Public Class PluginInterfaceJobEngineKeyProvider
    Implements IPluginInterfaceKeyProvider(Of Integer)

    Public JobEngine As IJobEngine
    Public ReadOnly Property Key() As Integer Implements IPluginInterfaceKeyProvider(Of Integer).Key
        Get
            Return JobEngine.EngineNumber
        End Get
    End Property
    Public WriteOnly Property Instance() As Object Implements IPluginInterfaceKeyProvider(Of Integer).Instance
        Set(ByVal value As Object)
            JobEngine = CType(value, IJobEngine)
        End Set
    End Property
End Class
Public Class PluginInterfaceMonitorKeyProvider
    Implements IPluginInterfaceKeyProvider(Of Integer)

    Public Monitor As IMonitor
    Public ReadOnly Property Key() As Integer Implements IPluginInterfaceKeyProvider(Of Integer).Key
        Get
            Return Monitor.MonitorNumber
        End Get
    End Property
    Public WriteOnly Property Instance() As Object Implements IPluginInterfaceKeyProvider(Of Integer).Instance
        Set(ByVal value As Object)
            Monitor = CType(value, IMonitor)
        End Set
    End Property
End Class
Public Class PluginInterfaceRemoteScheduleKeyProvider
    Implements IPluginInterfaceKeyProvider(Of String)

    Public RemoteSchedule As IRemoteSchedule
    Public ReadOnly Property Key() As String Implements IPluginInterfaceKeyProvider(Of String).Key
        Get
            ' String keys in a Hashtable match by exact, case-sensitive comparison, so the same
            ' GUID written in upper case and in lower case gives two separate keys.
            Return RemoteSchedule.ScheduleGuid
        End Get
    End Property
    Public WriteOnly Property Instance() As Object Implements IPluginInterfaceKeyProvider(Of String).Instance
        Set(ByVal value As Object)
            RemoteSchedule = CType(value, IRemoteSchedule)
        End Set
    End Property
End Class
Public Class PluginInterfaceServiceCommandKeyProvider
    Implements IPluginInterfaceKeyProvider(Of Integer)

    Public ServiceCommand As ISvcCommand
    Public ReadOnly Property Key() As Integer Implements IPluginInterfaceKeyProvider(Of Integer).Key
        Get
            Return ServiceCommand.CommandNumber
        End Get
    End Property
    Public WriteOnly Property Instance() As Object Implements IPluginInterfaceKeyProvider(Of Integer).Instance
        Set(ByVal value As Object)
            ServiceCommand = CType(value, ISvcCommand)
        End Set
    End Property
End Class
