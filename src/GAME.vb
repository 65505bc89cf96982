' Game display-name constants that ServerConfig matches to choose which server entries to build.
Option Strict On
Option Explicit On

Public MustInherit Class GAME

    Public Const TF2 As String = "Team Fortress 2"
    Public Const L4D As String = "Left 4 Dead"
    Public Const L4D2 As String = "Left 4 Dead 2"
    Public Const KF As String = "Killing Floor"

End Class
