' Keeps an Access (Jet) database file holding spot points, rectangular measures, per-Nr area
' values and named number and text settings, all reached through one private OleDbConnection.
' CreateAccessDatabase must run first: it creates or opens the file, opens the connection and
' calls CreateTables so that the five tables exist. Every other method runs its SQL on that open
' connection and leaves it open. Most lookups run a count(*) query and then a second query on the
' same command object, and the insert-or-update methods choose between Insert and Update from that
' count. MeasureList is a shared list that GetMList refills for one Nr.
Imports System.Data.OleDb

Module Database
    ''' <summary>
    ''' The one connection used by every query in the module; only CreateAccessDatabase assigns its
    ''' ConnectionString and only CloseAccessDatabase closes it.
    ''' </summary>
    Private cn As New OleDbConnection
    ''' <summary>
    ''' Path of the file the connection was last opened on; it is set to an empty string when
    ''' creating a new file fails with a COMException.
    ''' </summary>
    Public ToolsDatabase As String

    'SPOTS------
    'id, Nr, sClass, x, y

    'MEASURE----
    'id, nr, sType, sColor, sLineWidth, sTextSize, X1, Y1, X2, Y2, sValue

    'AREA------
    'id, Nr, sValue

    'SETTINGS--
    'id, sName, sValue (also colors)

    Public MeasureList As IList(Of MeasureType)

    ''' <summary>
    ''' One Measure row held in memory, filled by GetMList; Nr is not kept because GetMList reads a
    ''' single Nr at a time. Being a Structure, each MeasureList.Add stores a copy, which lets
    ''' GetMList reuse one variable for every row.
    ''' </summary>
    Public Structure MeasureType
        Public id As Integer
        Public sType As String
        Public sColor As Long
        Public sLineWidth As Long
        Public sTextSize As Long
        Public X1 As Integer
        Public Y1 As Integer
        Public X2 As Integer
        Public Y2 As Integer
        Public sValue As String
    End Structure

    ''' <summary>
    ''' Returns True once the connection is open and the tables are ensured. A missing file is first
    ''' created through ADOX; an existing file is just reopened, and CreateTables leaves its present
    ''' tables and data untouched.
    ''' </summary>
    Public Function CreateAccessDatabase(ByVal sDatabase As String) As Boolean
        If IO.File.Exists(sDatabase) = False Then
            Dim oC As ADOX.Catalog = New ADOX.Catalog()
            Try
                ' The connection is closed before its ConnectionString is changed, because
                ' OleDbConnection does not allow that property to change while open.
                CloseAccessDatabase()
                oC.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDatabase)
                ' The catalog's own connection is closed, so that after this only cn holds the new
                ' file open.
                oC.ActiveConnection.Close()
                CreateAccessDatabase = True
                ToolsDatabase = sDatabase
                cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ToolsDatabase
                cn.Open()
                CreateTables(sDatabase)

            Catch ex As System.Runtime.InteropServices.COMException
                ' Only a COMException is caught here; in that case the result is False and the
                ' connection stays closed.
                CreateAccessDatabase = False
                ToolsDatabase = ""
            Finally
                oC = Nothing
            End Try
        Else
            ' Unlike the branch above, this path has no Try, so a failure in Open or CreateTables
            ' reaches the caller.
            CloseAccessDatabase()
            ToolsDatabase = sDatabase
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ToolsDatabase
            cn.Open()
            CreateTables(sDatabase)
            CreateAccessDatabase = True
        End If
    End Function

    ''' <summary>
    ''' Creates each of the five tables only when the schema query finds no table of that name, so
    ''' it can be called on every open.
    ''' </summary>
    Public Sub CreateTables(sDatabase As String)
        Dim oleDBCmd As New OleDbCommand("", cn)
        ' A COMException raised partway through is swallowed; tables made before it remain and the
        ' method returns normally.
        Try
            ' The restriction array is catalog, schema, table name and table type; zero rows means
            ' the table is absent.
            If cn.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, "imSpots", "TABLE"}).Rows.Count = 0 Then
                oleDBCmd.CommandText = "Create Table imSpots(Id COUNTER PRIMARY KEY, Nr number, sClass number, x number, y number)"
                oleDBCmd.ExecuteNonQuery()
            End If
            If cn.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, "imArea", "TABLE"}).Rows.Count = 0 Then
                oleDBCmd.CommandText = "Create Table imArea(Id COUNTER PRIMARY KEY, Nr number, sValue number)"
                oleDBCmd.ExecuteNonQuery()
            End If
            If cn.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, "SettingsNumber", "TABLE"}).Rows.Count = 0 Then
                oleDBCmd.CommandText = "Create Table SettingsNumber(Id COUNTER PRIMARY KEY, sName text, sValue number)"
                oleDBCmd.ExecuteNonQuery()
            End If
            If cn.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, "SettingsText", "TABLE"}).Rows.Count = 0 Then
                oleDBCmd.CommandText = "Create Table SettingsText(Id COUNTER PRIMARY KEY, sName text, sValue text)"
                oleDBCmd.ExecuteNonQuery()
            End If

            If cn.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, "Measure", "TABLE"}).Rows.Count = 0 Then
                ' Columns mirror MeasureType plus Nr; X1/Y1 hold the smaller corner once InsertM
                ' has ordered them.
                oleDBCmd.CommandText = "Create Table Measure(Id COUNTER PRIMARY KEY, Nr number, sType text, sColor number, sLineWidth number, sTextSize number, X1 number, Y1 number, X2 number, Y2 number, sValue text)"
                oleDBCmd.ExecuteNonQuery()
            End If


        Catch ex As System.Runtime.InteropServices.COMException
        Finally
            oleDBCmd = Nothing
        End Try
    End Sub


    Public Sub CloseAccessDatabase()
        ' Closing only when Open means the call does nothing before any database has been opened.
        If cn.State = ConnectionState.Open Then
            cn.Close()
        End If
    End Sub
    '' AREA -----
    'Update (Insert/Modify) area
    Public Sub UpdateArea(ByVal nR As Integer, ByVal sValue As Integer)
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        Dim iV As Integer
        ' Insert-or-update keyed by Nr: a count of 0 inserts one row, otherwise the Update
        ' rewrites sValue on every row with that Nr.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From imArea where Nr=" & nR, cn)
        oDR = oleDBCmd.ExecuteReader()
        oDR.Read()
        iV = oDR.GetInt32(0)
        oDR.Close()

        If iV = 0 Then
            oleDBCmd.CommandText = "Insert Into imArea (Nr, sValue) Values(" & nR & "," & sValue & ")"
        Else
            oleDBCmd.CommandText = "Update imArea SET sValue=" & sValue & " Where Nr=" & nR
        End If
        oleDBCmd.ExecuteNonQuery()
        oleDBCmd = Nothing
    End Sub

    'Count area measures
    Public Function CountArea(ByVal nR As Integer) As Integer
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        ' Counts imArea rows for one Nr; while rows are written only through UpdateArea, this is 0
        ' or 1.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From imArea where Nr=" & nR, cn)
        oDR = oleDBCmd.ExecuteReader()
        oDR.Read()
        CountArea = oDR.GetInt32(0)
        oDR.Close()
    End Function

    'Remove area measure for frame	
    Public Sub RemoveAreaFrame(ByVal nr As Integer)
        Dim oleDBCmd As OleDbCommand
        oleDBCmd = New OleDbCommand("Delete From imArea where Nr=" & nr, cn)
        oleDBCmd.ExecuteNonQuery()
    End Sub

    'Remove all area measures
    Public Sub RemoveAreaAll()
        Dim oleDBCmd As OleDbCommand
        oleDBCmd = New OleDbCommand("Delete From imArea", cn)
        oleDBCmd.ExecuteNonQuery()
    End Sub


    Public Function GetAreaArray(ByVal maxNr) As Integer(,)
        Dim oleDBCmd As OleDbCommand

        Dim oDR As OleDbDataReader
        Dim maxSum As Integer
        ' VB bounds are inclusive, so the array is (maxNr+1) by 3. Column 0 receives the raw value
        ' and column 1 a percentage, and every stored Nr must lie in 0..maxNr.
        Dim arrTmp(maxNr, 2) As Integer


        ' Sorting descending makes the first row read the largest sValue, used as the 100%
        ' reference.
        oleDBCmd = New OleDbCommand("SELECT sValue FROM imArea order by sValue desc", cn)
        oDR = oleDBCmd.ExecuteReader()
        oDR.Read()
        maxSum = oDR("sValue")
        oDR.Close()

        ' When the largest value is zero or less, no row is read and the array is returned all
        ' zeros.
        If maxSum > 0 Then
            oleDBCmd.CommandText = "SELECT Nr, sValue FROM imArea"
            oDR = oleDBCmd.ExecuteReader()

            While oDR.Read()
                arrTmp(oDR("nr"), 0) = oDR("sValue")
                ' The Double result is rounded into the Integer cell: with maxSum 200, a value of
                ' 50 gives 50/200*100 = 25, and 1 of 3 gives 33.33, stored as 33.
                arrTmp(oDR("nr"), 1) = oDR("sValue") / maxSum * 100
            End While
        End If
        oDR.Close()
        oDR = Nothing
        oleDBCmd = Nothing

        Return arrTmp
    End Function

    ' MEASURES -----------

    'Insert measure
    Public Function InsertM(ByVal nr As Integer, ByVal sType As String, ByVal X1 As Integer,
        ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, Optional ByVal sColor As Integer = 16777215,
        Optional ByVal sLineWidth As Integer = 1, Optional ByVal sTextSize As Integer = 12,
        Optional ByVal sValue As String = "N/A") As Integer

        ' SwapWith is applied when X1 exceeds X2, or Y1 exceeds Y2, before the Insert; FindM's
        ' x1<X<x2 test relies on X1 and Y1 being the smaller bounds.
        If X1 > X2 Then SwapWith(X1, X2)
        If Y1 > Y2 Then SwapWith(Y1, Y2)

        ' The two ? placeholders are positional under OleDb, so sType must be added before sValue;
        ' a Nothing string for either is stored as an empty string.
        Dim oleDBCmd As New OleDbCommand("Insert Into Measure (Nr,sType,sColor,sLineWidth,sTextSize,X1,Y1,X2,Y2,sValue) Values(" & nr & ",?," & sColor & "," & sLineWidth & "," & sTextSize & "," & X1 & "," & Y1 & "," & X2 & "," & Y2 & ",?)", cn)
        oleDBCmd.Parameters.AddWithValue("@sType", If(sType, ""))
        oleDBCmd.Parameters.AddWithValue("@sValue", If(sValue, ""))
        oleDBCmd.ExecuteNonQuery()
        ' The parameters are cleared because the id query below reuses the same command but has no
        ' placeholders.
        oleDBCmd.Parameters.Clear()
        'Find the id to return
        oleDBCmd.CommandText = "Select id from Measure where Nr=" & nr & " And X1=" & X1 & " And Y1=" & Y1 & " And X2=" & X2 & " And Y2=" & Y2
        Dim oDR As OleDbDataReader = oleDBCmd.ExecuteReader
        If oDR.Read Then
            InsertM = oDR("id")
        Else
            InsertM = -1
        End If
        oDR.Close()
    End Function

    'Get ml list
    Public Sub GetMList(nr As Integer)
        ' MeasureList is declared without New, so it must have been assigned before this is
        ' called. It is emptied and then holds only the rows for this Nr.
        MeasureList.Clear()
        Dim mt As MeasureType
        Dim oleDBCmd As New OleDbCommand("SELECT id, sType, X1, Y1, X2, Y2, sColor, sLineWidth, sTextSize, sValue FROM Measure WHERE Nr=" & nr, cn)
        Dim oDR As OleDbDataReader = oleDBCmd.ExecuteReader()
        While oDR.Read()
            mt.id = oDR("id")
            mt.sType = oDR("sType")
            mt.X1 = oDR("X1")
            mt.Y1 = oDR("Y1")
            mt.X2 = oDR("X2")
            mt.Y2 = oDR("Y2")
            mt.sValue = oDR("sValue")
            mt.sColor = oDR("sColor")
            mt.sLineWidth = oDR("sLineWidth")
            mt.sTextSize = oDR("sTextSize")
            MeasureList.Add(mt)
        End While
        oDR.Close()
        oDR = Nothing
    End Sub

    ''' <summary>
    ''' Returns the id of a measure whose rectangle strictly contains (X, Y), or -1. Edges are
    ''' excluded: for X1=10, X2=20, X=10 misses and X=15 hits. When several rectangles contain the
    ''' point, the first row read wins.
    ''' </summary>
    Public Function FindM(ByVal nr As Integer, ByVal X As Integer, ByVal Y As Integer) As Integer
        Dim oleDBCmd As New OleDbCommand("Select count(*) As Tel From Measure where Nr=" & nr &
            " And x1<" & X & " And x2>" & X & " And y1<" & Y & " And y2>" & Y, cn)
        Dim oDR As OleDbDataReader = oleDBCmd.ExecuteReader()
        oDR.Read()
        Dim nAantal As Integer = oDR.GetInt32(0)
        oDR.Close()
        If nAantal > 0 Then
            oleDBCmd.CommandText = "Select id From Measure where Nr=" & nr &
                " And x1<" & X & " And x2>" & X & " And y1<" & Y & " And y2>" & Y
            oDR = oleDBCmd.ExecuteReader()
            oDR.Read()
            FindM = oDR("id")
            oDR.Close()
        Else
            FindM = -1
        End If
        oleDBCmd = Nothing
    End Function

    'Remove measure
    Public Sub RemoveM(ByVal id As Integer)
        Dim oleDBCmd = New OleDbCommand("Delete From Measure where id=" & id, cn)
        oleDBCmd.ExecuteNonQuery()
    End Sub

    'Remove measures frame
    Public Sub RemoveMFrame(ByVal nr As Integer)
        Dim oleDBCmd = New OleDbCommand("Delete From Measure where Nr=" & nr, cn)
        oleDBCmd.ExecuteNonQuery()
    End Sub

    Public Sub RemoveMFrameClass(ByVal nr As Integer, ByVal sType As Integer)
        ' sType is stored as text, so the integer is passed as its string form: 3 matches rows
        ' whose sType is "3".
        Dim oleDBCmd = New OleDbCommand("Delete From Measure where Nr=" & nr & " And sType=?", cn)
        oleDBCmd.Parameters.AddWithValue("@sType", CStr(sType))
        oleDBCmd.ExecuteNonQuery()
    End Sub

    'Remove all measures
    Public Sub RemoveMAll()
        Dim oleDBCmd = New OleDbCommand("Delete From Measure", cn)
        oleDBCmd.ExecuteNonQuery()
    End Sub

    'SPOTS ----------
    'Insert point
    Public Sub InsertSpot(ByVal nr As Integer, ByVal sClass As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim oleDBCmd = New OleDbCommand("Insert Into imSpots (Nr, sClass, x, y) Values(" & nr & "," & sClass & "," & X & "," & Y & ")", cn)
        oleDBCmd.ExecuteNonQuery()
    End Sub
    'Find point id at coord
    Public Function FindSpotXY(ByVal nr As Integer, ByVal sClass As Integer, ByVal X As Integer, ByVal Y As Integer) As Integer
        'For remove
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        Dim nAantal As Integer
        ' The search half-width is the setting divided by CurZoom and converted to Integer: a
        ' radius of 10 with CurZoom 2 gives 5.
        Dim nRad As Integer = My.Settings.CountCircleRadius / CurZoom
        ' The match area is a square with exclusive edges: for X=100 and nRad=5, only x from 96 to
        ' 104 qualifies, and likewise for y.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From imSpots where Nr=" & nr & " And sClass=" & sClass & " And x>" & X - nRad & " And x<" & X + nRad & " And y>" & Y - nRad & " And y<" & Y + nRad, cn)

        oDR = oleDBCmd.ExecuteReader()
        oDR.Read()
        nAantal = oDR.GetInt32(0)
        oDR.Close()
        ' With several spots in the square, the first row read is returned; -1 means none.
        If nAantal > 0 Then
            oleDBCmd.CommandText = "Select id From imSpots where Nr=" & nr & " And sClass=" & sClass & " And x>" & X - nRad & " And x<" & X + nRad & " And y>" & Y - nRad & " And y<" & Y + nRad
            oDR = oleDBCmd.ExecuteReader()
            oDR.Read()
            FindSpotXY = oDR("id")
            oDR.Close()
        Else
            FindSpotXY = -1
        End If
        oleDBCmd = Nothing
    End Function

    'Remove point
    Public Sub RemoveSpot(ByVal id As Integer)
        Dim oleDBCmd = New OleDbCommand("Delete From imSpots where id=" & id, cn)
        oleDBCmd.ExecuteNonQuery()
    End Sub

    'Remove points frame
    Public Sub RemoveSpotsFrame(ByVal nr As Integer)
        Dim oleDBCmd = New OleDbCommand("Delete From imSpots where Nr=" & nr, cn)
        oleDBCmd.ExecuteNonQuery()
    End Sub

    'Remove points frame class
    Public Sub RemoveSpotsFrameClass(ByVal nr As Integer, ByVal sClass As Integer)
        Dim oleDBCmd = New OleDbCommand("Delete From imSpots where Nr=" & nr & " And sClass=" & sClass, cn)
        oleDBCmd.ExecuteNonQuery()
    End Sub

    'Remove all points
    Public Sub RemoveSpotsAll()
        Dim oleDBCmd = New OleDbCommand("Delete From imSpots", cn)
        oleDBCmd.ExecuteNonQuery()
    End Sub


    'Count spots
    Public Function GetSpotsXY(ByVal nr As Integer, ByVal sClass As Integer, ByRef xyList() As Point) As Integer
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        Dim nAantal As Integer
        Dim i As Integer
        ' Returns the number of spots for this Nr and class. xyList is resized to exactly that
        ' count only when it is above zero; at zero the caller's array is left as it was.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From imSpots where Nr=" & nr & " And sClass=" & sClass, cn)
        oDR = oleDBCmd.ExecuteReader()

        oDR.Read()
        nAantal = oDR.GetInt32(0)
        oDR.Close()
        If nAantal > 0 Then
            ReDim xyList(nAantal - 1)
            oleDBCmd.CommandText = "Select x, y From imSpots where Nr=" & nr & " And sClass=" & sClass
            oDR = oleDBCmd.ExecuteReader()

            ' The loop reads exactly the counted number of rows, so the array is filled in the
            ' order the reader yields them.
            For i = 0 To nAantal - 1
                oDR.Read()
                xyList(i).X = oDR("x")
                xyList(i).Y = oDR("y")
            Next
            oDR.Close()
            GetSpotsXY = nAantal
        Else
            GetSpotsXY = 0
        End If
        oDR = Nothing
        oleDBCmd = Nothing
    End Function

    Public Function CountSpots(ByVal nr As Integer, ByVal sClass As Integer) As Integer
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        Dim nCount As Integer
        ' Count of spots for a single Nr and class.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From imSpots where Nr=" & nr & " And sClass=" & sClass, cn)
        oDR = oleDBCmd.ExecuteReader()

        oDR.Read()
        nCount = oDR.GetInt32(0)
        oDR.Close()
        If nCount > 0 Then
            CountSpots = nCount
        Else
            CountSpots = 0
        End If
    End Function

    'New fast method - gets a complete array at once
    Public Function CountSpotsArray(ByVal maxClass, ByVal maxNr) As Integer(,)
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        ' Inclusive bounds give (maxClass+1) by (maxNr+1) cells; each stored sClass and Nr must
        ' fall within them. Combinations with no spots stay 0.
        Dim arrTmp(maxClass, maxNr) As Integer

        ' One row per Nr/class pair, so each cell holds the count for that single Nr, not a
        ' running total.
        oleDBCmd = New OleDbCommand("Select sClass, nr, Count(Nr) As [Counts] FROM imSpots GROUP BY nr, sClass", cn)
        oDR = oleDBCmd.ExecuteReader()
        While oDR.Read()
            arrTmp(oDR("sClass"), oDR("nr")) = oDR("Counts")
        End While
        oDR.Close()
        oDR = Nothing

        Return arrTmp
    End Function

    'Newest method (second iteration - much faster but includes aggregate function)
    Public Function CountSpotsArrayAcc(ByVal maxClass, ByVal maxNr) As Integer(,)
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        Dim arrTmp(maxClass, maxNr) As Integer

        ' For each Nr/class group, Counts counts the imSpots rows of the same class with Nr up to
        ' and including the group's Nr, giving a running total. Example: class 1 with 2 spots at
        ' Nr 0 and 3 at Nr 2 gives cell (1,0)=2 and (1,2)=5. Cell (1,1) stays 0 because no group
        ' exists there.
        oleDBCmd = New OleDbCommand("Select nr, sClass, dcount(""[Nr]"" ,""ImSpots"", ""[Nr]<="" & [Nr] & "" And sClass = "" & sClass) As Counts FROM imSpots GROUP BY nr, sClass", cn)
        oDR = oleDBCmd.ExecuteReader()
        While oDR.Read()
            arrTmp(oDR("sClass"), oDR("nr")) = oDR("Counts")
        End While
        oDR.Close()
        oDR = Nothing

        Return arrTmp
    End Function


    'Count spots
    Public Function GetAccSpotsXY(ByVal nr As Integer, ByVal sClass As Integer, ByRef xyList() As Point) As Integer
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        Dim nAantal As Integer
        Dim i As Integer
        ' Every frame up to and including nr: the running total, as in CountAccSpots.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From imSpots where Nr<=" & nr & " And sClass=" & sClass, cn)
        oDR = oleDBCmd.ExecuteReader()

        oDR.Read()
        nAantal = oDR.GetInt32(0)
        oDR.Close()
        ' Same two-step fill as GetSpotsXY, so at zero the caller's xyList keeps its previous
        ' contents.
        If nAantal > 0 Then
            ReDim xyList(nAantal - 1)
            oleDBCmd.CommandText = "Select x, y From imSpots where Nr<=" & nr & " And sClass=" & sClass
            oDR = oleDBCmd.ExecuteReader()

            For i = 0 To nAantal - 1
                oDR.Read()
                xyList(i).X = oDR("x")
                xyList(i).Y = oDR("y")
            Next
            oDR.Close()
            GetAccSpotsXY = nAantal
        Else
            GetAccSpotsXY = 0
        End If
        oDR = Nothing
        oleDBCmd = Nothing
    End Function

    Public Function CountAccSpots(ByVal nr As Integer, ByVal sClass As Integer) As Integer
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        Dim nCount As Integer
        ' Running total of a class over every Nr up to and including nr; it matches the Counts
        ' cell of CountSpotsArrayAcc wherever that cell is set.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From imSpots where Nr<=" & nr & " And sClass=" & sClass, cn)
        oDR = oleDBCmd.ExecuteReader()

        oDR.Read()
        nCount = oDR.GetInt32(0)
        oDR.Close()
        If nCount > 0 Then
            CountAccSpots = nCount
        Else
            CountAccSpots = 0
        End If
    End Function

    Public Function CountAllSpots(ByVal nr As Integer) As Integer
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        Dim nCount As Integer
        ' Count for one Nr across every class.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From imSpots where Nr=" & nr, cn)
        oDR = oleDBCmd.ExecuteReader()

        oDR.Read()
        nCount = oDR.GetInt32(0)
        oDR.Close()
        If nCount > 0 Then
            CountAllSpots = nCount
        Else
            CountAllSpots = 0
        End If
    End Function

    ''SETTINGS ---------------

    'Set a setting
    Public Sub SetSettingNumber(ByVal sSetting As String, ByVal sNewValue As Double)
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        ' Insert-or-update of a numeric setting, keyed by name; a Nothing name is treated as an
        ' empty string.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From SettingsNumber where sName=?", cn)
        oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
        oDR = oleDBCmd.ExecuteReader()
        oDR.Read()
        Dim nAantal As Integer = oDR.GetInt32(0)
        oDR.Close()
        ' The count query's parameter must go, or it would stay ahead of the new ones and shift
        ' the positional placeholders.
        oleDBCmd.Parameters.Clear()
        If nAantal = 0 Then
            oleDBCmd.CommandText = "Insert Into SettingsNumber (sName, sValue) Values(?, ?)"
            oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
            oleDBCmd.Parameters.AddWithValue("@sValue", sNewValue)
        Else
            ' The Update text has sValue before sName, so the parameters are added in that order;
            ' the Insert above takes them in the reverse order for the same reason.
            oleDBCmd.CommandText = "Update SettingsNumber Set sValue = ? Where sName=?"
            oleDBCmd.Parameters.AddWithValue("@sValue", sNewValue)
            oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
        End If
        oleDBCmd.ExecuteNonQuery()
        oleDBCmd = Nothing
    End Sub
    
    Public Sub SetSettingText(ByVal sSetting As String, ByVal sNewValue As String)
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        ' Text counterpart of SetSettingNumber; a Nothing value is stored as an empty string.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From SettingsText where sName=?", cn)
        oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
        oDR = oleDBCmd.ExecuteReader()
        oDR.Read()
        Dim nAantal As Integer = oDR.GetInt32(0)
        oDR.Close()
        oleDBCmd.Parameters.Clear()
        If nAantal = 0 Then
            oleDBCmd.CommandText = "Insert Into SettingsText (sName, sValue) Values(?, ?)"
            oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
            oleDBCmd.Parameters.AddWithValue("@sValue", If(sNewValue, ""))
        Else
            oleDBCmd.CommandText = "Update SettingsText Set sValue = ? Where sName=?"
            oleDBCmd.Parameters.AddWithValue("@sValue", If(sNewValue, ""))
            oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
        End If
        oleDBCmd.ExecuteNonQuery()
        oleDBCmd = Nothing
    End Sub

    ' Get a setting
    Public Function GetSettingNumber(ByVal sSetting As String, ByVal sDefaultValue As Double) As Double
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        ' Reading a missing setting also writes it: the default is inserted and returned, so later
        ' reads find the stored row whatever default they pass.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From SettingsNumber where sName=?", cn)
        oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
        oDR = oleDBCmd.ExecuteReader()
        oDR.Read()
        Dim nAantal As Integer = oDR.GetInt32(0)
        oDR.Close()
        oleDBCmd.Parameters.Clear()
        If nAantal = 0 Then
            oleDBCmd.CommandText = "Insert Into SettingsNumber (sName, sValue) Values(?, ?)"
            oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
            oleDBCmd.Parameters.AddWithValue("@sValue", sDefaultValue)
            oleDBCmd.ExecuteNonQuery()
            GetSettingNumber = sDefaultValue
        Else
            oleDBCmd.CommandText = "Select sValue from SettingsNumber Where sName=?"
            oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
            oDR = oleDBCmd.ExecuteReader()
            oDR.Read()
            ' The column value is converted to Double on return.
            GetSettingNumber = oDR("sValue")
            oDR.Close()
        End If
        oleDBCmd = Nothing
    End Function

    'Get a setting
    Public Function GetSettingText(ByVal sSetting As String, ByVal sDefaultValue As String) As String
        Dim oleDBCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        ' Same read-or-store-default flow as GetSettingNumber, but for SettingsText.
        oleDBCmd = New OleDbCommand("Select count(*) As Tel From SettingsText where sName=?", cn)
        oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
        oDR = oleDBCmd.ExecuteReader()
        oDR.Read()
        Dim nAantal As Integer = oDR.GetInt32(0)
        oDR.Close()
        oleDBCmd.Parameters.Clear()
        If nAantal = 0 Then
            oleDBCmd.CommandText = "Insert Into SettingsText (sName, sValue) Values(?, ?)"
            oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
            oleDBCmd.Parameters.AddWithValue("@sValue", If(sDefaultValue, ""))
            oleDBCmd.ExecuteNonQuery()
            ' A Nothing default is stored as an empty string but returned as Nothing on this first
            ' call; later calls return the stored empty string.
            GetSettingText = sDefaultValue
        Else
            oleDBCmd.CommandText = "Select sValue from SettingsText Where sName=?"
            oleDBCmd.Parameters.AddWithValue("@sName", If(sSetting, ""))
            oDR = oleDBCmd.ExecuteReader()
            oDR.Read()
            GetSettingText = oDR("sValue")
            oDR.Close()
        End If
        oleDBCmd = Nothing
    End Function
End Module
