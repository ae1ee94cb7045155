' The data set of WebForm1: table Rooms, with the columns that daRooms maps.
Public Class dsRooms
    Inherits System.Data.DataSet

    Public Sub New()
        With Me.Tables.Add("Rooms").Columns
            .Add("Room", GetType(System.String))
            .Add("BedCode", GetType(System.String))
            .Add("Jacuzzi", GetType(System.Boolean))
            .Add("Private Access", GetType(System.Boolean))
            .Add("Fireplace", GetType(System.Boolean))
        End With
    End Sub
End Class
