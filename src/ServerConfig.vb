' Builds a fixed list of server entries for one game when constructed, then serves it read-only by
' position or by Name. The game string is matched against the GAME constants, and each branch
' appends its entries in order, so index 0 is the first one written. Any other string, GAME.KF
' included, leaves the list empty and Count at zero.
Option Strict On
Option Explicit On

Public Class ServerConfig

	Dim m_objList As New List(Of ConfigList)

	Public Sub New(ByVal GameName As String)
		Dim config As ConfigList

		Select Case GameName

			Case GAME.TF2
				config = New ConfigList
				config.Name = "DraraTixTF2"
				config.Text = "DraraTix TF2 (203.0.113.10:27015)"
				config.ListUrl = "http://maps.example/tf2_01/buriburiindex.txt"
				config.GameServerIP = "203.0.113.10:27015"
				config.GameTrackerUrl = "http://www.gametracker.com/server_info/203.0.113.10:27015/"
				m_objList.Add(config)

				config = New ConfigList
				config.Name = "DraraTixTF2Bot"
				config.Text = "DraraTix TF2 Bot (203.0.113.20:27015)"
				config.ListUrl = "http://maps.example/tf2_03/buriburiindex.txt"
				config.GameServerIP = "203.0.113.20:27015"
				config.GameTrackerUrl = "http://www.gametracker.com/server_info/203.0.113.20:27015/"
				m_objList.Add(config)

			Case GAME.L4D
				config = New ConfigList
				config.Name = "DraraTixL4D"
				config.Text = "DraraTix L4D wikiでオススメ9MAPパック"
				config.ListUrl = "http://files.example/BuriBuriDownLoader/L4D/buriburiindex.txt"
				config.GameServerIP = ""
				config.GameTrackerUrl = ""
				m_objList.Add(config)

			Case GAME.L4D2
				config = New ConfigList
				config.Name = "L4D2DrariVex"
				config.Text = "L4D2 DrariVexオススメマップパック"
				config.ListUrl = "http://maps.example/L4D2/buriburiindex.txt"
				config.GameServerIP = ""
				config.GameTrackerUrl = ""
				m_objList.Add(config)

			Case Else

		End Select

	End Sub

	Default Public ReadOnly Property Item(ByVal i As Integer) As ConfigList
		Get
			' List(Of T) throws for any index outside 0 to Count - 1, so check Count first.
			Return m_objList(i)
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal strName As String) As ConfigList
		Get
			For i As Integer = 0 To m_objList.Count - 1
				Dim config As ConfigList = m_objList(i)
				' The first entry whose Name equals strName is returned. If none matches, the loop
				' ends with no Return, so the property yields ConfigList's default value.
				If config.Name = strName Then
					Return m_objList(i)
				End If
			Next
		End Get
	End Property

	Public ReadOnly Property Count() As Integer
		Get
			Return m_objList.Count
		End Get
	End Property

End Class
