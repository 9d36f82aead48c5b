' Stand-in for CATIA, a CAD system that is not rebuilt here: the INFITF types that StartCATIA calls, and a
' running session, started as CNEXT.exe VERSION RELEASE SERVICEPACK, that offers them over IPC as CATIA.Application.
Public Interface Application
    ReadOnly Property SystemConfiguration As SystemConfiguration
    ReadOnly Property Documents As Documents
End Interface

Public Interface SystemConfiguration
    ReadOnly Property Version As Integer
    ReadOnly Property Release As Integer
    ReadOnly Property ServicePack As Integer
End Interface

Public Interface Documents
    Sub Open(iFileName As String)
End Interface

Public Class Session
    Inherits MarshalByRefObject
    Implements Application, SystemConfiguration, Documents

    Public ReadOnly Property Version As Integer Implements SystemConfiguration.Version
    Public ReadOnly Property Release As Integer Implements SystemConfiguration.Release
    Public ReadOnly Property ServicePack As Integer Implements SystemConfiguration.ServicePack

    Public Sub New(args As String())
        Version = CInt(args(0))
        Release = CInt(args(1))
        ServicePack = CInt(args(2))
    End Sub

    Public ReadOnly Property SystemConfiguration As SystemConfiguration Implements Application.SystemConfiguration
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Documents As Documents Implements Application.Documents
        Get
            Return Me
        End Get
    End Property

    Public Sub Open(iFileName As String) Implements Documents.Open
        IO.File.ReadAllBytes(iFileName)
        Console.WriteLine("Opened " & iFileName)
    End Sub

    ' Without this, remoting drops the session after five idle minutes; it lives until the program ends.
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

Module CNEXT
    Sub Main(args As String())
        Runtime.Remoting.Channels.ChannelServices.RegisterChannel(New Runtime.Remoting.Channels.Ipc.IpcChannel("CATIA.Application"), False)
        Dim session As New Session(args)
        Runtime.Remoting.RemotingServices.Marshal(session, "CATIA.Application")
        Console.WriteLine("CATIA V" & session.Version & " R" & session.Release & " SP" & session.ServicePack & " ready")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
