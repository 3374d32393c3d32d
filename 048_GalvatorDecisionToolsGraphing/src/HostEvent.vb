''' <summary>
''' A <see cref="HostEvent"/> is a skeleton intended to consolidate
''' various <see cref="HostEvent"/>s into a single, polymorphic
''' type.  It has no properties in and of itself.
'''</summary>
Public MustInherit Class HostEvent

    ''' <exclude/>
    Protected Sub New()
        ' The constructor is protected, so only derived events such as EditTextHostEvent can be
        ' created.
        MyBase.New()

    End Sub

End Class   ' HostEvent
