Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4

Namespace GarroLor
Partial Public Class Database
    '入出力補助

    Public Function ReadSSSSTA(ByRef rdata() As FileFormat.SSSSTAxStructure) As Integer
        ' The result is 0 on success, the SQLite error code on an SQLite failure, or 10000 for any
        ' other failure or when the counted rows cannot be read.
        Dim rValue As Integer = 0
        ' Callers get this single-slot array when the table has no rows, and slot 0 is never
        ' filled from the database.
        ReDim rdata(0)
        ' When AutoAccess is set, the method opens the connection itself and closes it on both of
        ' its return paths.
        If AutoAccess Then Open()

        ' The rows are counted first so the array can be sized before the reader runs. A count
        ' below 1 returns 0, not an error, and leaves rdata at one empty slot.
        Dim rNum As Integer = GetRecordNumber("SSSSTA", "")
        If rNum < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If
        ' For example, 3 counted rows give slots 0 to 3, and the rows are stored in slots 1 to 3.
        ReDim rdata(rNum)
        Dim rID As Integer
        ' Slot 0 also gets a fresh structure here. Every slot starts with its structure's
        ' defaults, and a NULL or absent column leaves those defaults untouched.
        For rID = 0 To rNum
            rdata(rID) = New FileFormat.SSSSTAxStructure
        Next rID
        Dim sSQL As String
        sSQL = "SELECT * FROM SSSSTA"
        Try
            Dim sr As SQLiteDataReader
            _command.CommandText = sSQL
            sr = _command.ExecuteReader
            ' rNum is reused as the write index, starting at 1. After the loop it is one past the
            ' last row filled, for example 4 after reading 3 rows.
            rNum = 1
            ' If more rows come back than were counted, the extra row indexes past the array, and
            ' the general catch turns that into 10000.
            While (sr.Read)
                If sr.HasRows = False Then Exit While
                For rID = 0 To sr.FieldCount - 1
                    If sr.IsDBNull(rID) = False Then
                        ' Columns are matched by name, so their order in the table does not matter
                        ' and columns not listed here are skipped.
                        Select Case sr.GetName(rID)
                            Case "Fugo"
                                rdata(rNum).Fugo = CType(sr("Fugo"), String)
                            Case "SYU"
                                ' Several columns are stored in fields with other names. SYU goes
                                ' to SteelKind, JYU to LowerLength and HTyp to HeadType. The
                                ' MCDTEK, MAXDTEK, SCDTEK and SAYDTEK groups go to
                                ' CenterLowerPlate, MaxLowerPlate, SideCenterLowerPlate and
                                ' SideAuxLowerPlate, and HN2ATU goes to Haunch2UpperLength.
                                rdata(rNum).SteelKind = CType(sr("SYU"), String)
                            Case "ATU"
                                ' With Option Strict Off the CType calls convert at run time. A
                                ' stored value that cannot become a Double or Integer throws, ends
                                ' the whole read and returns 10000.
                                rdata(rNum).ATU = CType(sr("ATU"), Double)
                            Case "JYU"
                                rdata(rNum).LowerLength = CType(sr("JYU"), Double)
                            Case "HTyp"
                                rdata(rNum).HeadType = CType(sr("HTyp"), String)
                            Case "HOKO"
                                rdata(rNum).HOKO = CType(sr("HOKO"), String)
                            Case "MEUTEK_KEI1"
                                ' Each KEI1, KEI2 and PIT column triple fills one sub-structure,
                                ' with the KEI values kept as text and PIT converted to a Double.
                                rdata(rNum).MEUTEK.KEI1 = CType(sr("MEUTEK_KEI1"), String)
                            Case "MEUTEK_KEI2"
                                rdata(rNum).MEUTEK.KEI2 = CType(sr("MEUTEK_KEI2"), String)
                            Case "MEUTEK_PIT"
                                rdata(rNum).MEUTEK.PIT = CType(sr("MEUTEK_PIT"), Double)
                            Case "MEDTEK_KEI1"
                                rdata(rNum).MEDTEK.KEI1 = CType(sr("MEDTEK_KEI1"), String)
                            Case "MEDTEK_KEI2"
                                rdata(rNum).MEDTEK.KEI2 = CType(sr("MEDTEK_KEI2"), String)
                            Case "MEDTEK_PIT"
                                rdata(rNum).MEDTEK.PIT = CType(sr("MEDTEK_PIT"), Double)
                            Case "MCUTEK_KEI1"
                                rdata(rNum).MCUTEK.KEI1 = CType(sr("MCUTEK_KEI1"), String)
                            Case "MCUTEK_KEI2"
                                rdata(rNum).MCUTEK.KEI2 = CType(sr("MCUTEK_KEI2"), String)
                            Case "MCUTEK_PIT"
                                rdata(rNum).MCUTEK.PIT = CType(sr("MCUTEK_PIT"), Double)
                            Case "MCDTEK_KEI1"
                                rdata(rNum).CenterLowerPlate.KEI1 = CType(sr("MCDTEK_KEI1"), String)
                            Case "MCDTEK_KEI2"
                                rdata(rNum).CenterLowerPlate.KEI2 = CType(sr("MCDTEK_KEI2"), String)
                            Case "MCDTEK_PIT"
                                rdata(rNum).CenterLowerPlate.PIT = CType(sr("MCDTEK_PIT"), Double)
                            Case "MAXUTEK_KEI1"
                                rdata(rNum).MAXUTEK.KEI1 = CType(sr("MAXUTEK_KEI1"), String)
                            Case "MAXUTEK_KEI2"
                                rdata(rNum).MAXUTEK.KEI2 = CType(sr("MAXUTEK_KEI2"), String)
                            Case "MAXUTEK_PIT"
                                rdata(rNum).MAXUTEK.PIT = CType(sr("MAXUTEK_PIT"), Double)
                            Case "MAXDTEK_KEI1"
                                rdata(rNum).MaxLowerPlate.KEI1 = CType(sr("MAXDTEK_KEI1"), String)
                            Case "MAXDTEK_KEI2"
                                rdata(rNum).MaxLowerPlate.KEI2 = CType(sr("MAXDTEK_KEI2"), String)
                            Case "MAXDTEK_PIT"
                                rdata(rNum).MaxLowerPlate.PIT = CType(sr("MAXDTEK_PIT"), Double)
                            Case "SEUTEK_KEI1"
                                rdata(rNum).SEUTEK.KEI1 = CType(sr("SEUTEK_KEI1"), String)
                            Case "SEUTEK_KEI2"
                                rdata(rNum).SEUTEK.KEI2 = CType(sr("SEUTEK_KEI2"), String)
                            Case "SEUTEK_PIT"
                                rdata(rNum).SEUTEK.PIT = CType(sr("SEUTEK_PIT"), Double)
                            Case "SEDTEK_KEI1"
                                rdata(rNum).SEDTEK.KEI1 = CType(sr("SEDTEK_KEI1"), String)
                            Case "SEDTEK_KEI2"
                                rdata(rNum).SEDTEK.KEI2 = CType(sr("SEDTEK_KEI2"), String)
                            Case "SEDTEK_PIT"
                                rdata(rNum).SEDTEK.PIT = CType(sr("SEDTEK_PIT"), Double)
                            Case "SCUTEK_KEI1"
                                rdata(rNum).SCUTEK.KEI1 = CType(sr("SCUTEK_KEI1"), String)
                            Case "SCUTEK_KEI2"
                                rdata(rNum).SCUTEK.KEI2 = CType(sr("SCUTEK_KEI2"), String)
                            Case "SCUTEK_PIT"
                                rdata(rNum).SCUTEK.PIT = CType(sr("SCUTEK_PIT"), Double)
                            Case "SCDTEK_KEI1"
                                rdata(rNum).SideCenterLowerPlate.KEI1 = CType(sr("SCDTEK_KEI1"), String)
                            Case "SCDTEK_KEI2"
                                rdata(rNum).SideCenterLowerPlate.KEI2 = CType(sr("SCDTEK_KEI2"), String)
                            Case "SCDTEK_PIT"
                                rdata(rNum).SideCenterLowerPlate.PIT = CType(sr("SCDTEK_PIT"), Double)
                            Case "SAYUTEK_KEI1"
                                rdata(rNum).SAYUTEK.KEI1 = CType(sr("SAYUTEK_KEI1"), String)
                            Case "SAYUTEK_KEI2"
                                rdata(rNum).SAYUTEK.KEI2 = CType(sr("SAYUTEK_KEI2"), String)
                            Case "SAYUTEK_PIT"
                                rdata(rNum).SAYUTEK.PIT = CType(sr("SAYUTEK_PIT"), Double)
                            Case "SAYDTEK_KEI1"
                                rdata(rNum).SideAuxLowerPlate.KEI1 = CType(sr("SAYDTEK_KEI1"), String)
                            Case "SAYDTEK_KEI2"
                                rdata(rNum).SideAuxLowerPlate.KEI2 = CType(sr("SAYDTEK_KEI2"), String)
                            Case "SAYDTEK_PIT"
                                rdata(rNum).SideAuxLowerPlate.PIT = CType(sr("SAYDTEK_PIT"), Double)
                            Case "HN1ATU"
                                rdata(rNum).HN1ATU = CType(sr("HN1ATU"), Double)
                            Case "HN1LNG"
                                rdata(rNum).HN1LNG = CType(sr("HN1LNG"), Double)
                            Case "HN2ATU"
                                rdata(rNum).Haunch2UpperLength = CType(sr("HN2ATU"), Double)
                            Case "HN2LNG"
                                rdata(rNum).HN2LNG = CType(sr("HN2LNG"), Double)
                            Case "ActiveFlag"
                                ' ActiveFlag and DeckWay are read as Integer, while DeckDepth and
                                ' DeckPit are read as Double. EnsureTable can add the three Deck
                                ' columns to an existing table.
                                rdata(rNum).ActiveFlag = CType(sr("ActiveFlag"), Integer)
                            Case "DeckDepth"
                                rdata(rNum).DeckDepth = CType(sr("DeckDepth"), Double)
                            Case "DeckPit"
                                rdata(rNum).DeckPit = CType(sr("DeckPit"), Double)
                            Case "DeckWay"
                                rdata(rNum).DeckWay = CType(sr("DeckWay"), Integer)
                        End Select
                    End If
                Next rID
                rNum += 1
            End While
            ' A positive count with no row actually read is treated as a failure and reported as
            ' 10000.
            If rNum < 2 Then rValue = 10000
            sr.Close()
        Catch se As SQLiteException
            ' SQLite failures return the SQLite error code, while other failures keep their
            ' message in _lastErrorMessage.
            rValue = se.ErrorCode
        Catch e As Exception
            _lastErrorMessage = e.Message
            rValue = 10000
        End Try
        ' Any nonzero result clears _succeeded before the connection is closed, but rdata keeps
        ' whatever rows were filled before the failure.
        If rValue <> 0 Then _succeeded = False
        If AutoAccess Then Close()
        Return rValue

    End Function
    ''' <summary>
    ''' Creates the SSSSTA table when it is absent, and returns False only if a call inside the Try
    ''' throws.
    ''' </summary>
    Private Function EnsureTable() As Boolean
        Dim rBln As Boolean = True
        Dim sSQL As String
        ' IF NOT EXISTS keeps an existing table and its rows. The columns match the names
        ' ReadSSSSTA looks for, plus the ID primary key.
        sSQL = "CREATE TABLE " & " IF NOT EXISTS SSSSTA( "
        sSQL &= "ID INTEGER(4) Primary Key,"
        sSQL &= "Fugo TEXT(32) ,"
        ' SQLite does not enforce the lengths in TEXT(n) or REAL(8), so they do not limit what is
        ' stored.
        sSQL &= "SYU TEXT(1) ,"
        sSQL &= "ATU REAL ,"
        sSQL &= "JYU REAL(8) ,"
        sSQL &= "HTyp TEXT(1) ,"
        sSQL &= "HOKO TEXT(1) ,"
        sSQL &= "MEUTEK_KEI1 TEXT(3) ,"
        sSQL &= "MEUTEK_KEI2 TEXT(3) ,"
        sSQL &= "MEUTEK_PIT REAL ,"
        sSQL &= "MEDTEK_KEI1 TEXT(3) ,"
        sSQL &= "MEDTEK_KEI2 TEXT(3) ,"
        sSQL &= "MEDTEK_PIT REAL ,"
        sSQL &= "MCUTEK_KEI1 TEXT(3) ,"
        sSQL &= "MCUTEK_KEI2 TEXT(3) ,"
        sSQL &= "MCUTEK_PIT REAL ,"
        sSQL &= "MCDTEK_KEI1 TEXT(3) ,"
        sSQL &= "MCDTEK_KEI2 TEXT(3) ,"
        sSQL &= "MCDTEK_PIT REAL ,"
        sSQL &= "MAXUTEK_KEI1 TEXT(3) ,"
        sSQL &= "MAXUTEK_KEI2 TEXT(3) ,"
        sSQL &= "MAXUTEK_PIT REAL ,"
        sSQL &= "MAXDTEK_KEI1 TEXT(3) ,"
        sSQL &= "MAXDTEK_KEI2 TEXT(3) ,"
        sSQL &= "MAXDTEK_PIT REAL ,"
        sSQL &= "SEUTEK_KEI1 TEXT(3) ,"
        sSQL &= "SEUTEK_KEI2 TEXT(3) ,"
        sSQL &= "SEUTEK_PIT REAL ,"
        sSQL &= "SEDTEK_KEI1 TEXT(3) ,"
        sSQL &= "SEDTEK_KEI2 TEXT(3) ,"
        sSQL &= "SEDTEK_PIT REAL ,"
        sSQL &= "SCUTEK_KEI1 TEXT(3) ,"
        sSQL &= "SCUTEK_KEI2 TEXT(3) ,"
        sSQL &= "SCUTEK_PIT REAL ,"
        sSQL &= "SCDTEK_KEI1 TEXT(3) ,"
        sSQL &= "SCDTEK_KEI2 TEXT(3) ,"
        sSQL &= "SCDTEK_PIT REAL ,"
        sSQL &= "SAYUTEK_KEI1 TEXT(3) ,"
        sSQL &= "SAYUTEK_KEI2 TEXT(3) ,"
        sSQL &= "SAYUTEK_PIT REAL ,"
        sSQL &= "SAYDTEK_KEI1 TEXT(3) ,"
        sSQL &= "SAYDTEK_KEI2 TEXT(3) ,"
        sSQL &= "SAYDTEK_PIT REAL ,"
        sSQL &= "HN1ATU REAL ,"
        sSQL &= "HN1LNG REAL ,"
        sSQL &= "HN2ATU REAL ,"
        sSQL &= "HN2LNG REAL ,"
        sSQL &= "ActiveFlag INTEGER(1) ,"
        sSQL &= "DeckDepth REAL ,"
        sSQL &= "DeckPit REAL ,"
        sSQL &= "DeckWay INTEGER(1) )"

        Try
            _command.CommandText = sSQL
            ' Only a negative count from ExecuteNonQuery leads to the clearing and the column
            ' checks. Any other count returns True with nothing further done.
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("")
                ' Each Deck column is added only when ColumnExists reports it absent, so repeated
                ' runs do not add it twice.
                If ColumnExists("SSSSTA", "DeckDepth") = False Then AddColumn("SSSSTA", "DeckDepth", "REAL")
                If ColumnExists("SSSSTA", "DeckPit") = False Then AddColumn("SSSSTA", "DeckPit", "REAL")
                If ColumnExists("SSSSTA", "DeckWay") = False Then AddColumn("SSSSTA", "DeckWay", "INTEGER(1)")
            End If
        Catch se As Exception
            ' Exceptions are reported only through the False result, and _succeeded and
            ' _lastErrorMessage are left as they were.
            rBln = False
        End Try

        Return rBln
    End Function

End Class
End Namespace
