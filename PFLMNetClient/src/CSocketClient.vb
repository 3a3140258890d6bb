' TCP client that connects when constructed, narrowing the Long port with CInt; Shutdown stops
' both directions, then closes the socket.
Imports System
Imports System.Net.Sockets

Public Class CSocketClient
	Inherits TcpClient
	Public Sub New(ByVal strServer As String, ByVal lPort As Long)
		MyBase.New(strServer, CInt(lPort))
	End Sub

	Public Sub Shutdown()
		Dim S As Socket
		S = Me.Client
		If S Is Nothing Then
			Exit Sub
		End If
		S.Shutdown(SocketShutdown.Both)
		S.Close()
	End Sub

End Class
