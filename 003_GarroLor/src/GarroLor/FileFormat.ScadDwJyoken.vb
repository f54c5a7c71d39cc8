' Builds preset parameter records and makes independent copies of them. ScadDwJyokenxStructure's
' constructor takes a Kind code and assigns a kind-specific set of Param fields, all as strings.
' Its Clone copies the whole object by writing it to a memory stream with binary serialization and
' reading it back. ScadTekkinCtrlxStructure pairs a table number, name and flag with eleven
' ScadTekkinxStructure entries, each holding five numeric values. Its Clone copies the object
' memberwise and then clones each entry, so that edits to a copy never reach the original's
' entries.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.IO

Namespace GarroLor
Partial Public Class FileFormat

    Partial Public Class ScadDwJyokenxStructure

        ''' <summary>
        ''' Sets the two common fields first, then assigns defaults only to the Param fields that
        ''' the given Kind uses. The set of fields differs by kind, from Param001 alone for Kind 6
        ''' up to Param001 through Param153 for Kind 210. Every default is a String, numeric ones
        ''' included, so code that reads these fields converts them itself. There is no Case Else. A
        ''' Kind with no branch, such as 2, raises no error and ends with only TblID and ZumenKind
        ''' assigned; every Param keeps the value its declaration gives.
        ''' </summary>
        Public Sub New(Kind As Integer)
            ' TblID starts at 0 whatever the Kind, in the same way that both
            ' ScadTekkinCtrlxStructure constructors start it.
            TblID = 0
            ' The Kind argument is stored unchanged, so the object records which branch produced
            ' its defaults. For example, New ScadDwJyokenxStructure(402) ends with TblID 0,
            ' ZumenKind 402 and Param001 to Param003 all "0".
            ZumenKind = Kind
            ' Each Case matches one exact integer and each value appears once, so the order of the
            ' branches does not affect which one runs.
            Select Case Kind
                Case 1
                    ' Kind 1 fills Param001 to Param040 with "0", except Param011, Param021 and
                    ' Param029, which get "1". Kind 801 below assigns exactly the same forty
                    ' values as separate literals.
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "1"
                    Param012 = "0"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "0"
                    Param021 = "1"
                    Param022 = "0"
                    Param023 = "0"
                    Param024 = "0"
                    Param025 = "0"
                    Param026 = "0"
                    Param027 = "0"
                    Param028 = "0"
                    Param029 = "1"
                    Param030 = "0"
                    Param031 = "0"
                    Param032 = "0"
                    Param033 = "0"
                    Param034 = "0"
                    Param035 = "0"
                    Param036 = "0"
                    Param037 = "0"
                    Param038 = "0"
                    Param039 = "0"
                    Param040 = "0"

                ' Kind 5 assigns only Param001 to Param006, all "0". Param007 onward keep their
                ' declared values.
                Case 5
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"

                ' Kind 6 assigns a single field. This is the smallest non-empty branch.
                Case 6
                    Param001 = "0"

                ' Kind 101 covers Param001 to Param040. The "1" values are Param011, Param024,
                ' Param028 and the run Param033 to Param038. Kind 811 has the same Param033 to
                ' Param038 run but differs elsewhere, so the two branches are not interchangeable.
                Case 101
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "1"
                    Param012 = "0"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "0"
                    Param021 = "0"
                    Param022 = "0"
                    Param023 = "0"
                    Param024 = "1"
                    Param025 = "0"
                    Param026 = "0"
                    Param027 = "0"
                    Param028 = "1"
                    Param029 = "0"
                    Param030 = "0"
                    Param031 = "0"
                    Param032 = "0"
                    Param033 = "1"
                    Param034 = "1"
                    Param035 = "1"
                    Param036 = "1"
                    Param037 = "1"
                    Param038 = "1"
                    Param039 = "0"
                    Param040 = "0"

                ' Kind 102 stops at Param035. Param008 is "2"; Param020, Param022, Param026 and
                ' Param028 are "1"; the rest are "0".
                Case 102
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "2"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "0"
                    Param012 = "0"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "1"
                    Param021 = "0"
                    Param022 = "1"
                    Param023 = "0"
                    Param024 = "0"
                    Param025 = "0"
                    Param026 = "1"
                    Param027 = "0"
                    Param028 = "1"
                    Param029 = "0"
                    Param030 = "0"
                    Param031 = "0"
                    Param032 = "0"
                    Param033 = "0"
                    Param034 = "0"
                    Param035 = "0"

                ' Kind 103 stops at Param036. It uses "2" in Param008, Param009, Param013 and
                ' Param025, and "1" only in Param006.
                Case 103
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "1"
                    Param007 = "0"
                    Param008 = "2"
                    Param009 = "2"
                    Param010 = "0"
                    Param011 = "0"
                    Param012 = "0"
                    Param013 = "2"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "0"
                    Param021 = "0"
                    Param022 = "0"
                    Param023 = "0"
                    Param024 = "0"
                    Param025 = "2"
                    Param026 = "0"
                    Param027 = "0"
                    Param028 = "0"
                    Param029 = "0"
                    Param030 = "0"
                    Param031 = "0"
                    Param032 = "0"
                    Param033 = "0"
                    Param034 = "0"
                    Param035 = "0"
                    Param036 = "0"

                ' Kind 201 covers Param001 to Param131. It mixes "0", "1" and "2" values with
                ' larger numeric strings, starting at Param030, and with the Japanese text in
                ' Param035 to Param042.
                Case 201
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "1"
                    Param005 = "1"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "1"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "0"
                    Param012 = "1"
                    Param013 = "1"
                    Param014 = "0"
                    Param015 = "1"
                    Param016 = "1"
                    Param017 = "1"
                    Param018 = "0"
                    Param019 = "1"
                    Param020 = "1"
                    Param021 = "0"
                    Param022 = "2"
                    Param023 = "0"
                    Param024 = "0"
                    Param025 = "1"
                    Param026 = "0"
                    Param027 = "0"
                    Param028 = "0"
                    Param029 = "0"
                    ' Param030 to Param033 hold "10", "15", "50" and "10". These are the first
                    ' values in this branch above "2".
                    Param030 = "10"
                    Param031 = "15"
                    Param032 = "50"
                    Param033 = "10"
                    Param034 = "1"
                    ' Counted as .NET Chars, each Japanese character here is one Char. For
                    ' example, "捨てコンクリート厚" in Param041 is 9 Chars long.
                    Param035 = "符号" '最大20文字
                    Param036 = "断面" '最大20文字
                    Param037 = "平面" '最大20文字
                    Param038 = "GL" '最大20文字
                    Param039 = "上端筋" '最大20文字
                    Param040 = "下端筋" '最大20文字
                    Param041 = "捨てコンクリート厚" '最大20文字
                    ' The two ASCII spaces inside this value are part of the string and count
                    ' toward its length: 3 + 2 + 1 = 6 Chars.
                    Param042 = "敷砂利  厚"  '最大20文字
                    ' From Param043 onward the branch returns to numeric strings only, through
                    ' Param131.
                    Param043 = "0"
                    Param044 = "1"
                    Param045 = "0"
                    Param046 = "300"
                    Param047 = "9"
                    Param048 = "9"
                    Param049 = "5"
                    Param050 = "1"
                    Param051 = "1"
                    Param052 = "0"
                    Param053 = "0"
                    Param054 = "0"
                    Param055 = "0"
                    Param056 = "0"
                    Param057 = "1"
                    Param058 = "0"
                    Param059 = "0"
                    Param060 = "0"
                    Param061 = "1"
                    Param062 = "1"
                    Param063 = "0"
                    Param064 = "3"
                    Param065 = "17"
                    Param066 = "0"
                    Param067 = "8"
                    Param068 = "6"
                    Param069 = "0"
                    Param070 = "28"
                    Param071 = "6"
                    Param072 = "0"
                    Param073 = "3"
                    Param074 = "17"
                    Param075 = "0"
                    Param076 = "28"
                    Param077 = "6"
                    Param078 = "0"
                    Param079 = "8"
                    Param080 = "6"
                    Param081 = "10"
                    Param082 = "0"
                    Param083 = "0"
                    Param084 = "3"
                    Param085 = "6"
                    Param086 = "3"
                    Param087 = "6"
                    Param088 = "15"
                    Param089 = "3"
                    Param090 = "13"
                    Param091 = "90"
                    Param092 = "5"
                    Param093 = "20"
                    Param094 = "6"
                    Param095 = "19"
                    Param096 = "90"
                    Param097 = "5"
                    Param098 = "0"
                    Param099 = "3"
                    Param100 = "0"
                    Param101 = "0"
                    Param102 = "2"
                    Param103 = "2"
                    Param104 = "0"
                    Param105 = "3"
                    Param106 = "17"
                    Param107 = "0"
                    Param108 = "3"
                    Param109 = "17"
                    Param110 = "0"
                    Param111 = "8"
                    Param112 = "6"
                    Param113 = "0"
                    Param114 = "8"
                    Param115 = "6"
                    Param116 = "0"
                    Param117 = "5"
                    Param118 = "2"
                    Param119 = "0"
                    Param120 = "0"
                    Param121 = "0"
                    Param122 = "1"
                    Param123 = "1"
                    Param124 = "2"
                    Param125 = "1"
                    Param126 = "1"
                    Param127 = "1"
                    Param128 = "0"
                    Param129 = "2"
                    Param130 = "0"
                    Param131 = "0"

                ' Kind 202 covers Param001 to Param147. Text values sit in Param073 to Param088,
                ' with numeric strings on both sides.
                Case 202
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "1"
                    Param012 = "0"
                    Param013 = "0"
                    Param014 = "1"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "1"
                    Param021 = "0"
                    Param022 = "0"
                    Param023 = "0"
                    Param024 = "0"
                    Param025 = "0"
                    Param026 = "0"
                    Param027 = "0"
                    Param028 = "1"
                    Param029 = "0"
                    Param030 = "0"
                    Param031 = "0"
                    Param032 = "0"
                    Param033 = "0"
                    Param034 = "0"
                    Param035 = "0"
                    Param036 = "0"
                    Param037 = "1"
                    Param038 = "0"
                    Param039 = "0"
                    Param040 = "0"
                    Param041 = "0"
                    Param042 = "0"
                    Param043 = "15"
                    Param044 = "4"
                    Param045 = "1"
                    Param046 = "0"
                    Param047 = "0"
                    Param048 = "0"
                    Param049 = "0"
                    Param050 = "0"
                    Param051 = "0"
                    Param052 = "0"
                    Param053 = "5"
                    Param054 = "5"
                    Param055 = "5"
                    Param056 = "10"
                    Param057 = "5"
                    Param058 = "5"
                    Param059 = "1"
                    Param060 = "1"
                    Param061 = "1"
                    Param062 = "1"
                    Param063 = "2"
                    Param064 = "2"
                    Param065 = "1"
                    Param066 = "2"
                    Param067 = "1"
                    Param068 = "1"
                    Param069 = "0"
                    Param070 = "0"
                    Param071 = "0"
                    Param072 = "0"
                    ' Spacing inside these texts is literal. "符 号" and "位 置" contain an ASCII
                    ' space, so any code that compares against them must use the same spacing.
                    Param073 = "階"
                    Param074 = "符 号"
                    Param075 = "位 置"
                    Param076 = "階"
                    Param077 = "断 面"
                    ' "ＢｘＤ" is written in full-width letters, so an ordinal comparison treats it
                    ' as different from the ASCII "BxD".
                    Param078 = "ＢｘＤ"
                    Param079 = "上端筋"
                    Param080 = "下端筋"
                    Param081 = "肋 筋"
                    Param082 = "腹 筋"
                    Param083 = "鉄 骨"
                    ' The remark texts end in the full-width digits "１" to "５". Ordinal
                    ' comparisons and digit parsing treat these differently from ASCII digits.
                    Param084 = "備考１"
                    Param085 = "備考２"
                    Param086 = "備考３"
                    Param087 = "備考４"
                    Param088 = "備考５"
                    Param089 = "0"
                    Param090 = "0"
                    Param091 = "0"
                    Param092 = "0"
                    Param093 = "0"
                    Param094 = "0"
                    Param095 = "0"
                    Param096 = "0"
                    Param097 = "0"
                    Param098 = "0"
                    Param099 = "0"
                    Param100 = "0"
                    Param101 = "0"
                    ' Param102 to Param113 hold the consecutive values "1" to "12". They are
                    ' followed by "0" values and then, from Param125, larger numbers such as
                    ' "200", "100", "50" and "60".
                    Param102 = "1"
                    Param103 = "2"
                    Param104 = "3"
                    Param105 = "4"
                    Param106 = "5"
                    Param107 = "6"
                    Param108 = "7"
                    Param109 = "8"
                    Param110 = "9"
                    Param111 = "10"
                    Param112 = "11"
                    Param113 = "12"
                    Param114 = "0"
                    Param115 = "0"
                    Param116 = "0"
                    Param117 = "0"
                    Param118 = "0"
                    Param119 = "0"
                    Param120 = "0"
                    Param121 = "0"
                    Param122 = "0"
                    Param123 = "1"
                    Param124 = "1"
                    Param125 = "200"
                    Param126 = "100"
                    Param127 = "100"
                    Param128 = "200"
                    Param129 = "100"
                    Param130 = "100"
                    Param131 = "50"
                    Param132 = "60"
                    Param133 = "100"
                    Param134 = "5"
                    Param135 = "5"
                    Param136 = "5"
                    Param137 = "5"
                    Param138 = "200"
                    Param139 = "0"
                    Param140 = "0"
                    Param141 = "0"
                    Param142 = "0"
                    Param143 = "0"
                    Param144 = "1"
                    Param145 = "0"
                    Param146 = "1"
                    Param147 = "0"

                ' Kind 210 is the largest branch, covering Param001 to Param153. It mixes numeric
                ' strings, Japanese text, ASCII text such as "B.PL" and "A.BOLT", and empty
                ' strings.
                Case 210
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "0"
                    Param012 = "0"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "0"
                    Param021 = "2"
                    Param022 = "0"
                    Param023 = "0"
                    Param024 = "0"
                    Param025 = "0"
                    Param026 = "0"
                    Param027 = "0"
                    Param028 = "1"
                    Param029 = "0"
                    Param030 = "0"
                    Param031 = "0"
                    Param032 = "0"
                    Param033 = "0"
                    Param034 = "0"
                    Param035 = "0"
                    Param036 = "0"
                    Param037 = "0"
                    Param038 = "0"
                    Param039 = "0"
                    Param040 = "0"
                    Param041 = "15"
                    Param042 = "2"
                    Param043 = "6"
                    Param044 = "5"
                    Param045 = "7"
                    Param046 = "1"
                    Param047 = "0"
                    Param048 = "0"
                    Param049 = "0"
                    Param050 = "0"
                    Param051 = "10"
                    Param052 = "10"
                    Param053 = "5"
                    Param054 = "5"
                    Param055 = "1"
                    Param056 = "1"
                    Param057 = "1"
                    Param058 = "1"
                    Param059 = "2"
                    Param060 = "2"
                    Param061 = "2"
                    Param062 = "1"
                    Param063 = "2"
                    Param064 = "1"
                    Param065 = "1"
                    Param066 = "1"
                    Param067 = "10"
                    Param068 = "10"
                    ' Param069 and Param070 are empty strings rather than "0". Converting them
                    ' with CInt throws InvalidCastException, while Val returns 0, so any numeric
                    ' reading of this branch must allow for "".
                    Param069 = ""
                    Param070 = ""
                    Param071 = "階"
                    Param072 = "符号"
                    Param073 = "階"
                    Param074 = "断面"
                    Param075 = "柱頭"
                    Param076 = "柱脚"
                    Param077 = "ＢｘＤ"
                    Param078 = "主筋"
                    Param079 = "帯筋"
                    Param080 = "接合部帯筋"
                    Param081 = "鉄骨 X"
                    Param082 = "鉄骨 Y"
                    Param083 = "鉄 骨"
                    Param084 = "X"
                    Param085 = "Y"
                    Param086 = "B.PL"
                    Param087 = "A.BOLT"
                    Param088 = "備考１"
                    Param089 = "備考２"
                    Param090 = "備考３"
                    Param091 = "備考４"
                    Param092 = "備考５"
                    Param093 = ""
                    Param094 = ""
                    Param095 = ""
                    Param096 = ""
                    Param097 = ""
                    Param098 = ""
                    Param099 = ""
                    ' Param100 to Param112 run "1", "2", "3", "5", "6", "7", "*8", "*9", then "10"
                    ' to "14". There is no "4", and two entries carry a leading asterisk, so the
                    ' run cannot be converted to integers as written.
                    Param100 = "1"
                    Param101 = "2"
                    Param102 = "3"
                    Param103 = "5"
                    Param104 = "6"
                    Param105 = "7"
                    Param106 = "*8"
                    Param107 = "*9"
                    Param108 = "10"
                    Param109 = "11"
                    Param110 = "12"
                    Param111 = "13"
                    Param112 = "14"
                    ' Param113 to Param120 are another block of empty strings, as are Param127 to
                    ' Param130 further down.
                    Param113 = ""
                    Param114 = ""
                    Param115 = ""
                    Param116 = ""
                    Param117 = ""
                    Param118 = ""
                    Param119 = ""
                    Param120 = ""
                    Param121 = "5"
                    Param122 = "5"
                    Param123 = "5"
                    Param124 = "5"
                    Param125 = "40"
                    Param126 = "40"
                    Param127 = ""
                    Param128 = ""
                    Param129 = ""
                    Param130 = ""
                    Param131 = "5"
                    Param132 = "5"
                    Param133 = "1"
                    Param134 = "1"
                    Param135 = "1"
                    Param136 = "1"
                    Param137 = "1"
                    Param138 = "1"
                    ' "芯鉄筋" is the only Japanese text in this branch after Param092. Param140 to
                    ' Param153 are numeric strings again, ending in a run of "0".
                    Param139 = "芯鉄筋"
                    Param140 = "4"
                    Param141 = "1"
                    Param142 = "0"
                    Param143 = "1"
                    Param144 = "0"
                    Param145 = "0"
                    Param146 = "0"
                    Param147 = "0"
                    Param148 = "0"
                    Param149 = "0"
                    Param150 = "0"
                    Param151 = "0"
                    Param152 = "0"
                    Param153 = "0"

                ' Kinds 211, 214, 215 and 217 each match a branch but assign nothing in it. They
                ' therefore end exactly like an unlisted kind, with only TblID and ZumenKind set.
                Case 211
                    'Param(001)～()に該当する要素は存在せず

                Case 212
                    ' Kind 212 covers Param001 to Param072. Its Param017 to Param023 values are
                    ' identical to those of Kind 213.
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "1"
                    Param010 = "0"
                    Param011 = "0"
                    Param012 = "1"
                    Param013 = "1"
                    Param014 = "7"
                    Param015 = "1"
                    Param016 = "7"
                    ' These three values use half-width katakana, a different Unicode range from
                    ' full-width katakana. A comparison against a full-width spelling of the same
                    ' word does not match.
                    Param017 = "ｼﾝｸﾞﾙ"
                    Param018 = "ﾀﾞﾌﾞﾙ"
                    Param019 = "ﾁﾄﾞﾘ"
                    Param020 = "外"
                    Param021 = "内"
                    Param022 = "2"
                    Param023 = "1"
                    Param024 = "10"
                    Param025 = "1"
                    Param026 = "2"
                    Param027 = "10"
                    Param028 = "1"
                    Param029 = "2"
                    Param030 = "符 号"
                    Param031 = "断 面"
                    Param032 = "壁 種"
                    Param033 = "壁 厚"
                    Param034 = "縦 筋"
                    Param035 = "横 筋"
                    Param036 = "開　口"
                    Param037 = "補強筋"
                    Param038 = "縦"
                    Param039 = "横"
                    Param040 = "斜"
                    Param041 = "備考１"
                    Param042 = "備考２"
                    Param043 = "備考３"
                    Param044 = "備考４"
                    Param045 = "備考５"
                    ' Param046 to Param056 run from "1" to "11", each one higher than the last.
                    Param046 = "1"
                    Param047 = "2"
                    Param048 = "3"
                    Param049 = "4"
                    Param050 = "5"
                    Param051 = "6"
                    Param052 = "7"
                    Param053 = "8"
                    Param054 = "9"
                    Param055 = "10"
                    Param056 = "11"
                    Param057 = "40"
                    Param058 = "100"
                    Param059 = "2"
                    Param060 = "2"
                    Param061 = "2"
                    Param062 = "2"
                    Param063 = "2"
                    Param064 = "2"
                    Param065 = "2"
                    Param066 = "2"
                    Param067 = "2"
                    Param068 = "2"
                    Param069 = "2"
                    Param070 = "2"
                    Param071 = "1"
                    Param072 = "1"

                ' Kind 213 covers Param001 to Param061. It repeats Kind 212's text values in
                ' Param017 to Param021.
                Case 213
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "1"
                    Param012 = "0"
                    Param013 = "0"
                    Param014 = "1"
                    Param015 = "1"
                    Param016 = "7"
                    Param017 = "ｼﾝｸﾞﾙ"
                    Param018 = "ﾀﾞﾌﾞﾙ"
                    Param019 = "ﾁﾄﾞﾘ"
                    Param020 = "外"
                    Param021 = "内"
                    Param022 = "2"
                    Param023 = "1"
                    Param024 = "下　部"
                    Param025 = "中央部"
                    Param026 = "上　部"
                    Param027 = "10"
                    Param028 = "1"
                    Param029 = "2"
                    Param030 = "10"
                    Param031 = "1"
                    Param032 = "2"
                    Param033 = "符 号"
                    Param034 = "位 置"
                    Param035 = "断 面"
                    Param036 = "壁 厚"
                    Param037 = "縦 筋"
                    Param038 = "横 筋"
                    Param039 = "備考１"
                    Param040 = "備考２"
                    Param041 = "備考３"
                    Param042 = "備考４"
                    Param043 = "備考５"
                    ' Param044 to Param053 run from "1" to "10". They are followed by "40" and
                    ' "100" and then a block of "2" and "1" values.
                    Param044 = "1"
                    Param045 = "2"
                    Param046 = "3"
                    Param047 = "4"
                    Param048 = "5"
                    Param049 = "6"
                    Param050 = "7"
                    Param051 = "8"
                    Param052 = "9"
                    Param053 = "10"
                    Param054 = "40"
                    Param055 = "100"
                    Param056 = "2"
                    Param057 = "2"
                    Param058 = "2"
                    Param059 = "2"
                    Param060 = "1"
                    Param061 = "1"

                Case 214
                    'Param(001)～()に該当する要素は存在せず

                Case 215
                    'Param(001)～()に該当する要素は存在せず

                Case 216
                    ' Kind 216 covers Param001 to Param065. It holds two consecutive numeric runs:
                    ' Param040 to Param050 as "1" to "11", then Param051 to Param063 as "1" to
                    ' "13".
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "1"
                    Param008 = "0"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "0"
                    Param012 = "1"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "1"
                    Param016 = "1"
                    Param017 = "8"
                    ' "φ" is a single Greek letter, one Char long. Like the other text values, it
                    ' is stored as-is.
                    Param018 = "φ"
                    Param019 = "10"
                    Param020 = "1"
                    Param021 = "2"
                    Param022 = "10"
                    Param023 = "1"
                    Param024 = "2"
                    Param025 = "1"
                    Param026 = "基礎符号"
                    Param027 = "位 置"
                    Param028 = "断 面"
                    Param029 = "杭頭部"
                    Param030 = "杭脚部"
                    Param031 = "軸 径"
                    Param032 = "施工径"
                    Param033 = "主 筋"
                    Param034 = "フープ"
                    Param035 = "備考１"
                    Param036 = "備考２"
                    Param037 = "備考３"
                    Param038 = "備考４"
                    Param039 = "備考５"
                    Param040 = "1"
                    Param041 = "2"
                    Param042 = "3"
                    Param043 = "4"
                    Param044 = "5"
                    Param045 = "6"
                    Param046 = "7"
                    Param047 = "8"
                    Param048 = "9"
                    Param049 = "10"
                    Param050 = "11"
                    Param051 = "1"
                    Param052 = "2"
                    Param053 = "3"
                    Param054 = "4"
                    Param055 = "5"
                    Param056 = "6"
                    Param057 = "7"
                    Param058 = "8"
                    Param059 = "9"
                    Param060 = "10"
                    Param061 = "11"
                    Param062 = "12"
                    Param063 = "13"
                    Param064 = "100"
                    Param065 = "2"

                Case 217
                    'Param(001)～()に該当する要素は存在せず

                Case 218
                    ' Kind 218 covers Param001 to Param038. Its last seven fields, Param032 to
                    ' Param038, run from "1" to "7".
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "0"
                    Param010 = "1"
                    Param011 = "0"
                    Param012 = "15"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "1"
                    Param016 = "0"
                    Param017 = "10"
                    Param018 = "10"
                    Param019 = "1"
                    Param020 = "1"
                    Param021 = "2"
                    Param022 = "2"
                    Param023 = "階"
                    Param024 = "符 号"
                    Param025 = "断 面"
                    Param026 = "鉄 骨"
                    Param027 = "備考１"
                    Param028 = "備考２"
                    Param029 = "備考３"
                    Param030 = "備考４"
                    Param031 = "備考５"
                    Param032 = "1"
                    Param033 = "2"
                    Param034 = "3"
                    Param035 = "4"
                    Param036 = "5"
                    Param037 = "6"
                    Param038 = "7"

                Case 219
                    ' Kind 219 covers Param001 to Param029. "1" appears only in Param008,
                    ' Param009, Param011 and Param012.
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "1"
                    Param009 = "1"
                    Param010 = "0"
                    Param011 = "1"
                    Param012 = "1"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "0"
                    Param021 = "0"
                    Param022 = "0"
                    Param023 = "0"
                    Param024 = "0"
                    Param025 = "0"
                    Param026 = "0"
                    Param027 = "0"
                    Param028 = "0"
                    Param029 = "0"

                Case 220
                    ' Kind 220 assigns "0" to every field from Param001 to Param024.
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "0"
                    Param012 = "0"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "0"
                    Param021 = "0"
                    Param022 = "0"
                    Param023 = "0"
                    Param024 = "0"

                ' Kind 400 assigns two fields, both "0".
                Case 400
                    Param001 = "0"
                    Param002 = "0"

                ' Kind 401 covers Param001 to Param027. "1" appears only in Param009 and Param010.
                Case 401
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "1"
                    Param010 = "1"
                    Param011 = "0"
                    Param012 = "0"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "0"
                    Param021 = "0"
                    Param022 = "0"
                    Param023 = "0"
                    Param024 = "0"
                    Param025 = "0"
                    Param026 = "0"
                    Param027 = "0"

                ' Kind 402 assigns three fields, all "0", as in the worked example at the
                ' ZumenKind assignment.
                Case 402
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"

                ' These forty values match Kind 1 value for value. A change meant for both kinds
                ' has to be made in both branches, because neither branch refers to the other.
                Case 801
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "1"
                    Param012 = "0"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "0"
                    Param021 = "1"
                    Param022 = "0"
                    Param023 = "0"
                    Param024 = "0"
                    Param025 = "0"
                    Param026 = "0"
                    Param027 = "0"
                    Param028 = "0"
                    Param029 = "1"
                    Param030 = "0"
                    Param031 = "0"
                    Param032 = "0"
                    Param033 = "0"
                    Param034 = "0"
                    Param035 = "0"
                    Param036 = "0"
                    Param037 = "0"
                    Param038 = "0"
                    Param039 = "0"
                    Param040 = "0"

                ' Kind 811 covers Param001 to Param040. "1" appears in Param013 and in Param033 to
                ' Param038.
                Case 811
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "0"
                    Param006 = "0"
                    Param007 = "0"
                    Param008 = "0"
                    Param009 = "0"
                    Param010 = "0"
                    Param011 = "0"
                    Param012 = "0"
                    Param013 = "1"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "0"
                    Param017 = "0"
                    Param018 = "0"
                    Param019 = "0"
                    Param020 = "0"
                    Param021 = "0"
                    Param022 = "0"
                    Param023 = "0"
                    Param024 = "0"
                    Param025 = "0"
                    Param026 = "0"
                    Param027 = "0"
                    Param028 = "0"
                    Param029 = "0"
                    Param030 = "0"
                    Param031 = "0"
                    Param032 = "0"
                    Param033 = "1"
                    Param034 = "1"
                    Param035 = "1"
                    Param036 = "1"
                    Param037 = "1"
                    Param038 = "1"
                    Param039 = "0"
                    ' Param040 is the only empty string in this branch, while Kinds 1, 101 and 801
                    ' set Param040 to "0". Numeric readers therefore need to accept "" here.
                    Param040 = ""
            End Select
        End Sub

        ''' <summary>
        ''' コピーの作成
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>外部への複製をつくる</remarks>
        Public Function Clone() As ScadDwJyokenxStructure
            ' The Using block disposes the MemoryStream at End Using, including when Serialize or
            ' Deserialize throws.
            Using ms As New System.IO.MemoryStream()
                ' BinaryFormatter copies the entire object graph, so every field and every object
                ' reachable from it comes back as a new instance. This requires the type and
                ' everything it references to be marked Serializable; otherwise Serialize throws a
                ' SerializationException.
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                ' After Serialize, the stream position sits at the end of the written bytes.
                bf.Serialize(ms, Me)

                ' The stream is rewound so that Deserialize reads from the first byte. Without
                ' this step it would start at the end of the stream and throw.
                ms.Position = 0
                ' The stream holds only the object written just above, so the deserialized result
                ' has Me's runtime type and the DirectCast succeeds.
                Return DirectCast(bf.Deserialize(ms), ScadDwJyokenxStructure)
            End Using
        End Function

    End Class

    '鉄筋設定テーブル
    <Serializable()> _
    Public Class ScadTekkinCtrlxStructure

        ''' <summary>
        ''' Every field ends with a value. Numbers start at 0, strings start at "", and each of the
        ''' eleven entries is built with ScadTekkinxStructure's parameterless constructor, so all
        ''' five values in each entry are 0 and none of the entries is Nothing.
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableNo = 0
            TableName = ""
            UseFlag = ""

            ' Each field gets its own instance. If one instance were shared, an edit made through
            ' one field would show up in all of them.
            Rebar10 = New ScadTekkinxStructure()
            Rebar13 = New ScadTekkinxStructure()
            Rebar16 = New ScadTekkinxStructure()
            Rebar19 = New ScadTekkinxStructure()
            Rebar22 = New ScadTekkinxStructure()
            Rebar25 = New ScadTekkinxStructure()
            Rebar29 = New ScadTekkinxStructure()
            Rebar32 = New ScadTekkinxStructure()
            Rebar35 = New ScadTekkinxStructure()
            Rebar38 = New ScadTekkinxStructure()
            Rebar41 = New ScadTekkinxStructure()
        End Sub

        ''' <summary>
        ''' The caller sets the table number, name and flag. TblID is always forced to 0, and the
        ''' eleven entries receive fixed preset values that do not depend on the arguments.
        ''' </summary>
        Public Sub New(No As Integer, TblName As String, UseFlg As String)
            '初期値設定
            TblID = 0
            ' No argument is validated, so a Nothing TblName or UseFlg is stored as Nothing.
            TableNo = No
            TableName = TblName
            UseFlag = UseFlg
            ' The arguments go to MarkNo, OutSize, InSize, MoveDist and CircleNum in that order.
            ' For example, this line gives MarkNo 1, OutSize 0.6, InSize 0, MoveDist 0 and
            ' CircleNum 8. Only Rebar10 and Rebar19 get a non-zero CircleNum, and OutSize is 1.2
            ' for every entry except Rebar10.
            Rebar10 = New ScadTekkinxStructure(1, 0.6#, 0, 0, 8)
            Rebar13 = New ScadTekkinxStructure(2, 1.2#, 0, 0, 0)
            Rebar16 = New ScadTekkinxStructure(3, 1.2#, 0, 0, 0)
            Rebar19 = New ScadTekkinxStructure(4, 1.2#, 0, 0, 8)
            Rebar22 = New ScadTekkinxStructure(5, 1.2#, 0, 0, 0)
            ' InSize is non-zero only for Rebar25 (0.3), Rebar32 (0.6), Rebar35 (0.8), Rebar38
            ' (0.3) and Rebar41 (0.6). MoveDist is 0 in all eleven entries.
            Rebar25 = New ScadTekkinxStructure(6, 1.2#, 0.3, 0, 0)
            Rebar29 = New ScadTekkinxStructure(7, 1.2#, 0, 0, 0)
            Rebar32 = New ScadTekkinxStructure(8, 1.2#, 0.6, 0, 0)
            ' MarkNo runs from 1 to 8 through Rebar32, then Rebar35, Rebar38 and Rebar41 take 29,
            ' 9 and 26. MarkNo therefore does not follow field order and cannot be derived from an
            ' entry's position.
            Rebar35 = New ScadTekkinxStructure(29, 1.2#, 0.8, 0, 0)
            Rebar38 = New ScadTekkinxStructure(9, 1.2#, 0.3, 0, 0)
            Rebar41 = New ScadTekkinxStructure(26, 1.2#, 0.6, 0, 0)
        End Sub

        ''' <summary>
        ''' Both constructors set TblID to 0, and neither takes it as an argument. Only a later
        ''' assignment gives it another value.
        ''' </summary>
        Public TblID As Integer    '2015.05.26 PostgreSQL化対応
        Public TableNo As Integer
        ''' <summary>
        ''' After the parameterless constructor, TableName and UseFlag are "" rather than Nothing.
        ''' String members can then be called on them without a NullReferenceException.
        ''' </summary>
        Public TableName As String
        Public UseFlag As String

        ''' <summary>
        ''' The eleven entries are public fields. Both constructors fill all of them, but other code
        ''' may assign Nothing later, and Clone keeps that Nothing in the copy.
        ''' </summary>
        Public Rebar10 As ScadTekkinxStructure
        Public Rebar13 As ScadTekkinxStructure
        Public Rebar16 As ScadTekkinxStructure
        Public Rebar19 As ScadTekkinxStructure
        Public Rebar22 As ScadTekkinxStructure
        Public Rebar25 As ScadTekkinxStructure
        Public Rebar29 As ScadTekkinxStructure
        Public Rebar32 As ScadTekkinxStructure
        Public Rebar35 As ScadTekkinxStructure
        Public Rebar38 As ScadTekkinxStructure
        Public Rebar41 As ScadTekkinxStructure

        ''' <summary>
        ''' コピーの作成
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>外部への複製をつくる</remarks>
        Public Function Clone() As ScadTekkinCtrlxStructure
            ' MemberwiseClone copies TblID, TableNo, TableName, UseFlag and the eleven references
            ' unchanged. Sharing the strings is harmless because .NET strings are immutable, but
            ' the entry references still point at the original's objects until they are replaced
            ' below.
            Dim copy As ScadTekkinCtrlxStructure = DirectCast(Me.MemberwiseClone(), ScadTekkinCtrlxStructure)
            ' Each entry is replaced with its own copy. Any further ScadTekkinxStructure field
            ' added to this class needs a matching line here; otherwise the copy and the original
            ' share that entry.
            copy.Rebar10 = CloneRebar(Rebar10)
            copy.Rebar13 = CloneRebar(Rebar13)
            copy.Rebar16 = CloneRebar(Rebar16)
            copy.Rebar19 = CloneRebar(Rebar19)
            copy.Rebar22 = CloneRebar(Rebar22)
            copy.Rebar25 = CloneRebar(Rebar25)
            copy.Rebar29 = CloneRebar(Rebar29)
            copy.Rebar32 = CloneRebar(Rebar32)
            copy.Rebar35 = CloneRebar(Rebar35)
            copy.Rebar38 = CloneRebar(Rebar38)
            copy.Rebar41 = CloneRebar(Rebar41)
            Return copy
        End Function

        ''' <summary>
        ''' Calling src.Clone() directly on a Nothing entry would throw a NullReferenceException.
        ''' This helper returns Nothing instead, so a copy keeps exactly the same empty entries as
        ''' its source.
        ''' </summary>
        Private Shared Function CloneRebar(src As ScadTekkinxStructure) As ScadTekkinxStructure
            If src Is Nothing Then Return Nothing
            Return src.Clone()
        End Function
    End Class

    '鉄筋データ
    <Serializable()> _
    Public Class ScadTekkinxStructure

        ''' <summary>
        ''' All five values start at 0, giving the same state as the entries built by
        ''' ScadTekkinCtrlxStructure's parameterless constructor.
        ''' </summary>
        Public Sub New()
            MarkNo = 0
            OutSize = 0
            InSize = 0
            MoveDist = 0
            CircleNum = 0
        End Sub

        ''' <summary>
        ''' The arguments are stored in order with no range check, so zero or negative values pass
        ''' through unchanged.
        ''' </summary>
        Public Sub New(Mno As Integer, SizeO As Double, SizeI As Double, Dist As Double, CirNum As Integer)
            MarkNo = Mno
            OutSize = SizeO
            InSize = SizeI
            MoveDist = Dist
            CircleNum = CirNum
        End Sub

        ''' <summary>
        ''' All five fields are value types (Integer or Double). This lets Clone below produce a
        ''' fully independent copy with MemberwiseClone alone.
        ''' </summary>
        Public MarkNo As Integer
        Public OutSize As Double
        Public InSize As Double
        Public MoveDist As Double
        Public CircleNum As Integer

        ''' <summary>
        ''' コピーの作成
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>外部への複製をつくる</remarks>
        Public Function Clone() As ScadTekkinxStructure
            ' MemberwiseClone copies the five values, and there is no reference field to share, so
            ' no deeper copying is needed. ScadTekkinCtrlxStructure.Clone relies on this to
            ' separate each entry from the original.
            Return DirectCast(Me.MemberwiseClone(), ScadTekkinxStructure)
        End Function
    End Class
End Class
End Namespace
