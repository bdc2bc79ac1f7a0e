Imports EvvaLin.Interfaces

Public Class PluginInterfacesTests

    ''' <summary>
    ''' A minimal IAlert whose only state is the number it was built with. Its other members do
    ''' nothing, so the definitions can be tested without a host.
    ''' </summary>
    Private Class NumberedAlert
        Implements IAlert
        Private ReadOnly m_Number As Integer
        Public Sub New(ByVal number As Integer)
            m_Number = number
        End Sub
        Public ReadOnly Property AlertNumber As Integer Implements IAlert.AlertNumber
            Get
                Return m_Number
            End Get
        End Property
        Public Sub Initialize(ByVal Host As IControlCenter) Implements IAlert.Initialize
        End Sub
        Public Sub Decommision() Implements IAlert.Decommision
        End Sub
        Public Sub ExecuteAlert(ByVal Contact As ContactInfo, ByVal Param1 As Integer, ByVal Param2 As Integer, ByVal Param3 As String, ByVal Param4 As String) Implements IAlert.ExecuteAlert
        End Sub
    End Class

    <Fact>
    Public Sub SimpleDefinitionKeepsEachObjectOnceAndOnlyOfItsType()
        Dim tracker As New ArrayList
        ' The definition stores what it accepts into the list given here, so the test reads the
        ' count straight from that list.
        Dim definition As New PluginInterfaceSimpleDefinition(Of IAlert) With {.InstanceTracker = tracker}
        Dim alert As New NumberedAlert(7)
        Assert.True(definition.DoInterfaceCheckAndStore(alert))
        ' The same instance is refused a second time, and a string is refused because it does not
        ' implement IAlert. That leaves one entry.
        Assert.False(definition.DoInterfaceCheckAndStore(alert))
        Assert.False(definition.DoInterfaceCheckAndStore("not a plugin"))
        Assert.Equal(1, tracker.Count)
    End Sub

    <Fact>
    Public Sub ComplexDefinitionRefusesASecondObjectWithAKeyAlreadyHeld()
        Dim tracker As New Hashtable
        ' The key provider supplies each object's key, and tracker(3) below shows that the
        ' Hashtable is keyed by AlertNumber.
        Dim definition As New PluginInterfaceComplexDefinition(Of IAlert, Integer, PluginInterfaceAlertKeyProvider) With {.InstanceTracker = tracker}
        Dim first As New NumberedAlert(3)
        Assert.True(definition.DoInterfaceCheckAndStore(first))
        ' A different object numbered 3 is refused because key 3 is already held. Number 4 is
        ' accepted, and a plain Object is refused, which leaves two entries with the first object
        ' still under key 3.
        Assert.False(definition.DoInterfaceCheckAndStore(New NumberedAlert(3)))
        Assert.True(definition.DoInterfaceCheckAndStore(New NumberedAlert(4)))
        Assert.False(definition.DoInterfaceCheckAndStore(New Object))
        Assert.Same(first, tracker(3))
        Assert.Equal(2, tracker.Count)
    End Sub
End Class
