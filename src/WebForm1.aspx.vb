Imports System.Data.Sql 
Imports System.Data.SqlClient


''' <summary>
''' Fills a dropdown with room names from the Rooms table on the first request, and when the
''' selection changes, loads that room's row into a typed dataset and rebinds the whole page.
''' Page_Init builds the connection, commands and adapter before Page_Load runs, so both handlers
''' rely on that order. Both paths share conRooms, whose connection string comes from the app
''' setting conRooms.ConnectionString.
''' </summary>
Public Class WebForm1
    Inherits System.Web.UI.Page
    Protected WithEvents ddlRooms As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdRooms As System.Data.SqlClient.SqlCommand
    Protected WithEvents conRooms As System.Data.SqlClient.SqlConnection
    Protected WithEvents daRooms As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlInsertCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlUpdateCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlDeleteCommand1 As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Holds the rows for the currently selected room; the change handler empties it before each
    ''' fill.
    ''' </summary>
    Protected WithEvents DsRooms1 As Chapter7_Rooms_V1.dsRooms
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBedType As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim configurationAppSettings As System.Configuration.AppSettingsReader = New System.Configuration.AppSettingsReader
        Me.cmdRooms = New System.Data.SqlClient.SqlCommand
        Me.conRooms = New System.Data.SqlClient.SqlConnection
        Me.daRooms = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlDeleteCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlInsertCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlUpdateCommand1 = New System.Data.SqlClient.SqlCommand
        Me.DsRooms1 = New Chapter7_Rooms_V1.dsRooms
        CType(Me.DsRooms1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'cmdRooms
        '
        Me.cmdRooms.CommandText = "SELECT Room FROM Rooms"
        Me.cmdRooms.Connection = Me.conRooms
        '
        'conRooms
        '
        Me.conRooms.ConnectionString = CType(configurationAppSettings.GetValue("conRooms.ConnectionString", GetType(System.String)), String)
        '
        'daRooms
        '
        Me.daRooms.DeleteCommand = Me.SqlDeleteCommand1
        Me.daRooms.InsertCommand = Me.SqlInsertCommand1
        Me.daRooms.SelectCommand = Me.SqlSelectCommand1
        Me.daRooms.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "Rooms", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("Room", "Room"), New System.Data.Common.DataColumnMapping("BedCode", "BedCode"), New System.Data.Common.DataColumnMapping("Jacuzzi", "Jacuzzi"), New System.Data.Common.DataColumnMapping("Private Access", "Private Access"), New System.Data.Common.DataColumnMapping("Fireplace", "Fireplace")})})
        Me.daRooms.UpdateCommand = Me.SqlUpdateCommand1
        '
        'SqlDeleteCommand1
        '
        Me.SqlDeleteCommand1.CommandText = "DELETE FROM Rooms WHERE (Room = @Original_Room) AND (BedCode = @Original_BedCode " & _
        "OR @Original_BedCode IS NULL AND BedCode IS NULL) AND (Fireplace = @Original_Fir" & _
        "eplace) AND (Jacuzzi = @Original_Jacuzzi) AND ([Private Access] = @Original_Priv" & _
        "ate_Access)"
        Me.SqlDeleteCommand1.Connection = Me.conRooms
        Me.SqlDeleteCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_Room", System.Data.SqlDbType.NVarChar, 10, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Room", System.Data.DataRowVersion.Original, Nothing))
        Me.SqlDeleteCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_BedCode", System.Data.SqlDbType.NVarChar, 50, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "BedCode", System.Data.DataRowVersion.Original, Nothing))
        Me.SqlDeleteCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_Fireplace", System.Data.SqlDbType.Bit, 1, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Fireplace", System.Data.DataRowVersion.Original, Nothing))
        Me.SqlDeleteCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_Jacuzzi", System.Data.SqlDbType.Bit, 1, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Jacuzzi", System.Data.DataRowVersion.Original, Nothing))
        Me.SqlDeleteCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_Private_Access", System.Data.SqlDbType.Bit, 1, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Private Access", System.Data.DataRowVersion.Original, Nothing))
        '
        'SqlInsertCommand1
        '
        Me.SqlInsertCommand1.CommandText = "INSERT INTO Rooms(Room, BedCode, Jacuzzi, [Private Access], Fireplace) VALUES (@R" & _
        "oom, @BedCode, @Jacuzzi, @Param1, @Fireplace); SELECT Room, BedCode, Jacuzzi, [Pr" & _
        "ivate Access], Fireplace FROM Rooms WHERE (Room = @Room)"
        Me.SqlInsertCommand1.Connection = Me.conRooms
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Room", System.Data.SqlDbType.NVarChar, 10, "Room"))
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@BedCode", System.Data.SqlDbType.NVarChar, 50, "BedCode"))
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Jacuzzi", System.Data.SqlDbType.Bit, 1, "Jacuzzi"))
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Param1", System.Data.SqlDbType.Bit, 1, "Private Access"))
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Fireplace", System.Data.SqlDbType.Bit, 1, "Fireplace"))
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "SELECT Room, BedCode, Jacuzzi, [Private Access], Fireplace FROM Rooms WHERE (Roo" & _
        "m = @Room)"
        Me.SqlSelectCommand1.Connection = Me.conRooms
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Room", System.Data.SqlDbType.NVarChar, 10, "Room"))
        '
        'SqlUpdateCommand1
        '
        Me.SqlUpdateCommand1.CommandText = "UPDATE Rooms SET Room = @Room, BedCode = @BedCode, Jacuzzi = @Jacuzzi, [Private A" & _
        "ccess] = @Param2, Fireplace = @Fireplace WHERE (Room = @Original_Room) AND (BedC" & _
        "ode = @Original_BedCode OR @Original_BedCode IS NULL AND BedCode IS NULL) AND (F" & _
        "ireplace = @Original_Fireplace) AND (Jacuzzi = @Original_Jacuzzi) AND ([Private " & _
        "Access] = @Original_Private_Access); SELECT Room, BedCode, Jacuzzi, [Private Acc" & _
        "ess], Fireplace FROM Rooms WHERE (Room = @Room)"
        Me.SqlUpdateCommand1.Connection = Me.conRooms
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Room", System.Data.SqlDbType.NVarChar, 10, "Room"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@BedCode", System.Data.SqlDbType.NVarChar, 50, "BedCode"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Jacuzzi", System.Data.SqlDbType.Bit, 1, "Jacuzzi"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Param2", System.Data.SqlDbType.Bit, 1, "Private Access"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Fireplace", System.Data.SqlDbType.Bit, 1, "Fireplace"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_Room", System.Data.SqlDbType.NVarChar, 10, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Room", System.Data.DataRowVersion.Original, Nothing))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_BedCode", System.Data.SqlDbType.NVarChar, 50, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "BedCode", System.Data.DataRowVersion.Original, Nothing))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_Fireplace", System.Data.SqlDbType.Bit, 1, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Fireplace", System.Data.DataRowVersion.Original, Nothing))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_Jacuzzi", System.Data.SqlDbType.Bit, 1, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Jacuzzi", System.Data.DataRowVersion.Original, Nothing))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_Private_Access", System.Data.SqlDbType.Bit, 1, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Private Access", System.Data.DataRowVersion.Original, Nothing))
        '
        'DsRooms1
        '
        Me.DsRooms1.DataSetName = "dsRooms"
        Me.DsRooms1.Locale = New System.Globalization.CultureInfo("en-US")
        CType(Me.DsRooms1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Init fires before Load, so the commands exist by the time Page_Load or the change handler
    ''' uses them.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' on page load connect to the database and put the list of Rooms into the dropdown list
        If Not IsPostBack Then
            ' The connection must be open before ExecuteReader, and the reader must stay open
            ' until DataBind has read every row; close it only after binding.
            conRooms.Open() ' open the database connection
            Try
                Dim rdrRooms As SqlDataReader
                rdrRooms = cmdRooms.ExecuteReader
                ddlRooms.DataSource = rdrRooms
                ' Must match the column name returned by cmdRooms; with no DataValueField set,
                ' each item's value is its text.
                ddlRooms.DataTextField = "Room"
                ddlRooms.DataBind() ' make sure that we bind the data to the dropdown list
                rdrRooms.Close()
            Finally
                conRooms.Close() ' and then close the connection so it doesn't hang out
            End Try
        End If
    End Sub

    Private Sub ddlRooms_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlRooms.SelectedIndexChanged
        ' first we need to clear the dataset so that the room rows
        ' don't keep piling on
        DsRooms1.Clear()
        ' set the @Room value to the room selected in the dropdown list
        daRooms.SelectCommand.Parameters("@Room").Value = ddlRooms.SelectedItem.Text
        ' fill the dataset and bind the page
        daRooms.Fill(DsRooms1)
        ' This binds the whole page, so the markup expressions see only the rows for the selected
        ' room.
        Me.DataBind()
    End Sub
End Class
