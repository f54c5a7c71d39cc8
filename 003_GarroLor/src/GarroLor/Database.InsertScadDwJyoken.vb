' Inserts arrays of records into SQLite through the class's shared _command field.
' InsertDwJyokenRecords writes one 155-column row per ScadDwJyokenxStructure element.
' InsertTekkinCtrlRecords writes a four-column control row per ScadTekkinCtrlxStructure element
' and then passes each element, with its position, to InsertScadTekkin. Both stamp the caller's
' tblId into every row's TblID column, use an isTable flag to choose between a Tbl-prefixed table
' and an unprefixed one with the same column list, read the arrays from index 1 upward, and return
' 0 for success, the SQLiteException's ErrorCode, or 10000 with the message kept in
' _lastErrorMessage.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports FileFormat


Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Builds one parameterized INSERT once, then runs it once per record with tblId, the record's
    ''' ZumenKind and its 153 string fields bound to it. The result is 0 when every row is written
    ''' or when the array holds nothing past index 0. An exception stops the loop and its code
    ''' becomes the result. Rows written on earlier passes stay in the table, because this method
    ''' does not remove them when a later pass fails.
    ''' </summary>
    Private Function InsertDwJyokenRecords(tblId As Integer, records() As ScadDwJyokenxStructure, ByVal isTable As Boolean) As Integer
        Dim ret As Integer                           'ﾘﾀｰﾝ値
        Dim idx As Integer                           '配列添字
        Dim tableName As String                      'テーブル名
        Dim sql As String                            'SQL文字列
        ' ret starts at 0 so that the two early exits below report success without touching the
        ' database.
        ret = 0
        tableName = ""
        sql = ""
        ' A Nothing array counts as no work rather than as an error. This check has to come before
        ' the UBound call below, because UBound throws ArgumentNullException when given Nothing.
        If records Is Nothing Then
            InsertDwJyokenRecords = ret
            Exit Function
        End If
        ' Element 0 is never inserted, so an array whose upper bound is 0 (a single element) has
        ' nothing to write. Example: an array declared with bound 3 gives passes for 1, 2 and 3. A
        ' zero-length array has upper bound -1, so it passes this check, but the loop then runs
        ' zero times and the result is still 0.
        If UBound(records) = 0 Then
            InsertDwJyokenRecords = ret
            Exit Function
        End If
        ' True targets TblScadDwJyoken and False targets ScadDwJyoken. The name is joined into the
        ' SQL text instead of being bound, because parameters cannot stand for table names. It
        ' therefore has to come only from these two literals.
        If isTable = True Then
            tableName = "TblScadDwJyoken"
        Else
            tableName = "ScadDwJyoken"
        End If

        ' The column list is TblID and ZumenKind, followed by Param001 through Param153 in order,
        ' 155 columns in total. The last entry closes the parenthesis instead of ending with a
        ' comma.
        sql = "INSERT INTO " + tableName + "("
        sql += "TblID ,"
        sql += "ZumenKind ,"
        sql += "Param001 ,"
        sql += "Param002 ,"
        sql += "Param003 ,"
        sql += "Param004 ,"
        sql += "Param005 ,"
        sql += "Param006 ,"
        sql += "Param007 ,"
        sql += "Param008 ,"
        sql += "Param009 ,"
        sql += "Param010 ,"
        sql += "Param011 ,"
        sql += "Param012 ,"
        sql += "Param013 ,"
        sql += "Param014 ,"
        sql += "Param015 ,"
        sql += "Param016 ,"
        sql += "Param017 ,"
        sql += "Param018 ,"
        sql += "Param019 ,"
        sql += "Param020 ,"
        sql += "Param021 ,"
        sql += "Param022 ,"
        sql += "Param023 ,"
        sql += "Param024 ,"
        sql += "Param025 ,"
        sql += "Param026 ,"
        sql += "Param027 ,"
        sql += "Param028 ,"
        sql += "Param029 ,"
        sql += "Param030 ,"
        sql += "Param031 ,"
        sql += "Param032 ,"
        sql += "Param033 ,"
        sql += "Param034 ,"
        sql += "Param035 ,"
        sql += "Param036 ,"
        sql += "Param037 ,"
        sql += "Param038 ,"
        sql += "Param039 ,"
        sql += "Param040 ,"
        sql += "Param041 ,"
        sql += "Param042 ,"
        sql += "Param043 ,"
        sql += "Param044 ,"
        sql += "Param045 ,"
        sql += "Param046 ,"
        sql += "Param047 ,"
        sql += "Param048 ,"
        sql += "Param049 ,"
        sql += "Param050 ,"
        sql += "Param051 ,"
        sql += "Param052 ,"
        sql += "Param053 ,"
        sql += "Param054 ,"
        sql += "Param055 ,"
        sql += "Param056 ,"
        sql += "Param057 ,"
        sql += "Param058 ,"
        sql += "Param059 ,"
        sql += "Param060 ,"
        sql += "Param061 ,"
        sql += "Param062 ,"
        sql += "Param063 ,"
        sql += "Param064 ,"
        sql += "Param065 ,"
        sql += "Param066 ,"
        sql += "Param067 ,"
        sql += "Param068 ,"
        sql += "Param069 ,"
        sql += "Param070 ,"
        sql += "Param071 ,"
        sql += "Param072 ,"
        sql += "Param073 ,"
        sql += "Param074 ,"
        sql += "Param075 ,"
        sql += "Param076 ,"
        sql += "Param077 ,"
        sql += "Param078 ,"
        sql += "Param079 ,"
        sql += "Param080 ,"
        sql += "Param081 ,"
        sql += "Param082 ,"
        sql += "Param083 ,"
        sql += "Param084 ,"
        sql += "Param085 ,"
        sql += "Param086 ,"
        sql += "Param087 ,"
        sql += "Param088 ,"
        sql += "Param089 ,"
        sql += "Param090 ,"
        sql += "Param091 ,"
        sql += "Param092 ,"
        sql += "Param093 ,"
        sql += "Param094 ,"
        sql += "Param095 ,"
        sql += "Param096 ,"
        sql += "Param097 ,"
        sql += "Param098 ,"
        sql += "Param099 ,"
        sql += "Param100 ,"
        sql += "Param101 ,"
        sql += "Param102 ,"
        sql += "Param103 ,"
        sql += "Param104 ,"
        sql += "Param105 ,"
        sql += "Param106 ,"
        sql += "Param107 ,"
        sql += "Param108 ,"
        sql += "Param109 ,"
        sql += "Param110 ,"
        sql += "Param111 ,"
        sql += "Param112 ,"
        sql += "Param113 ,"
        sql += "Param114 ,"
        sql += "Param115 ,"
        sql += "Param116 ,"
        sql += "Param117 ,"
        sql += "Param118 ,"
        sql += "Param119 ,"
        sql += "Param120 ,"
        sql += "Param121 ,"
        sql += "Param122 ,"
        sql += "Param123 ,"
        sql += "Param124 ,"
        sql += "Param125 ,"
        sql += "Param126 ,"
        sql += "Param127 ,"
        sql += "Param128 ,"
        sql += "Param129 ,"
        sql += "Param130 ,"
        sql += "Param131 ,"
        sql += "Param132 ,"
        sql += "Param133 ,"
        sql += "Param134 ,"
        sql += "Param135 ,"
        sql += "Param136 ,"
        sql += "Param137 ,"
        sql += "Param138 ,"
        sql += "Param139 ,"
        sql += "Param140 ,"
        sql += "Param141 ,"
        sql += "Param142 ,"
        sql += "Param143 ,"
        sql += "Param144 ,"
        sql += "Param145 ,"
        sql += "Param146 ,"
        sql += "Param147 ,"
        sql += "Param148 ,"
        sql += "Param149 ,"
        sql += "Param150 ,"
        sql += "Param151 ,"
        sql += "Param152 ,"
        sql += "Param153 )"

        ' Each column gets a placeholder with the same name prefixed by @, in the same order. A
        ' column added to the list above therefore needs a matching placeholder here and a
        ' matching Parameters.Add in the loop.
        sql += " VALUES (  "
        sql += "@TblID ,"
        sql += "@ZumenKind ,"
        sql += "@Param001 ,"
        sql += "@Param002 ,"
        sql += "@Param003 ,"
        sql += "@Param004 ,"
        sql += "@Param005 ,"
        sql += "@Param006 ,"
        sql += "@Param007 ,"
        sql += "@Param008 ,"
        sql += "@Param009 ,"
        sql += "@Param010 ,"
        sql += "@Param011 ,"
        sql += "@Param012 ,"
        sql += "@Param013 ,"
        sql += "@Param014 ,"
        sql += "@Param015 ,"
        sql += "@Param016 ,"
        sql += "@Param017 ,"
        sql += "@Param018 ,"
        sql += "@Param019 ,"
        sql += "@Param020 ,"
        sql += "@Param021 ,"
        sql += "@Param022 ,"
        sql += "@Param023 ,"
        sql += "@Param024 ,"
        sql += "@Param025 ,"
        sql += "@Param026 ,"
        sql += "@Param027 ,"
        sql += "@Param028 ,"
        sql += "@Param029 ,"
        sql += "@Param030 ,"
        sql += "@Param031 ,"
        sql += "@Param032 ,"
        sql += "@Param033 ,"
        sql += "@Param034 ,"
        sql += "@Param035 ,"
        sql += "@Param036 ,"
        sql += "@Param037 ,"
        sql += "@Param038 ,"
        sql += "@Param039 ,"
        sql += "@Param040 ,"
        sql += "@Param041 ,"
        sql += "@Param042 ,"
        sql += "@Param043 ,"
        sql += "@Param044 ,"
        sql += "@Param045 ,"
        sql += "@Param046 ,"
        sql += "@Param047 ,"
        sql += "@Param048 ,"
        sql += "@Param049 ,"
        sql += "@Param050 ,"
        sql += "@Param051 ,"
        sql += "@Param052 ,"
        sql += "@Param053 ,"
        sql += "@Param054 ,"
        sql += "@Param055 ,"
        sql += "@Param056 ,"
        sql += "@Param057 ,"
        sql += "@Param058 ,"
        sql += "@Param059 ,"
        sql += "@Param060 ,"
        sql += "@Param061 ,"
        sql += "@Param062 ,"
        sql += "@Param063 ,"
        sql += "@Param064 ,"
        sql += "@Param065 ,"
        sql += "@Param066 ,"
        sql += "@Param067 ,"
        sql += "@Param068 ,"
        sql += "@Param069 ,"
        sql += "@Param070 ,"
        sql += "@Param071 ,"
        sql += "@Param072 ,"
        sql += "@Param073 ,"
        sql += "@Param074 ,"
        sql += "@Param075 ,"
        sql += "@Param076 ,"
        sql += "@Param077 ,"
        sql += "@Param078 ,"
        sql += "@Param079 ,"
        sql += "@Param080 ,"
        sql += "@Param081 ,"
        sql += "@Param082 ,"
        sql += "@Param083 ,"
        sql += "@Param084 ,"
        sql += "@Param085 ,"
        sql += "@Param086 ,"
        sql += "@Param087 ,"
        sql += "@Param088 ,"
        sql += "@Param089 ,"
        sql += "@Param090 ,"
        sql += "@Param091 ,"
        sql += "@Param092 ,"
        sql += "@Param093 ,"
        sql += "@Param094 ,"
        sql += "@Param095 ,"
        sql += "@Param096 ,"
        sql += "@Param097 ,"
        sql += "@Param098 ,"
        sql += "@Param099 ,"
        sql += "@Param100 ,"
        sql += "@Param101 ,"
        sql += "@Param102 ,"
        sql += "@Param103 ,"
        sql += "@Param104 ,"
        sql += "@Param105 ,"
        sql += "@Param106 ,"
        sql += "@Param107 ,"
        sql += "@Param108 ,"
        sql += "@Param109 ,"
        sql += "@Param110 ,"
        sql += "@Param111 ,"
        sql += "@Param112 ,"
        sql += "@Param113 ,"
        sql += "@Param114 ,"
        sql += "@Param115 ,"
        sql += "@Param116 ,"
        sql += "@Param117 ,"
        sql += "@Param118 ,"
        sql += "@Param119 ,"
        sql += "@Param120 ,"
        sql += "@Param121 ,"
        sql += "@Param122 ,"
        sql += "@Param123 ,"
        sql += "@Param124 ,"
        sql += "@Param125 ,"
        sql += "@Param126 ,"
        sql += "@Param127 ,"
        sql += "@Param128 ,"
        sql += "@Param129 ,"
        sql += "@Param130 ,"
        sql += "@Param131 ,"
        sql += "@Param132 ,"
        sql += "@Param133 ,"
        sql += "@Param134 ,"
        sql += "@Param135 ,"
        sql += "@Param136 ,"
        sql += "@Param137 ,"
        sql += "@Param138 ,"
        sql += "@Param139 ,"
        sql += "@Param140 ,"
        sql += "@Param141 ,"
        sql += "@Param142 ,"
        sql += "@Param143 ,"
        sql += "@Param144 ,"
        sql += "@Param145 ,"
        sql += "@Param146 ,"
        sql += "@Param147 ,"
        sql += "@Param148 ,"
        sql += "@Param149 ,"
        sql += "@Param150 ,"
        sql += "@Param151 ,"
        sql += "@Param152 ,"
        sql += "@Param153 )"
        ' One Try wraps the whole loop, so the first record that throws ends processing and the
        ' records after it are not attempted.
        Try
            ' The loop starts at 1 to match the empty-input checks above, which leaves element 0
            ' out.
            For idx = 1 To UBound(records)
                ' _command belongs to the class and is reused on every pass. Without this Clear,
                ' the previous record's parameters, or any left by other code, would remain in the
                ' collection alongside the new ones.
                _command.Parameters.Clear()
                ' TblID and ZumenKind are declared as DbType.Int32, and every Param field below is
                ' declared as DbType.String.
                _command.Parameters.Add("@TblID", DbType.Int32).Value = tblId
                _command.Parameters.Add("@ZumenKind", DbType.Int32).Value = records(idx).ZumenKind
                ' Each ParamNNN field goes to the placeholder with the same number. Binding is by
                ' name, so the order of these Add calls does not have to follow the SQL text.
                _command.Parameters.Add("@Param001", DbType.String).Value = records(idx).Param001
                _command.Parameters.Add("@Param002", DbType.String).Value = records(idx).Param002
                _command.Parameters.Add("@Param003", DbType.String).Value = records(idx).Param003
                _command.Parameters.Add("@Param004", DbType.String).Value = records(idx).Param004
                _command.Parameters.Add("@Param005", DbType.String).Value = records(idx).Param005
                _command.Parameters.Add("@Param006", DbType.String).Value = records(idx).Param006
                _command.Parameters.Add("@Param007", DbType.String).Value = records(idx).Param007
                _command.Parameters.Add("@Param008", DbType.String).Value = records(idx).Param008
                _command.Parameters.Add("@Param009", DbType.String).Value = records(idx).Param009
                _command.Parameters.Add("@Param010", DbType.String).Value = records(idx).Param010
                _command.Parameters.Add("@Param011", DbType.String).Value = records(idx).Param011
                _command.Parameters.Add("@Param012", DbType.String).Value = records(idx).Param012
                _command.Parameters.Add("@Param013", DbType.String).Value = records(idx).Param013
                _command.Parameters.Add("@Param014", DbType.String).Value = records(idx).Param014
                _command.Parameters.Add("@Param015", DbType.String).Value = records(idx).Param015
                _command.Parameters.Add("@Param016", DbType.String).Value = records(idx).Param016
                _command.Parameters.Add("@Param017", DbType.String).Value = records(idx).Param017
                _command.Parameters.Add("@Param018", DbType.String).Value = records(idx).Param018
                _command.Parameters.Add("@Param019", DbType.String).Value = records(idx).Param019
                _command.Parameters.Add("@Param020", DbType.String).Value = records(idx).Param020
                _command.Parameters.Add("@Param021", DbType.String).Value = records(idx).Param021
                _command.Parameters.Add("@Param022", DbType.String).Value = records(idx).Param022
                _command.Parameters.Add("@Param023", DbType.String).Value = records(idx).Param023
                _command.Parameters.Add("@Param024", DbType.String).Value = records(idx).Param024
                _command.Parameters.Add("@Param025", DbType.String).Value = records(idx).Param025
                _command.Parameters.Add("@Param026", DbType.String).Value = records(idx).Param026
                _command.Parameters.Add("@Param027", DbType.String).Value = records(idx).Param027
                _command.Parameters.Add("@Param028", DbType.String).Value = records(idx).Param028
                _command.Parameters.Add("@Param029", DbType.String).Value = records(idx).Param029
                _command.Parameters.Add("@Param030", DbType.String).Value = records(idx).Param030
                _command.Parameters.Add("@Param031", DbType.String).Value = records(idx).Param031
                _command.Parameters.Add("@Param032", DbType.String).Value = records(idx).Param032
                _command.Parameters.Add("@Param033", DbType.String).Value = records(idx).Param033
                _command.Parameters.Add("@Param034", DbType.String).Value = records(idx).Param034
                _command.Parameters.Add("@Param035", DbType.String).Value = records(idx).Param035
                _command.Parameters.Add("@Param036", DbType.String).Value = records(idx).Param036
                _command.Parameters.Add("@Param037", DbType.String).Value = records(idx).Param037
                _command.Parameters.Add("@Param038", DbType.String).Value = records(idx).Param038
                _command.Parameters.Add("@Param039", DbType.String).Value = records(idx).Param039
                _command.Parameters.Add("@Param040", DbType.String).Value = records(idx).Param040
                _command.Parameters.Add("@Param041", DbType.String).Value = records(idx).Param041
                _command.Parameters.Add("@Param042", DbType.String).Value = records(idx).Param042
                _command.Parameters.Add("@Param043", DbType.String).Value = records(idx).Param043
                _command.Parameters.Add("@Param044", DbType.String).Value = records(idx).Param044
                _command.Parameters.Add("@Param045", DbType.String).Value = records(idx).Param045
                _command.Parameters.Add("@Param046", DbType.String).Value = records(idx).Param046
                _command.Parameters.Add("@Param047", DbType.String).Value = records(idx).Param047
                _command.Parameters.Add("@Param048", DbType.String).Value = records(idx).Param048
                _command.Parameters.Add("@Param049", DbType.String).Value = records(idx).Param049
                _command.Parameters.Add("@Param050", DbType.String).Value = records(idx).Param050
                _command.Parameters.Add("@Param051", DbType.String).Value = records(idx).Param051
                _command.Parameters.Add("@Param052", DbType.String).Value = records(idx).Param052
                _command.Parameters.Add("@Param053", DbType.String).Value = records(idx).Param053
                _command.Parameters.Add("@Param054", DbType.String).Value = records(idx).Param054
                _command.Parameters.Add("@Param055", DbType.String).Value = records(idx).Param055
                _command.Parameters.Add("@Param056", DbType.String).Value = records(idx).Param056
                _command.Parameters.Add("@Param057", DbType.String).Value = records(idx).Param057
                _command.Parameters.Add("@Param058", DbType.String).Value = records(idx).Param058
                _command.Parameters.Add("@Param059", DbType.String).Value = records(idx).Param059
                _command.Parameters.Add("@Param060", DbType.String).Value = records(idx).Param060
                _command.Parameters.Add("@Param061", DbType.String).Value = records(idx).Param061
                _command.Parameters.Add("@Param062", DbType.String).Value = records(idx).Param062
                _command.Parameters.Add("@Param063", DbType.String).Value = records(idx).Param063
                _command.Parameters.Add("@Param064", DbType.String).Value = records(idx).Param064
                _command.Parameters.Add("@Param065", DbType.String).Value = records(idx).Param065
                _command.Parameters.Add("@Param066", DbType.String).Value = records(idx).Param066
                _command.Parameters.Add("@Param067", DbType.String).Value = records(idx).Param067
                _command.Parameters.Add("@Param068", DbType.String).Value = records(idx).Param068
                _command.Parameters.Add("@Param069", DbType.String).Value = records(idx).Param069
                _command.Parameters.Add("@Param070", DbType.String).Value = records(idx).Param070
                _command.Parameters.Add("@Param071", DbType.String).Value = records(idx).Param071
                _command.Parameters.Add("@Param072", DbType.String).Value = records(idx).Param072
                _command.Parameters.Add("@Param073", DbType.String).Value = records(idx).Param073
                _command.Parameters.Add("@Param074", DbType.String).Value = records(idx).Param074
                _command.Parameters.Add("@Param075", DbType.String).Value = records(idx).Param075
                _command.Parameters.Add("@Param076", DbType.String).Value = records(idx).Param076
                _command.Parameters.Add("@Param077", DbType.String).Value = records(idx).Param077
                _command.Parameters.Add("@Param078", DbType.String).Value = records(idx).Param078
                _command.Parameters.Add("@Param079", DbType.String).Value = records(idx).Param079
                _command.Parameters.Add("@Param080", DbType.String).Value = records(idx).Param080
                _command.Parameters.Add("@Param081", DbType.String).Value = records(idx).Param081
                _command.Parameters.Add("@Param082", DbType.String).Value = records(idx).Param082
                _command.Parameters.Add("@Param083", DbType.String).Value = records(idx).Param083
                _command.Parameters.Add("@Param084", DbType.String).Value = records(idx).Param084
                _command.Parameters.Add("@Param085", DbType.String).Value = records(idx).Param085
                _command.Parameters.Add("@Param086", DbType.String).Value = records(idx).Param086
                _command.Parameters.Add("@Param087", DbType.String).Value = records(idx).Param087
                _command.Parameters.Add("@Param088", DbType.String).Value = records(idx).Param088
                _command.Parameters.Add("@Param089", DbType.String).Value = records(idx).Param089
                _command.Parameters.Add("@Param090", DbType.String).Value = records(idx).Param090
                _command.Parameters.Add("@Param091", DbType.String).Value = records(idx).Param091
                _command.Parameters.Add("@Param092", DbType.String).Value = records(idx).Param092
                _command.Parameters.Add("@Param093", DbType.String).Value = records(idx).Param093
                _command.Parameters.Add("@Param094", DbType.String).Value = records(idx).Param094
                _command.Parameters.Add("@Param095", DbType.String).Value = records(idx).Param095
                _command.Parameters.Add("@Param096", DbType.String).Value = records(idx).Param096
                _command.Parameters.Add("@Param097", DbType.String).Value = records(idx).Param097
                _command.Parameters.Add("@Param098", DbType.String).Value = records(idx).Param098
                _command.Parameters.Add("@Param099", DbType.String).Value = records(idx).Param099
                _command.Parameters.Add("@Param100", DbType.String).Value = records(idx).Param100
                _command.Parameters.Add("@Param101", DbType.String).Value = records(idx).Param101
                _command.Parameters.Add("@Param102", DbType.String).Value = records(idx).Param102
                _command.Parameters.Add("@Param103", DbType.String).Value = records(idx).Param103
                _command.Parameters.Add("@Param104", DbType.String).Value = records(idx).Param104
                _command.Parameters.Add("@Param105", DbType.String).Value = records(idx).Param105
                _command.Parameters.Add("@Param106", DbType.String).Value = records(idx).Param106
                _command.Parameters.Add("@Param107", DbType.String).Value = records(idx).Param107
                _command.Parameters.Add("@Param108", DbType.String).Value = records(idx).Param108
                _command.Parameters.Add("@Param109", DbType.String).Value = records(idx).Param109
                _command.Parameters.Add("@Param110", DbType.String).Value = records(idx).Param110
                _command.Parameters.Add("@Param111", DbType.String).Value = records(idx).Param111
                _command.Parameters.Add("@Param112", DbType.String).Value = records(idx).Param112
                _command.Parameters.Add("@Param113", DbType.String).Value = records(idx).Param113
                _command.Parameters.Add("@Param114", DbType.String).Value = records(idx).Param114
                _command.Parameters.Add("@Param115", DbType.String).Value = records(idx).Param115
                _command.Parameters.Add("@Param116", DbType.String).Value = records(idx).Param116
                _command.Parameters.Add("@Param117", DbType.String).Value = records(idx).Param117
                _command.Parameters.Add("@Param118", DbType.String).Value = records(idx).Param118
                _command.Parameters.Add("@Param119", DbType.String).Value = records(idx).Param119
                _command.Parameters.Add("@Param120", DbType.String).Value = records(idx).Param120
                _command.Parameters.Add("@Param121", DbType.String).Value = records(idx).Param121
                _command.Parameters.Add("@Param122", DbType.String).Value = records(idx).Param122
                _command.Parameters.Add("@Param123", DbType.String).Value = records(idx).Param123
                _command.Parameters.Add("@Param124", DbType.String).Value = records(idx).Param124
                _command.Parameters.Add("@Param125", DbType.String).Value = records(idx).Param125
                _command.Parameters.Add("@Param126", DbType.String).Value = records(idx).Param126
                _command.Parameters.Add("@Param127", DbType.String).Value = records(idx).Param127
                _command.Parameters.Add("@Param128", DbType.String).Value = records(idx).Param128
                _command.Parameters.Add("@Param129", DbType.String).Value = records(idx).Param129
                _command.Parameters.Add("@Param130", DbType.String).Value = records(idx).Param130
                _command.Parameters.Add("@Param131", DbType.String).Value = records(idx).Param131
                _command.Parameters.Add("@Param132", DbType.String).Value = records(idx).Param132
                _command.Parameters.Add("@Param133", DbType.String).Value = records(idx).Param133
                _command.Parameters.Add("@Param134", DbType.String).Value = records(idx).Param134
                _command.Parameters.Add("@Param135", DbType.String).Value = records(idx).Param135
                _command.Parameters.Add("@Param136", DbType.String).Value = records(idx).Param136
                _command.Parameters.Add("@Param137", DbType.String).Value = records(idx).Param137
                _command.Parameters.Add("@Param138", DbType.String).Value = records(idx).Param138
                _command.Parameters.Add("@Param139", DbType.String).Value = records(idx).Param139
                _command.Parameters.Add("@Param140", DbType.String).Value = records(idx).Param140
                _command.Parameters.Add("@Param141", DbType.String).Value = records(idx).Param141
                _command.Parameters.Add("@Param142", DbType.String).Value = records(idx).Param142
                _command.Parameters.Add("@Param143", DbType.String).Value = records(idx).Param143
                _command.Parameters.Add("@Param144", DbType.String).Value = records(idx).Param144
                _command.Parameters.Add("@Param145", DbType.String).Value = records(idx).Param145
                _command.Parameters.Add("@Param146", DbType.String).Value = records(idx).Param146
                _command.Parameters.Add("@Param147", DbType.String).Value = records(idx).Param147
                _command.Parameters.Add("@Param148", DbType.String).Value = records(idx).Param148
                _command.Parameters.Add("@Param149", DbType.String).Value = records(idx).Param149
                _command.Parameters.Add("@Param150", DbType.String).Value = records(idx).Param150
                _command.Parameters.Add("@Param151", DbType.String).Value = records(idx).Param151
                _command.Parameters.Add("@Param152", DbType.String).Value = records(idx).Param152
                _command.Parameters.Add("@Param153", DbType.String).Value = records(idx).Param153
                ' The text is the same on every pass. Setting it here, after the parameters, makes
                ' sure the shared command runs this INSERT even if it held other SQL before the
                ' call.
                _command.CommandText = sql
                ' ExecuteNonQuery returns the count of rows changed, which is 1 for a successful
                ' single-row insert. Any positive count is folded to 0, so success reads the same
                ' as the early exits. A count of 0 already equals 0 and passes through unchanged.
                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                End If
            Next idx
        Catch ex As SQLiteException
            ' A SQLite failure hands back the exception's ErrorCode as the result. This path
            ' leaves _lastErrorMessage untouched.
            ret = ex.ErrorCode
        Catch ex As Exception
            ' Any other exception stores its message in _lastErrorMessage and returns 10000. That
            ' value separates non-SQLite failures from SQLite error codes.
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try
        ' ret is 0 after a full run, or it holds whatever the Catch that ended the loop assigned.
        InsertDwJyokenRecords = ret
    End Function

    ''' <summary>
    ''' For each record, writes one control row and then calls InsertScadTekkin with the same tblId,
    ''' the record's position, the record itself and the isTable flag. As a result, the control row
    ''' for position idx is already in the table when InsertScadTekkin runs for it.
    ''' </summary>
    Private Function InsertTekkinCtrlRecords(tblId As Integer, records() As ScadTekkinCtrlxStructure, ByVal isTable As Boolean) As Integer
        Dim ret As Integer                           'ﾘﾀｰﾝ値
        Dim idx As Integer                           '配列添字
        Dim tableName As String                      'テーブル名
        Dim sql As String                            'SQL文字列
        ' As in InsertDwJyokenRecords, 0 is the result for the early exits below.
        ret = 0
        tableName = ""
        sql = ""
        ' A Nothing array returns 0 with nothing written. The check comes before UBound for the
        ' same reason as above.
        If records Is Nothing Then
            InsertTekkinCtrlRecords = ret
            Exit Function
        End If
        ' A single-element array (upper bound 0) writes nothing, because element 0 is skipped. A
        ' zero-length array gets past this check, but the loop runs zero times.
        If UBound(records) = 0 Then
            InsertTekkinCtrlRecords = ret
            Exit Function
        End If
        ' True targets TblScadTekkinCtrl and False targets ScadTekkinCtrl. The same flag is passed
        ' on to InsertScadTekkin, so both writes go to the same family of tables.
        If isTable = True Then
            tableName = "TblScadTekkinCtrl"
        Else
            tableName = "ScadTekkinCtrl"
        End If

        ' The four columns are TblID, TableNo, TableName and UseFlag. The placeholders below must
        ' keep the same names.
        sql = "INSERT INTO " + tableName + "("
        sql += "TblID ,"
        sql += "TableNo ,"
        sql += "TableName ,"
        sql += "UseFlag )"

        sql += " VALUES (  "
        sql += "@TblID ,"
        sql += "@TableNo ,"
        sql += "@TableName ,"
        sql += "@UseFlag )"
        ' As above, a single Try covers both the control insert and the InsertScadTekkin call. An
        ' exception from either ends the loop, and control rows from earlier passes are left in
        ' the table.
        Try
            ' The loop stops when InsertScadTekkin returns a nonzero value, so that value reaches
            ' the caller. Otherwise the last record's result is returned unless an exception ends
            ' the loop.
            For idx = 1 To UBound(records)
                ' Cleared on each pass because _command is reused, both for the previous record
                ' and by whatever code runs between passes, so stale parameters must not carry
                ' over.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int32).Value = tblId
                ' TableNo is the array position, not a field of the record. An array with upper
                ' bound 3 produces TableNo 1, 2 and 3 in array order. The same idx is passed to
                ' InsertScadTekkin, which is what links each control row to that call.
                _command.Parameters.Add("@TableNo", DbType.Int32).Value = idx
                ' TableName and UseFlag are both declared as DbType.String, whatever their types
                ' in the structure.
                _command.Parameters.Add("@TableName", DbType.String).Value = records(idx).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = records(idx).UseFlag
                ' CommandText is reassigned on every pass because the InsertScadTekkin call runs
                ' between passes. Whatever text _command holds when that call returns is replaced
                ' before the next control insert.
                _command.CommandText = sql
                ' A positive row count is folded to 0 as in InsertDwJyokenRecords. However, the
                ' next step overwrites ret with InsertScadTekkin's result, so the control insert's
                ' own outcome reaches the caller only when it throws.
                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                End If
                ' This call receives the whole record along with its position. Its return value
                ' now decides whether the loop continues.
                ret = InsertScadTekkin(tblId, idx, records(idx), isTable)
                If ret <> 0 Then
                    Exit For
                End If
            Next idx
        Catch ex As SQLiteException
            ' A SQLite failure from either insert returns the exception's ErrorCode, and
            ' _lastErrorMessage is left untouched.
            ret = ex.ErrorCode
        Catch ex As Exception
            ' Any other exception stores its message in _lastErrorMessage and returns 10000.
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try
        ' ret holds InsertScadTekkin's result from the last pass that ran, 0 when no pass ran, or
        ' the value assigned by a Catch.
        InsertTekkinCtrlRecords = ret
    End Function

End Class
End Namespace
