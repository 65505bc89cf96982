Option Strict On
Option Explicit On

''' <summary>
''' One server of a game: the list file to download from and the game server it stands for.
''' </summary>
Public Class ConfigList

	Public Property Name As String
	Public Property Text As String
	Public Property ListUrl As String
	Public Property GameServerIP As String
	Public Property GameTrackerUrl As String

End Class
