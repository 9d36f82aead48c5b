' Stand-in for Interaction.GetObject, which needs COM and always fails under Mono: attaches over IPC to the
' object that a running program offers under the class name. It takes precedence over the VB runtime's by name.
Module GetObjectStub
    Sub New()
        Runtime.Remoting.Channels.ChannelServices.RegisterChannel(New Runtime.Remoting.Channels.Ipc.IpcClientChannel(), False)
    End Sub

    Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        Return Activator.GetObject(GetType(MarshalByRefObject), "ipc://" & [Class] & "/" & [Class])
    End Function
End Module
