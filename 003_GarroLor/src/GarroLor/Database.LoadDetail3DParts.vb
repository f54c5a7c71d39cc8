' Reads four kinds of detail geometry from SQLite tables into arrays of FileFormat structures,
' each selected by BzType and RecID. Every loader follows the same steps: it counts the matching
' rows with GetRecordNumber, sizes the array from that count, and fills fields by column name
' through a reader on the shared _command. It then closes the reader and loads child data for each
' row, keyed by that row's ID column. LoadKisoKuiSubRecords passes its rows to LoadKisoKuiBlocks,
' which loads points per block. Each loader returns an integer status and leaves slot 0 of its
' array unused.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database
#Region "geometry"
    ''' <summary>
    ''' Fills 図形情報(1..n) with the rows of Detail3DShukin for one BzType/RecID, then loads each row's
    ''' main points, TeiSolid1/TeiSolid2 solids and Plate1/Plate2 plates. It returns 0 when no rows
    ''' match, a SQLite error code, 10000, or the result of the last child load that ran.
    ''' </summary>
    Private Function LoadShukinRecords(ByVal BzType As Integer, ByVal recID As Integer, ByRef 図形情報() As FileFormat.Detail3DShukinxStructure) As Integer
        Dim sqlstr As String
        Dim wstr As String
        Dim ReadError As Integer = 0
        ' Resetting to a single empty slot means a caller still gets an array, of length 1, when
        ' the count is zero.
        ReDim 図形情報(0)
        ' The filter is built by concatenating the two Integer arguments, so only numeric text
        ' reaches the SQL; the same clause is used for both the count and the select.
        wstr = " WHERE BzType=" & BzType & " And RecID=" & recID
        Dim intNumberOfData As Integer = GetRecordNumber("Detail3DShukin", wstr)
        sqlstr = "Select * FROM Detail3DShukin" & wstr
        ' No matching rows is not an error here: the result is 0 and the array stays at the
        ' one-element size set above.
        If intNumberOfData < 1 Then
            Return 0
        End If

        ' ReDim to n gives indices 0..n, and the rows go in 1..n. For example, a count of 3 gives
        ' four slots, with rows in 1, 2 and 3.
        ReDim 図形情報(intNumberOfData)
        ' IDData keeps each row's ShukinID at the same index as its structure, because the child
        ' tables are keyed by that ID and not by the array position.
        Dim IDData(intNumberOfData) As Integer
        Dim r As SQLiteDataReader = Nothing
        ' Every used slot gets a fresh structure before reading, so a column that is NULL (skipped
        ' below) keeps the structure's default value.
        For i As Integer = 1 To intNumberOfData
            図形情報(i) = New FileFormat.Detail3DShukinxStructure
        Next
        Try
            _command.CommandText = sqlstr
            r = _command.ExecuteReader()
            ' The row counter is reused as a 1-based write cursor; after the loop it equals rows
            ' read + 1.
            intNumberOfData = 1
            While True
                r.Read()
                If r.HasRows = False Then Exit While
                ' Fields are matched by column name, not by position, so column order in the table
                ' does not matter and unknown columns are ignored.
                For j As Integer = 0 To r.FieldCount - 1
                    If r.IsDBNull(j) = False Then
                        Dim strName As String = r.GetName(j)
                        Select Case strName
                            Case "ShukinID"
                                IDData(intNumberOfData) = r.Item("ShukinID")
                            Case "TekMark" : 図形情報(intNumberOfData).TekMark = r.Item("TekMark")
                            Case "Kei" : 図形情報(intNumberOfData).Kei = r.Item("Kei")
                            Case "Mate" : 図形情報(intNumberOfData).Mate = r.Item("Mate")
                            Case "MainPointNot" : 図形情報(intNumberOfData).MainPointNot = r.Item("MainPointNot")
                            Case "MainPointNum" : 図形情報(intNumberOfData).MainPointNum = r.Item("MainPointNum")
                            ' Val converts the column through its text form; it gives 0 when no
                            ' leading numeric text is found rather than throwing.
                            Case "MainPointFlag" : 図形情報(intNumberOfData).MainPointFlag = Val(r.Item("MainPointFlag"))
                            Case "MainVecX" : 図形情報(intNumberOfData).MainVecX = Val(r.Item("MainVecX"))
                            Case "MainVecY" : 図形情報(intNumberOfData).MainVecY = Val(r.Item("MainVecY"))
                            Case "MainVecZ" : 図形情報(intNumberOfData).MainVecZ = Val(r.Item("MainVecZ"))
                            Case "MainOrgDataBui" : 図形情報(intNumberOfData).MainOrgDataBui = r.Item("MainOrgDataBui")
                            Case "MainOrgDataRot" : 図形情報(intNumberOfData).MainOrgDataRot = Val(r.Item("MainOrgDataRot"))
                            Case "TeiIndex" : 図形情報(intNumberOfData).TeiIndex = r.Item("TeiIndex")
                            Case "TeiDanmenFlag" : 図形情報(intNumberOfData).TeiDanmenFlag = r.Item("TeiDanmenFlag")
                            Case "TeiBlock1N" : 図形情報(intNumberOfData).TeiBlock1N = r.Item("TeiBlock1N")
                            Case "TeiBlock2N" : 図形情報(intNumberOfData).TeiBlock2N = r.Item("TeiBlock2N")
                            Case "PlateFlg1" : 図形情報(intNumberOfData).PlateFlg1 = r.Item("PlateFlg1")
                            Case "PlateFlg2" : 図形情報(intNumberOfData).PlateFlg2 = r.Item("PlateFlg2")
                            Case "BzType" : 図形情報(intNumberOfData).BzType = r.Item("BzType")
                        End Select
                    End If
                Next
                intNumberOfData += 1
            End While
            ' A cursor still at 1 means no row was stored, even though GetRecordNumber reported
            ' some, and that is reported as 10000.
            If intNumberOfData < 2 Then
                ReadError = 10000
            End If
            ' The reader must be closed before the child loads, since each child loader sets
            ' _command.CommandText and runs its own reader on the same shared command.
            r.Close()
            ' ReadError is overwritten by each child call, so only the last load that runs for the
            ' last row decides the returned value.
            For i As Integer = 1 To intNumberOfData - 1
                If 図形情報(i).MainPointNum > 0 Then
                    ' Main points are stored under the parent table name "Detail3DShukin" with the
                    ' row's ShukinID, using a fixed fifth argument of 1.
                    ReadError = LoadPointRecords(BzType, "Detail3DShukin", recID, IDData(i), 1, 図形情報(i).MainPoints)
                End If
                If 図形情報(i).TeiBlock1N > 0 Then
                    ReadError = LoadSolidRecords(BzType, "TeiSolid1", recID, IDData(i), 図形情報(i).TeiSolid1)
                End If
                If 図形情報(i).TeiBlock2N > 0 Then
                    ReadError = LoadSolidRecords(BzType, "TeiSolid2", recID, IDData(i), 図形情報(i).TeiSolid2)
                End If
                ' Plates are loaded only when the flag is exactly 1; any other non-zero value
                ' skips them.
                If 図形情報(i).PlateFlg1 = 1 Then
                    ReadError = LoadPlateRecords(BzType, "Plate1", recID, IDData(i), 図形情報(i).Plate1)
                End If
                If 図形情報(i).PlateFlg2 = 1 Then
                    ReadError = LoadPlateRecords(BzType, "Plate2", recID, IDData(i), 図形情報(i).Plate2)
                End If
            Next
        Catch ex As SQLiteException
            ' SQLite failures return the provider's error code, while other exceptions record
            ' their message in _lastErrorMessage and return 10000.
            ReadError = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadError = 10000
        Finally
            If r IsNot Nothing AndAlso Not r.IsClosed Then r.Close()
        End Try
        Return ReadError
    End Function

    ''' <summary>
    ''' Loads Detail3DSubHoopStp rows into FukuzokuFigure(1..n), keyed by FukuID. It then loads up
    ''' to two groups of start, end and info point sets for each row.
    ''' </summary>
    Private Function LoadSubHoopRecords(ByVal BzType As Integer, ByVal recID As Integer, ByRef FukuzokuFigure() As FileFormat.Detail3DSubHoopStpxStructure) As Integer
        Dim sqlstr As String
        Dim wstr As String
        Dim ReadError As Integer = 0
        ReDim FukuzokuFigure(0)
        ' The same BzType/RecID filter text feeds both GetRecordNumber and the select, so the
        ' count and the rows read describe the same set.
        wstr = " WHERE BzType=" & BzType & " And RecID=" & recID
        Dim intNumberOfData As Integer = GetRecordNumber("Detail3DSubHoopStp", wstr)
        sqlstr = "Select * FROM Detail3DSubHoopStp" & wstr
        If intNumberOfData < 1 Then
            Return 0
        End If

        ReDim FukuzokuFigure(intNumberOfData)
        Dim IDData(intNumberOfData) As Integer
        Dim r As SQLiteDataReader = Nothing
        For i As Integer = 1 To intNumberOfData
            FukuzokuFigure(i) = New FileFormat.Detail3DSubHoopStpxStructure
        Next
        Try
            _command.CommandText = sqlstr
            r = _command.ExecuteReader()
            intNumberOfData = 1
            While True
                r.Read()
                If r.HasRows = False Then Exit While
                For j As Integer = 0 To r.FieldCount - 1
                    If r.IsDBNull(j) = False Then
                        Dim strName As String = r.GetName(j)
                        Select Case strName
                            ' FukuID is kept only in IDData, at the row's slot index, and later
                            ' serves as the key for the point tables.
                            Case "FukuID" : IDData(intNumberOfData) = r.Item("FukuID")
                            Case "Num1" : FukuzokuFigure(intNumberOfData).Num1 = r.Item("Num1")
                            Case "Mate" : FukuzokuFigure(intNumberOfData).Mate = r.Item("Mate")
                            Case "Num2" : FukuzokuFigure(intNumberOfData).Num2 = r.Item("Num2")
                            Case "BzType" : FukuzokuFigure(intNumberOfData).BzType = r.Item("BzType")
                        End Select
                    End If
                Next
                intNumberOfData += 1
            End While
            If intNumberOfData < 2 Then
                ReadError = 10000
            End If
            r.Close()
            For i As Integer = 1 To intNumberOfData - 1
                ' Group 1 is loaded only when Num1 is positive. Its three point sets come from the
                ' tables ST_XYZ1, ED_XYZ1 and Info_XYZ1, all with the same FukuID and fifth
                ' argument 1.
                If FukuzokuFigure(i).Num1 > 0 Then
                    ReadError = LoadPointRecords(BzType, "ST_XYZ1", recID, IDData(i), 1, FukuzokuFigure(i).StartPoints1)
                    ReadError = LoadPointRecords(BzType, "ED_XYZ1", recID, IDData(i), 1, FukuzokuFigure(i).EndPoints1)
                    ReadError = LoadPointRecords(BzType, "Info_XYZ1", recID, IDData(i), 1, FukuzokuFigure(i).Info_XYZ1)
                End If
                ' Group 2 works the same way on Num2 and the *_XYZ2 tables. A row with Num1 = 0
                ' and Num2 = 3, for example, gets only the second group.
                If FukuzokuFigure(i).Num2 > 0 Then
                    ReadError = LoadPointRecords(BzType, "ST_XYZ2", recID, IDData(i), 1, FukuzokuFigure(i).StartPoints2)
                    ReadError = LoadPointRecords(BzType, "ED_XYZ2", recID, IDData(i), 1, FukuzokuFigure(i).EndPoints2)
                    ReadError = LoadPointRecords(BzType, "Info_XYZ2", recID, IDData(i), 1, FukuzokuFigure(i).Info_XYZ2)
                End If
            Next
        Catch ex As SQLiteException
            ReadError = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadError = 10000
        Finally
            If r IsNot Nothing AndAlso Not r.IsClosed Then r.Close()
        End Try
        Return ReadError
    End Function

    ''' <summary>
    ''' Loads Detail3DKisoKuiSub rows into FixFigure(1..n), keyed by TekID, and hands each row with
    ''' BlockN &gt; 0 to LoadKisoKuiBlocks.
    ''' </summary>
    Private Function LoadKisoKuiSubRecords(ByVal BzType As Integer, ByVal recID As Integer, ByRef FixFigure() As FileFormat.Detail3DKisoKuiSubxStructure) As Integer
        Dim sqlstr As String
        Dim wstr As String
        Dim ReadError As Integer = 0

        ReDim FixFigure(0)
        wstr = " WHERE BzType=" & BzType & " And RecID=" & recID
        Dim intNumberOfData As Integer = GetRecordNumber("Detail3DKisoKuiSub", wstr)
        sqlstr = "Select * FROM Detail3DKisoKuiSub" & wstr
        If intNumberOfData < 1 Then
            Return 0
        End If

        ReDim FixFigure(intNumberOfData)
        Dim IDData(intNumberOfData) As Integer
        Dim r As SQLiteDataReader = Nothing
        For i As Integer = 1 To intNumberOfData
            FixFigure(i) = New FileFormat.Detail3DKisoKuiSubxStructure
        Next
        Try
            _command.CommandText = sqlstr
            r = _command.ExecuteReader()
            intNumberOfData = 1
            While True
                r.Read()
                If r.HasRows = False Then Exit While
                For j As Integer = 0 To r.FieldCount - 1
                    If r.IsDBNull(j) = False Then
                        Dim strName As String = r.GetName(j)
                        Select Case strName
                            ' TekID is the key passed to LoadKisoKuiBlocks; the row's own ID
                            ' column is stored separately in the structure.
                            Case "TekID" : IDData(intNumberOfData) = r.Item("TekID")
                            Case "BzType" : FixFigure(intNumberOfData).BzType = r.Item("BzType")
                            Case "ID" : FixFigure(intNumberOfData).ID = r.Item("ID")
                            Case "Kei" : FixFigure(intNumberOfData).Kei = r.Item("Kei")
                            Case "BlockN" : FixFigure(intNumberOfData).BlockN = r.Item("BlockN")
                        End Select
                    End If
                Next
                intNumberOfData += 1
            End While
            If intNumberOfData < 2 Then
                ReadError = 10000
            End If
            r.Close()
            For i As Integer = 1 To intNumberOfData - 1
                ' BlockN is used only as a yes/no test; the number of blocks actually loaded comes
                ' from the block table's own row count.
                If FixFigure(i).BlockN > 0 Then
                    ' The result from the block loader replaces ReadError. That loader's own
                    ' status in turn reflects its last point load.
                    ReadError = LoadKisoKuiBlocks(BzType, recID, IDData(i), FixFigure(i).Blocks)
                End If
            Next
        Catch ex As SQLiteException
            ReadError = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadError = 10000
        Finally
            If r IsNot Nothing AndAlso Not r.IsClosed Then r.Close()
        End Try
        Return ReadError
    End Function

    ''' <summary>
    ''' Loads the Detail3DKisoKuiBlock rows of one parent TekID into Fig(1..n), then loads each
    ''' block's points.
    ''' </summary>
    Private Function LoadKisoKuiBlocks(ByVal BzType As Integer, ByVal RecID As Integer, ByVal TekID As Integer, ByRef Fig() As FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock) As Integer
        Dim sqlstr As String
        Dim wstr As String
        Dim ReadError As Integer = 0
        ReDim Fig(0)
        ' This filter adds TekID to BzType and RecID, so each call reads only the blocks of one
        ' Detail3DKisoKuiSub row.
        wstr = " WHERE BzType=" & BzType & " And RecID=" & RecID & " And TekID=" & TekID
        Dim intNumberOfData As Integer = GetRecordNumber("Detail3DKisoKuiBlock", wstr)
        sqlstr = "Select * FROM Detail3DKisoKuiBlock" & wstr
        If intNumberOfData < 1 Then
            Return 0
        End If

        ReDim Fig(intNumberOfData)
        ' BlockID keeps each block's key at its slot index. Unlike the other loaders, the points
        ' here are addressed by TekID and BlockID together.
        Dim BlockID(intNumberOfData) As Integer
        Dim r As SQLiteDataReader = Nothing
        For i As Integer = 1 To intNumberOfData
            Fig(i) = New FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock
        Next
        Try
            _command.CommandText = sqlstr
            r = _command.ExecuteReader()
            intNumberOfData = 1
            While True
                r.Read()
                If r.HasRows = False Then Exit While
                For j As Integer = 0 To r.FieldCount - 1
                    If r.IsDBNull(j) = False Then
                        Dim strName As String = r.GetName(j)
                        Select Case strName
                            Case "BlockID" : BlockID(intNumberOfData) = r.Item("BlockID")
                            Case "BzType" : Fig(intNumberOfData).BzType = r.Item("BzType")
                            Case "Bui" : Fig(intNumberOfData).Bui = r.Item("Bui")
                            Case "Ltype" : Fig(intNumberOfData).Ltype = r.Item("Ltype")
                            Case "PointNum" : Fig(intNumberOfData).PointNum = r.Item("PointNum")
                            ' X1 through Z3 form three coordinate triples, and R and Deg are
                            ' further numbers. All of them go through Val, so a non-numeric text
                            ' value becomes 0.
                            Case "X1" : Fig(intNumberOfData).X1 = Val(r.Item("X1"))
                            Case "Y1" : Fig(intNumberOfData).Y1 = Val(r.Item("Y1"))
                            Case "Z1" : Fig(intNumberOfData).Z1 = Val(r.Item("Z1"))
                            Case "X2" : Fig(intNumberOfData).X2 = Val(r.Item("X2"))
                            Case "Y2" : Fig(intNumberOfData).Y2 = Val(r.Item("Y2"))
                            Case "Z2" : Fig(intNumberOfData).Z2 = Val(r.Item("Z2"))
                            Case "X3" : Fig(intNumberOfData).X3 = Val(r.Item("X3"))
                            Case "Y3" : Fig(intNumberOfData).Y3 = Val(r.Item("Y3"))
                            Case "Z3" : Fig(intNumberOfData).Z3 = Val(r.Item("Z3"))
                            Case "R" : Fig(intNumberOfData).R = Val(r.Item("R"))
                            Case "Deg" : Fig(intNumberOfData).Deg = Val(r.Item("Deg"))
                        End Select
                    End If
                Next
                intNumberOfData += 1
            End While
            If intNumberOfData < 2 Then
                ReadError = 10000
            End If
            r.Close()
            For i As Integer = 1 To intNumberOfData - 1
                ' A block with PointNum = 0 keeps whatever Points value the new structure starts
                ' with.
                If Fig(i).PointNum > 0 Then
                    ' TekID goes in as the fourth argument and BlockID(i) as the fifth, where the
                    ' other loaders pass the parent ID and a fixed 1.
                    ReadError = LoadPointRecords(BzType, "Detail3DKisoKuiBlock", RecID, TekID, BlockID(i), Fig(i).Points)
                End If
            Next
        Catch ex As SQLiteException
            ReadError = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadError = 10000
        Finally
            If r IsNot Nothing AndAlso Not r.IsClosed Then r.Close()
        End Try
        Return ReadError

    End Function
#End Region
End Class
End Namespace
