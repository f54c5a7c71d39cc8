' Reads the rows of one of two SQLite tables whose TblID matches a given id into a 1-based array
' of ScadDwJyokenxStructure values, copying each non-null column into the member with the same
' name. The class's GetRecordNumber sizes the array first. The shared _command then runs the
' SELECT, and a data reader walks the rows. The result is an integer status: 0 for success, the
' SQLite error code, or 10000 for other failures and for an empty read. Option Strict Off is what
' lets the Object values the reader returns be assigned straight to typed members without casts.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4

Namespace GarroLor
Partial Public Class Database

#Region "要素別構造体"

    ''' <summary>
    ''' Fills records with the rows whose TblID equals tblId. It is passed ByRef, so the caller sees
    ''' the reallocated array. useTblTable picks TblScadDwJyoken instead of ScadDwJyoken, and both
    ''' tables are read with the same column-to-member mapping. Callers must index the result from
    ''' 1, because slot 0 is allocated but never filled. The returned integer is a status, not a row
    ''' count; the upper bound of records gives the count.
    ''' </summary>
    Private Function LoadRecords(ByVal tblId As Integer, ByRef records() As FileFormat.ScadDwJyokenxStructure, Optional ByVal useTblTable As Boolean = False) As Integer
        ' result only mirrors line at the end. line carries the status through the body and starts
        ' at 0, so a run with no exception and at least one row reports success.
        Dim result As Integer
        Dim line As Integer = 0
        Dim tableName As String = ""
        Dim sql As String = ""
        Dim jyoken As String = ""
        ' nRecord has two jobs. It first holds the count that sizes the array, then it is reset
        ' and reused as the 1-based index of the row being copied.
        Dim nRecord As Integer
        Dim i As Integer
        ' flNum walks the reader's column ordinals from 0 to FieldCount - 1 for each row.
        Dim flNum As Integer

        ' Both table names get the same WHERE clause and feed the same field mapping, so the code
        ' relies on both tables having a TblID column and the same column names.
        If useTblTable = True Then
            tableName = "TblScadDwJyoken"
        Else
            tableName = "ScadDwJyoken"
        End If

        ' The condition is built once and shared by the count call and the SELECT, so both look at
        ' the same set of rows. tblId is an Integer, so concatenation yields a plain number; for
        ' example, tblId = 5 gives " WHERE TblID=5".
        jyoken = " WHERE TblID=" & tblId

        ' With useTblTable = True and tblId = 5 this becomes "Select * FROM TblScadDwJyoken WHERE
        ' TblID=5". Select * returns every column, and the Select Case below decides which of them
        ' are kept.
        sql = "Select * FROM " & tableName & jyoken

        ' Declared outside the Try so the Finally block can still see the reader and close it when
        ' ExecuteReader or a later step throws.
        Dim SQLDR As SQLiteDataReader = Nothing

        ' The count comes from a separate GetRecordNumber call with the same table and condition,
        ' made before the reader is opened. It only decides the array size.
        nRecord = Me.GetRecordNumber(tableName, jyoken)

        ' A count below 1 ends the method before any SELECT runs, leaving a one-element array and
        ' status 0. An empty match here is reported as success, unlike an empty read further down,
        ' which reports 10000.
        If nRecord < 1 Then
            ' records(0) keeps the array non-empty, so callers can take UBound(records) and get 0
            ' rows instead of handling Nothing.
            ReDim records(0)
            result = 0
            Exit Function
        Else
            ' ReDim without Preserve discards whatever array the caller passed in. The upper bound
            ' equals the count, so a count of 3 gives indices 0 to 3, with rows going into 1, 2
            ' and 3.
            ReDim records(nRecord)
        End If

        ' Each slot from 1 to nRecord gets a fresh instance before reading. Columns that are NULL
        ' or unmatched therefore leave that member at the value New gives it, not at anything from
        ' a previous call. Slot 0 is not initialised.
        For i = 1 To nRecord
            records(i) = New FileFormat.ScadDwJyokenxStructure
        Next


        Try
            ' _command is a class-level command shared with the rest of Database. Its CommandText
            ' is replaced here, so any text set on it earlier is lost.
            _command.CommandText = sql
            ' ExecuteReader returns a forward-only reader, and rows are consumed one at a time
            ' with Read.
            SQLDR = _command.ExecuteReader()

            ' Reset so the counter now indexes rows as they are read. After the loop it holds the
            ' number of rows actually copied.
            nRecord = 0
            Do
                SQLDR.Read()
                ' Exit Do leaves the loop when the reader reports no rows. This is how a query
                ' that matches nothing ends with nRecord still 0.
                If Not SQLDR.HasRows Then Exit Do
                ' Incremented before the columns are copied, so the first row lands in records(1),
                ' matching the 1-based layout prepared above.
                nRecord = nRecord + 1

                ' Looping over every column by ordinal, instead of reading fixed names, lets the
                ' table carry extra columns. A column not named in the Select Case is simply
                ' skipped.
                For flNum = 0 To SQLDR.FieldCount - 1
                    ' NULL columns are skipped, so DBNull is never assigned to a typed member. The
                    ' member keeps the value from the fresh instance made before the query.
                    If SQLDR.IsDBNull(flNum) = False Then
                        ' The match is on the exact column name as the reader reports it. A name
                        ' spelled differently from every Case falls through without error.
                        Select Case SQLDR.GetName(flNum)
                            ' Each branch reads the value again by name through Item rather than
                            ' by flNum, which gives the same column. The Object is converted to
                            ' the member's type implicitly because Option Strict is Off. A value
                            ' that cannot convert throws, and the general handler below reports it
                            ' as 10000.
                            Case "TblID"
                                records(nRecord).TblID = SQLDR.Item("TblID")
                            ' ZumenKind and the numbered columns follow the same one-to-one
                            ' pattern: the column ParamNNN goes into the member ParamNNN, from
                            ' Param001 through Param153.
                            Case "ZumenKind"
                                records(nRecord).ZumenKind = SQLDR.Item("ZumenKind")
                            Case "Param001"
                                records(nRecord).Param001 = SQLDR.Item("Param001")
                            Case "Param002"
                                records(nRecord).Param002 = SQLDR.Item("Param002")
                            Case "Param003"
                                records(nRecord).Param003 = SQLDR.Item("Param003")
                            Case "Param004"
                                records(nRecord).Param004 = SQLDR.Item("Param004")
                            Case "Param005"
                                records(nRecord).Param005 = SQLDR.Item("Param005")
                            Case "Param006"
                                records(nRecord).Param006 = SQLDR.Item("Param006")
                            Case "Param007"
                                records(nRecord).Param007 = SQLDR.Item("Param007")
                            Case "Param008"
                                records(nRecord).Param008 = SQLDR.Item("Param008")
                            Case "Param009"
                                records(nRecord).Param009 = SQLDR.Item("Param009")
                            Case "Param010"
                                records(nRecord).Param010 = SQLDR.Item("Param010")
                            Case "Param011"
                                records(nRecord).Param011 = SQLDR.Item("Param011")
                            Case "Param012"
                                records(nRecord).Param012 = SQLDR.Item("Param012")
                            Case "Param013"
                                records(nRecord).Param013 = SQLDR.Item("Param013")
                            Case "Param014"
                                records(nRecord).Param014 = SQLDR.Item("Param014")
                            Case "Param015"
                                records(nRecord).Param015 = SQLDR.Item("Param015")
                            Case "Param016"
                                records(nRecord).Param016 = SQLDR.Item("Param016")
                            Case "Param017"
                                records(nRecord).Param017 = SQLDR.Item("Param017")
                            Case "Param018"
                                records(nRecord).Param018 = SQLDR.Item("Param018")
                            Case "Param019"
                                records(nRecord).Param019 = SQLDR.Item("Param019")
                            Case "Param020"
                                records(nRecord).Param020 = SQLDR.Item("Param020")
                            Case "Param021"
                                records(nRecord).Param021 = SQLDR.Item("Param021")
                            Case "Param022"
                                records(nRecord).Param022 = SQLDR.Item("Param022")
                            Case "Param023"
                                records(nRecord).Param023 = SQLDR.Item("Param023")
                            Case "Param024"
                                records(nRecord).Param024 = SQLDR.Item("Param024")
                            Case "Param025"
                                records(nRecord).Param025 = SQLDR.Item("Param025")
                            Case "Param026"
                                records(nRecord).Param026 = SQLDR.Item("Param026")
                            Case "Param027"
                                records(nRecord).Param027 = SQLDR.Item("Param027")
                            Case "Param028"
                                records(nRecord).Param028 = SQLDR.Item("Param028")
                            Case "Param029"
                                records(nRecord).Param029 = SQLDR.Item("Param029")
                            Case "Param030"
                                records(nRecord).Param030 = SQLDR.Item("Param030")
                            Case "Param031"
                                records(nRecord).Param031 = SQLDR.Item("Param031")
                            Case "Param032"
                                records(nRecord).Param032 = SQLDR.Item("Param032")
                            Case "Param033"
                                records(nRecord).Param033 = SQLDR.Item("Param033")
                            Case "Param034"
                                records(nRecord).Param034 = SQLDR.Item("Param034")
                            Case "Param035"
                                records(nRecord).Param035 = SQLDR.Item("Param035")
                            Case "Param036"
                                records(nRecord).Param036 = SQLDR.Item("Param036")
                            Case "Param037"
                                records(nRecord).Param037 = SQLDR.Item("Param037")
                            Case "Param038"
                                records(nRecord).Param038 = SQLDR.Item("Param038")
                            Case "Param039"
                                records(nRecord).Param039 = SQLDR.Item("Param039")
                            Case "Param040"
                                records(nRecord).Param040 = SQLDR.Item("Param040")
                            Case "Param041"
                                records(nRecord).Param041 = SQLDR.Item("Param041")
                            Case "Param042"
                                records(nRecord).Param042 = SQLDR.Item("Param042")
                            Case "Param043"
                                records(nRecord).Param043 = SQLDR.Item("Param043")
                            Case "Param044"
                                records(nRecord).Param044 = SQLDR.Item("Param044")
                            Case "Param045"
                                records(nRecord).Param045 = SQLDR.Item("Param045")
                            Case "Param046"
                                records(nRecord).Param046 = SQLDR.Item("Param046")
                            Case "Param047"
                                records(nRecord).Param047 = SQLDR.Item("Param047")
                            Case "Param048"
                                records(nRecord).Param048 = SQLDR.Item("Param048")
                            Case "Param049"
                                records(nRecord).Param049 = SQLDR.Item("Param049")
                            Case "Param050"
                                records(nRecord).Param050 = SQLDR.Item("Param050")
                            Case "Param051"
                                records(nRecord).Param051 = SQLDR.Item("Param051")
                            Case "Param052"
                                records(nRecord).Param052 = SQLDR.Item("Param052")
                            Case "Param053"
                                records(nRecord).Param053 = SQLDR.Item("Param053")
                            Case "Param054"
                                records(nRecord).Param054 = SQLDR.Item("Param054")
                            Case "Param055"
                                records(nRecord).Param055 = SQLDR.Item("Param055")
                            Case "Param056"
                                records(nRecord).Param056 = SQLDR.Item("Param056")
                            Case "Param057"
                                records(nRecord).Param057 = SQLDR.Item("Param057")
                            Case "Param058"
                                records(nRecord).Param058 = SQLDR.Item("Param058")
                            Case "Param059"
                                records(nRecord).Param059 = SQLDR.Item("Param059")
                            Case "Param060"
                                records(nRecord).Param060 = SQLDR.Item("Param060")
                            Case "Param061"
                                records(nRecord).Param061 = SQLDR.Item("Param061")
                            Case "Param062"
                                records(nRecord).Param062 = SQLDR.Item("Param062")
                            Case "Param063"
                                records(nRecord).Param063 = SQLDR.Item("Param063")
                            Case "Param064"
                                records(nRecord).Param064 = SQLDR.Item("Param064")
                            Case "Param065"
                                records(nRecord).Param065 = SQLDR.Item("Param065")
                            Case "Param066"
                                records(nRecord).Param066 = SQLDR.Item("Param066")
                            Case "Param067"
                                records(nRecord).Param067 = SQLDR.Item("Param067")
                            Case "Param068"
                                records(nRecord).Param068 = SQLDR.Item("Param068")
                            Case "Param069"
                                records(nRecord).Param069 = SQLDR.Item("Param069")
                            Case "Param070"
                                records(nRecord).Param070 = SQLDR.Item("Param070")
                            Case "Param071"
                                records(nRecord).Param071 = SQLDR.Item("Param071")
                            Case "Param072"
                                records(nRecord).Param072 = SQLDR.Item("Param072")
                            Case "Param073"
                                records(nRecord).Param073 = SQLDR.Item("Param073")
                            Case "Param074"
                                records(nRecord).Param074 = SQLDR.Item("Param074")
                            Case "Param075"
                                records(nRecord).Param075 = SQLDR.Item("Param075")
                            Case "Param076"
                                records(nRecord).Param076 = SQLDR.Item("Param076")
                            Case "Param077"
                                records(nRecord).Param077 = SQLDR.Item("Param077")
                            Case "Param078"
                                records(nRecord).Param078 = SQLDR.Item("Param078")
                            Case "Param079"
                                records(nRecord).Param079 = SQLDR.Item("Param079")
                            Case "Param080"
                                records(nRecord).Param080 = SQLDR.Item("Param080")
                            Case "Param081"
                                records(nRecord).Param081 = SQLDR.Item("Param081")
                            Case "Param082"
                                records(nRecord).Param082 = SQLDR.Item("Param082")
                            Case "Param083"
                                records(nRecord).Param083 = SQLDR.Item("Param083")
                            Case "Param084"
                                records(nRecord).Param084 = SQLDR.Item("Param084")
                            Case "Param085"
                                records(nRecord).Param085 = SQLDR.Item("Param085")
                            Case "Param086"
                                records(nRecord).Param086 = SQLDR.Item("Param086")
                            Case "Param087"
                                records(nRecord).Param087 = SQLDR.Item("Param087")
                            Case "Param088"
                                records(nRecord).Param088 = SQLDR.Item("Param088")
                            Case "Param089"
                                records(nRecord).Param089 = SQLDR.Item("Param089")
                            Case "Param090"
                                records(nRecord).Param090 = SQLDR.Item("Param090")
                            Case "Param091"
                                records(nRecord).Param091 = SQLDR.Item("Param091")
                            Case "Param092"
                                records(nRecord).Param092 = SQLDR.Item("Param092")
                            Case "Param093"
                                records(nRecord).Param093 = SQLDR.Item("Param093")
                            Case "Param094"
                                records(nRecord).Param094 = SQLDR.Item("Param094")
                            Case "Param095"
                                records(nRecord).Param095 = SQLDR.Item("Param095")
                            Case "Param096"
                                records(nRecord).Param096 = SQLDR.Item("Param096")
                            Case "Param097"
                                records(nRecord).Param097 = SQLDR.Item("Param097")
                            Case "Param098"
                                records(nRecord).Param098 = SQLDR.Item("Param098")
                            Case "Param099"
                                records(nRecord).Param099 = SQLDR.Item("Param099")
                            Case "Param100"
                                records(nRecord).Param100 = SQLDR.Item("Param100")
                            Case "Param101"
                                records(nRecord).Param101 = SQLDR.Item("Param101")
                            Case "Param102"
                                records(nRecord).Param102 = SQLDR.Item("Param102")
                            Case "Param103"
                                records(nRecord).Param103 = SQLDR.Item("Param103")
                            Case "Param104"
                                records(nRecord).Param104 = SQLDR.Item("Param104")
                            Case "Param105"
                                records(nRecord).Param105 = SQLDR.Item("Param105")
                            Case "Param106"
                                records(nRecord).Param106 = SQLDR.Item("Param106")
                            Case "Param107"
                                records(nRecord).Param107 = SQLDR.Item("Param107")
                            Case "Param108"
                                records(nRecord).Param108 = SQLDR.Item("Param108")
                            Case "Param109"
                                records(nRecord).Param109 = SQLDR.Item("Param109")
                            Case "Param110"
                                records(nRecord).Param110 = SQLDR.Item("Param110")
                            Case "Param111"
                                records(nRecord).Param111 = SQLDR.Item("Param111")
                            Case "Param112"
                                records(nRecord).Param112 = SQLDR.Item("Param112")
                            Case "Param113"
                                records(nRecord).Param113 = SQLDR.Item("Param113")
                            Case "Param114"
                                records(nRecord).Param114 = SQLDR.Item("Param114")
                            Case "Param115"
                                records(nRecord).Param115 = SQLDR.Item("Param115")
                            Case "Param116"
                                records(nRecord).Param116 = SQLDR.Item("Param116")
                            Case "Param117"
                                records(nRecord).Param117 = SQLDR.Item("Param117")
                            Case "Param118"
                                records(nRecord).Param118 = SQLDR.Item("Param118")
                            Case "Param119"
                                records(nRecord).Param119 = SQLDR.Item("Param119")
                            Case "Param120"
                                records(nRecord).Param120 = SQLDR.Item("Param120")
                            Case "Param121"
                                records(nRecord).Param121 = SQLDR.Item("Param121")
                            Case "Param122"
                                records(nRecord).Param122 = SQLDR.Item("Param122")
                            Case "Param123"
                                records(nRecord).Param123 = SQLDR.Item("Param123")
                            Case "Param124"
                                records(nRecord).Param124 = SQLDR.Item("Param124")
                            Case "Param125"
                                records(nRecord).Param125 = SQLDR.Item("Param125")
                            Case "Param126"
                                records(nRecord).Param126 = SQLDR.Item("Param126")
                            Case "Param127"
                                records(nRecord).Param127 = SQLDR.Item("Param127")
                            Case "Param128"
                                records(nRecord).Param128 = SQLDR.Item("Param128")
                            Case "Param129"
                                records(nRecord).Param129 = SQLDR.Item("Param129")
                            Case "Param130"
                                records(nRecord).Param130 = SQLDR.Item("Param130")
                            Case "Param131"
                                records(nRecord).Param131 = SQLDR.Item("Param131")
                            Case "Param132"
                                records(nRecord).Param132 = SQLDR.Item("Param132")
                            Case "Param133"
                                records(nRecord).Param133 = SQLDR.Item("Param133")
                            Case "Param134"
                                records(nRecord).Param134 = SQLDR.Item("Param134")
                            Case "Param135"
                                records(nRecord).Param135 = SQLDR.Item("Param135")
                            Case "Param136"
                                records(nRecord).Param136 = SQLDR.Item("Param136")
                            Case "Param137"
                                records(nRecord).Param137 = SQLDR.Item("Param137")
                            Case "Param138"
                                records(nRecord).Param138 = SQLDR.Item("Param138")
                            Case "Param139"
                                records(nRecord).Param139 = SQLDR.Item("Param139")
                            Case "Param140"
                                records(nRecord).Param140 = SQLDR.Item("Param140")
                            Case "Param141"
                                records(nRecord).Param141 = SQLDR.Item("Param141")
                            Case "Param142"
                                records(nRecord).Param142 = SQLDR.Item("Param142")
                            Case "Param143"
                                records(nRecord).Param143 = SQLDR.Item("Param143")
                            Case "Param144"
                                records(nRecord).Param144 = SQLDR.Item("Param144")
                            Case "Param145"
                                records(nRecord).Param145 = SQLDR.Item("Param145")
                            Case "Param146"
                                records(nRecord).Param146 = SQLDR.Item("Param146")
                            Case "Param147"
                                records(nRecord).Param147 = SQLDR.Item("Param147")
                            Case "Param148"
                                records(nRecord).Param148 = SQLDR.Item("Param148")
                            Case "Param149"
                                records(nRecord).Param149 = SQLDR.Item("Param149")
                            Case "Param150"
                                records(nRecord).Param150 = SQLDR.Item("Param150")
                            Case "Param151"
                                records(nRecord).Param151 = SQLDR.Item("Param151")
                            Case "Param152"
                                records(nRecord).Param152 = SQLDR.Item("Param152")
                            ' Adding a column to either table needs a matching member in the
                            ' structure and a matching Case here. Without the Case, the column is
                            ' returned by Select * but dropped.
                            Case "Param153"
                                records(nRecord).Param153 = SQLDR.Item("Param153")
                        End Select
                    End If
                Next
            Loop
            ' Closing here, inside the Try, ends the reader before the status is decided. The
            ' Finally check below then finds it already closed and does nothing.
            SQLDR.Close()

            ' Zero rows read after a positive count yields status 10000. The caller can tell this
            ' apart from the early exit above, which returns 0. The array keeps the size and fresh
            ' instances allocated above.
            If nRecord = 0 Then
                line = 10000
            End If

        Catch ex As SQLiteException
            ' SQLite failures return the provider's ErrorCode as the status and leave
            ' _lastErrorMessage untouched, so its text may still describe an earlier failure. Any
            ' rows copied before the exception stay in records.
            line = ex.ErrorCode
        Catch ex As Exception
            ' Other exceptions, such as a failed implicit conversion in the Select Case, store
            ' their message for the caller and share status 10000 with the empty-read case.
            _lastErrorMessage = ex.Message
            line = 10000
        Finally
            ' Runs on every path, including after an exception thrown mid-loop, so the reader is
            ' closed before the method returns. The IsClosed test avoids a second Close after the
            ' normal path has already closed it.
            If SQLDR IsNot Nothing AndAlso Not SQLDR.IsClosed Then SQLDR.Close()
        End Try

        ' For example, three matching rows read without error leave line at 0, so the caller gets
        ' 0 and records has an upper bound of 3.
        result = line
        Return result
    End Function

#End Region


End Class
End Namespace
