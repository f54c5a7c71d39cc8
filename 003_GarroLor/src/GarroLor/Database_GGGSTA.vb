' Writes member records from a 1-based array into the SQLite database, where slot 0 of each input
' array is skipped. One routine looks up the stored GGGSTA row that matches each record's Fugo,
' KIND and Bkai/Tkai range and passes the old and new values to AppendBeamHistory. It then stores
' the collected entries with one WriteHISTORYINFO call. The other routine maps a kind index to a
' kind code, calls CreateStructureTable, and inserts each record through the class's shared
' _command with a parameterised INSERT. That statement's columns depend on the table and on
' DevelopmentFlag settings. Both routines open and close the connection themselves only when
' AutoAccess is set, and both use 0 for success and 10000 for nothing found or written.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCREC
Imports System.Runtime.InteropServices
Imports SCLIB

Namespace GarroLor
Partial Public Class Database

    '機能：柱通芯記号ﾃﾞｰﾀの追加
    '引数：tableName     取得するﾚｺｰﾄﾞｶｲ(null_：全て取得)
    '　　　structures  追加する構造体のデータ
    '　　　　　　FileFormat.GGGSTAxStructure
    '返値：0      : 正常追加
    '　　：0以外  : 追加失敗

    Private Function SaveStructuresWithHistory(ByVal tableName As String,
                    ByVal structures() As FileFormat.GGGSTAxStructure) As Integer

        ' The history buffer starts with one slot and is passed to AppendBeamHistory together with
        ' historyCount on every item; whatever that call leaves in it is what WriteHISTORYINFO
        ' receives after the loop.
        Dim history As FileFormat.HISTORYINFOxStructure() = New FileFormat.HISTORYINFOxStructure(0) {}
        Dim existing() As FileFormat.GGGSTAxStructure

        'データチェック
        If structures Is Nothing OrElse UBound(structures) < 1 Then Return 0

        ' existing gets two slots because the code below reads and clears only existing(1),
        ' following the same 1-based convention as the input array; slot 0 is never used here.
        existing = New FileFormat.GGGSTAxStructure(1) {}

        ' In AutoAccess mode the connection is held only around the record count and is closed
        ' again before the loop, so the lookups, AppendBeamHistory and WriteHISTORYINFO run
        ' without this method holding it open.
        If AutoAccess Then Open()
        Dim recordCount As Integer '件数(0件の時、セットによりnothingとなる)

        '１次処理
        recordCount = GetRecordNumber(tableName, "")

        ' The count is taken on tableName, but the per-item lookup below always queries GGGSTA;
        ' when the count is below 1 no lookup runs for any item, and every record is compared
        ' against nothing.
        If AutoAccess Then Close()

        ' The upper bound is read once, so the loop covers items 1 through the last index and
        ' never item 0.
        Dim upperBound As Integer = UBound(structures)
        ' historyCount starts at 1, not 0; the checks after the loop treat any value above 1 as at
        ' least one history entry collected.
        Dim historyCount As Integer = 1
        ' Starting at 0 lets the first item pass the result check below even when no lookup is
        ' made for it.
        Dim result As Integer = 0
        ' One timestamp, formatted once with the current culture's default date format, is shared
        ' by every history entry produced in this call.
        Dim timestamp As String = System.DateTime.Now.ToString
        Dim sql As String

        For index = 1 To upperBound

            '2009/06/01追加
            If recordCount < 1 Then
                ' With no stored rows the item is treated as new, and result keeps whatever value
                ' the previous item left, which then decides whether this item reaches
                ' AppendBeamHistory.
                existing(1) = Nothing
            Else
                ' Fugo and KIND are embedded as literals with each single quote doubled, so a mark
                ' C'1 becomes 'C''1'. The two numbers go in unquoted. Example: BlockNumber 2 and
                ' SegmentNumber 5 select stored rows with Bkai 2 or more and Tkai 5 or less, i.e.
                ' rows whose range lies inside 2..5.
                sql = "SELECT * FROM GGGSTA" &
                       " WHERE Fugo='" & structures(index).Fugo.Replace("'", "''") & "'" &
                       " AND KIND='" & structures(index).KIND.Replace("'", "''") & "'" &
                       " And Bkai>=" & structures(index).BlockNumber & " And Tkai<=" & structures(index).SegmentNumber
                ' The code below uses only existing(1), so when several stored rows match the
                ' range, only the record in that slot is compared with the new item.
                result = ReadGGGSTA(0, existing, sql)

                If result = 10000 Then     'レコードなしの時
                    ' Clearing the slot matters because existing is reused for every item; without
                    ' it, a row found for an earlier item would be passed as the old value of this
                    ' one.
                    existing(1) = Nothing
                End If
            End If

            ' Any other ReadGGGSTA code skips this item, and that code stays in result until the
            ' next lookup or AppendBeamHistory call replaces it.
            If result = 0 Or result = 10000 Then

                ' The table name is fixed to "GGGSTA" whatever tableName is. The old row (possibly
                ' Nothing), the new item, the shared buffer and historyCount go in together with
                ' seven zero arguments. The return value overwrites result and so gates the next
                ' item when no lookup runs for it.
                result = AppendBeamHistory("GGGSTA", timestamp, existing(1), structures(index), history, historyCount, 0, 0, 0, 0, 0, 0, 0)
            End If


        Next index

        ' All collected entries are written in one call, and only when historyCount has moved past
        ' 1; that call's code becomes the method's result.
        If historyCount > 1 Then
            result = WriteHISTORYINFO(history)
        End If

        If historyCount < 2 Then
            ' Forcing 10000 when nothing was collected means a non-empty input that yields no
            ' history returns 10000, while a Nothing input, or one whose upper bound is below 1,
            ' returns 0 at the start.
            result = 10000
        End If

        ' The returned code is always the last one assigned after the loop, either
        ' WriteHISTORYINFO's result or 10000; codes from individual items are never returned.
        Return result

    End Function


    '機能：柱、梁形状の削除　記号に対する形鋼のみ　RC,SRCは柱図削除する必要あり
    '引数：kindIndex     指定削除KIND　null_(or len=0) : 全て削除
    '                        1_(or len=1) : GGG 柱
    '                        2_(or len=1) : CGG 鋼管柱
    '                        3_(or len=1) : FGG 梁
    '                        4_(or len=1) : CFG 鋼管梁
    '返値：0      : 正常追加
    '　　：0以外  : 追加失敗

    Private Function InsertStructures(ByVal kindIndex As Integer,
                     ByVal tableName As String,
                     ByVal structures() As FileFormat.GGGSTAxStructure) As Integer

        ' kindno starts empty, so a kindIndex outside 0..4 leaves it empty for both code sets.
        Dim recordId As Integer, kindno As String = String.Empty
        Dim i As Integer
        Dim result As Integer

        result = 0
        ' The comparison is exact, so any table name other than "GGGSTA" takes the second code
        ' set. Example: kindIndex 3 gives FGG on GGGSTA and FBB on any other table, and 0 gives an
        ' empty code.
        If tableName = "GGGSTA" Then
            If kindIndex = 0 Then
                kindno = ""
            ElseIf kindIndex = 1 Then
                kindno = "GGG"
            ElseIf kindIndex = 2 Then
                kindno = "CGG"
            ElseIf kindIndex = 3 Then
                kindno = "FGG"
            ElseIf kindIndex = 4 Then
                kindno = "CFG"
            End If
        Else
            If kindIndex = 0 Then
                kindno = ""
            ElseIf kindIndex = 1 Then
                kindno = "BBB"
            ElseIf kindIndex = 2 Then
                kindno = "CBB"
            ElseIf kindIndex = 3 Then
                kindno = "FBB"
            ElseIf kindIndex = 4 Then
                kindno = "CFB"
            End If
        End If

        ' In AutoAccess mode the connection stays open from here through table preparation and
        ' every insert, and it is closed only after the error handling.
        If AutoAccess Then Open()

        ' CreateStructureTable receives the resolved kind code and runs before the empty-input
        ' check, so it is called even when nothing will be inserted afterwards.
        CreateStructureTable(tableName, kindno)

        'データチェック
        If structures Is Nothing OrElse UBound(structures) < 1 Then

            ' Empty input closes the connection and returns 0 without calling UpdateJobInfo or
            ' WriteArrays.
            If AutoAccess Then Close()

            Return result
        End If

        ' The column list and the VALUES list are built in two passes that must match one for one
        ' in order and in their conditional branches. Each placeholder also needs a parameter
        ' bound in the loop. A column added to one pass but not the other leaves SQLite with a
        ' column count that differs from the value count.
        Dim ijoin As String = "INSERT INTO " & tableName & "("

        ijoin += "ID,"
        ' Only GGGSTA carries the Bkai and Tkai columns; other tables get neither these columns,
        ' their placeholders nor their parameters.
        If tableName = "GGGSTA" Then
            ijoin += "Bkai,"      'Bkai
            ijoin += "Tkai,"      'Tkai
        End If
        ijoin += "Fugo,"      'Fugo
        ijoin += "KIND,"      'KIND
        ijoin += "ST,"        'ST
        ijoin += "TypeRC,"       'TypeRC
        ijoin += "LBB,"       'LBB
        ijoin += "LDD,"       'LDD
        ijoin += "CBB,"       'CBB
        ijoin += "CDD,"       'CDD
        ijoin += "RBB,"       'RBB
        ijoin += "RDD,"       'RDD
        ijoin += "LLLRC,"       'LLLRC
        ijoin += "RLLRC,"       'RLLRC
        ijoin += "LTEK_FKEI,"       'LTEK.FKEI
        ijoin += "LTEK_HKEI,"       'LTEK.HKEI
        ijoin += "LTEK_u1futo,"       'LTEK.u1futo
        ijoin += "LTEK_u1hoso,"       'LTEK.u1hoso
        ijoin += "LTEK_u2futo,"       'LTEK.u2futo
        ijoin += "LTEK_u2hoso,"       'LTEK.u2hoso
        ijoin += "LTEK_u3futo,"       'LTEK.u3futo
        ijoin += "LTEK_u3hoso,"       'LTEK.u3hoso
        ijoin += "LTEK_d1futo,"       'LTEK.d1futo
        ijoin += "LTEK_d1hoso,"       'LTEK.d1hoso
        ijoin += "LTEK_d2futo,"       'LTEK.d2futo
        ijoin += "LTEK_d2hoso,"       'LTEK.d2hoso
        ijoin += "LTEK_d3futo,"       'LTEK.d3futo
        ijoin += "LTEK_d3hoso,"       'LTEK.d3hoso
        ijoin += "CTEK_FKEI,"       'CTEK.FKEI
        ijoin += "CTEK_HKEI,"       'CTEK.HKEI
        ijoin += "CTEK_u1futo,"       'CTEK.u1futo
        ijoin += "CTEK_u1hoso,"       'CTEK.u1hoso
        ijoin += "CTEK_u2futo,"       'CTEK.u2futo
        ijoin += "CTEK_u2hoso,"       'CTEK.u2hoso
        ijoin += "CTEK_u3futo,"       'CTEK.u3futo
        ijoin += "CTEK_u3hoso,"       'CTEK.u3hoso
        ijoin += "CTEK_d1futo,"       'CTEK.d1futo
        ijoin += "CTEK_d1hoso,"       'CTEK.d1hoso
        ijoin += "CTEK_d2futo,"       'CTEK.d2futo
        ijoin += "CTEK_d2hoso,"       'CTEK.d2hoso
        ijoin += "CTEK_d3futo,"       'CTEK.d3futo
        ijoin += "CTEK_d3hoso,"       'CTEK.d3hoso
        ijoin += "RTEK_FKEI,"       'RTEK.FKEI
        ijoin += "RTEK_HKEI,"       'RTEK.HKEI
        ijoin += "RTEK_u1futo,"       'RTEK.u1futo
        ijoin += "RTEK_u1hoso,"       'RTEK.u1hoso
        ijoin += "RTEK_u2futo,"       'RTEK.u2futo
        ijoin += "RTEK_u2hoso,"       'RTEK.u2hoso
        ijoin += "RTEK_u3futo,"       'RTEK.u3futo
        ijoin += "RTEK_u3hoso,"       'RTEK.u3hoso
        ijoin += "RTEK_d1futo,"       'RTEK.d1futo
        ijoin += "RTEK_d1hoso,"       'RTEK.d1hoso
        ijoin += "RTEK_d2futo,"       'RTEK.d2futo
        ijoin += "RTEK_d2hoso,"       'RTEK.d2hoso
        ijoin += "RTEK_d3futo,"       'RTEK.d3futo
        ijoin += "RTEK_d3hoso,"       'RTEK.d3hoso
        ijoin += "LSTP_KEI,"       'LSTP.KEI
        ijoin += "LSTP_NUM,"       'LSTP.NUM
        ijoin += "LSTP_TYPS,"       'LSTP.TYPS
        ijoin += "LSTP_PIT,"       'LSTP.PIT
        ijoin += "CSTP_KEI,"       'CSTP.KEI
        ijoin += "CSTP_NUM,"       'CSTP.NUM
        ijoin += "CSTP_TYPS,"       'CSTP.TYPS
        ijoin += "CSTP_PIT,"       'CSTP.PIT
        ijoin += "RSTP_KEI,"       'RSTP.KEI
        ijoin += "RSTP_NUM,"       'RSTP.NUM
        ijoin += "RSTP_TYPS,"       'RSTP.TYPS
        ijoin += "RSTP_PIT,"       'RSTP.PIT
        ijoin += "HARD,"      'HARD
        ijoin += "HARK,"      'HARK
        ijoin += "STRS,"      'STRS
        ijoin += "SCUTOFF,"   'SCUTOFF
        ijoin += "ECUTOFF,"   'ECUTOFF
        ijoin += "TypeS,"     'TypeS
        ijoin += "LShape_KEI,"       'LShape.KEI
        ijoin += "LShape_HH,"       'LShape.HH
        ijoin += "LShape_BB,"       'LShape.BB
        ijoin += "LShape_TW,"       'LShape.TW
        ijoin += "LShape_TF,"       'LShape.TF
        ijoin += "LShape_RR,"       'LShape.RR
        ijoin += "LShape_MM,"       'LShape.MM
        ijoin += "CShape_KEI,"       'CShape.KEI
        ijoin += "CShape_HH,"       'CShape.HH
        ijoin += "CShape_BB,"       'CShape.BB
        ijoin += "CShape_TW,"       'CShape.TW
        ijoin += "CShape_TF,"       'CShape.TF
        ijoin += "CShape_RR,"       'CShape.RR
        ijoin += "CShape_MM,"       'CShape.MM
        ijoin += "RShape_KEI,"       'RShape.KEI
        ijoin += "RShape_HH,"       'RShape.HH
        ijoin += "RShape_BB,"       'RShape.BB
        ijoin += "RShape_TW,"       'RShape.TW
        ijoin += "RShape_TF,"       'RShape.TF
        ijoin += "RShape_RR,"       'RShape.RR
        ijoin += "RShape_MM,"       'RShape.MM
        ijoin += "LLLS,"      'LLLS
        ijoin += "RLLS,"      'RLLS
        ijoin += "LKbr_e1,"    'LKbr.e1
        ijoin += "LKbr_e2,"     'LKbr.e2
        ijoin += "CKbr_e1,"    'CKbr.e1
        ijoin += "CKbr_e2,"     'CKbr.e2
        ijoin += "RKbr_e1,"    'RKbr.e1
        ijoin += "RKbr_e2,"     'RKbr.e2
        ' The tail closes the column list. GGGSTA ends with ActiveFlag, plus JGFugo when
        ' ColGirJointSTA is on. Every other table always has ActiveFlag and SRot, plus JBFugo when
        ' BeamConSpecSTA is on. The closing parenthesis sits on whichever column is last in the
        ' chosen branch.
        If tableName = "GGGSTA" Then
            If BasicTool.DevelopmentFlag.ColGirJointSTA Then
                ijoin += "ActiveFlag,"   'ACTIVE FLAG 2007/08/02
                ijoin += "JGFugo)"    'TK-041-0004(2006/10/02)
            Else
                ijoin += "ActiveFlag)"   'ACTIVE FLAG 2007/08/02
            End If
        Else
            If BasicTool.DevelopmentFlag.BeamConSpecSTA Then
                ijoin += "ActiveFlag,"   'ACTIVE FLAG 2007/08/02
                ijoin += "SRot,"  '20170317
                ijoin += "JBFugo)"  '20170317
            Else
                ijoin += "ActiveFlag,"   'ACTIVE FLAG 2007/08/02
                ijoin += "SRot)"  '20170317
            End If
        End If

        ' The placeholders that follow mirror the column list name for name, so any reordering
        ' above must be repeated here.
        ijoin += " VALUES (  "
        ijoin += "@ID,"
        If tableName = "GGGSTA" Then
            ijoin += "@Bkai,"      'Bkai
            ijoin += "@Tkai,"      'Tkai
        End If
        ijoin += "@Fugo,"      'Fugo
        ijoin += "@KIND,"      'KIND
        ijoin += "@ST,"        'ST
        ijoin += "@TypeRC,"       'TypeRC
        ijoin += "@LBB,"       'LBB
        ijoin += "@LDD,"       'LDD
        ijoin += "@CBB,"       'CBB
        ijoin += "@CDD,"       'CDD
        ijoin += "@RBB,"       'RBB
        ijoin += "@RDD,"       'RDD
        ijoin += "@LLLRC,"       'LLLRC
        ijoin += "@RLLRC,"       'RLLRC
        ijoin += "@LTEK_FKEI,"       'LTEK.FKEI
        ijoin += "@LTEK_HKEI,"       'LTEK.HKEI
        ijoin += "@LTEK_u1futo,"       'LTEK.u1futo
        ijoin += "@LTEK_u1hoso,"       'LTEK.u1hoso
        ijoin += "@LTEK_u2futo,"       'LTEK.u2futo
        ijoin += "@LTEK_u2hoso,"       'LTEK.u2hoso
        ijoin += "@LTEK_u3futo,"       'LTEK.u3futo
        ijoin += "@LTEK_u3hoso,"       'LTEK.u3hoso
        ijoin += "@LTEK_d1futo,"       'LTEK.d1futo
        ijoin += "@LTEK_d1hoso,"       'LTEK.d1hoso
        ijoin += "@LTEK_d2futo,"       'LTEK.d2futo
        ijoin += "@LTEK_d2hoso,"       'LTEK.d2hoso
        ijoin += "@LTEK_d3futo,"       'LTEK.d3futo
        ijoin += "@LTEK_d3hoso,"       'LTEK.d3hoso
        ijoin += "@CTEK_FKEI,"       'CTEK.FKEI
        ijoin += "@CTEK_HKEI,"       'CTEK.HKEI
        ijoin += "@CTEK_u1futo,"       'CTEK.u1futo
        ijoin += "@CTEK_u1hoso,"       'CTEK.u1hoso
        ijoin += "@CTEK_u2futo,"       'CTEK.u2futo
        ijoin += "@CTEK_u2hoso,"       'CTEK.u2hoso
        ijoin += "@CTEK_u3futo,"       'CTEK.u3futo
        ijoin += "@CTEK_u3hoso,"       'CTEK.u3hoso
        ijoin += "@CTEK_d1futo,"       'CTEK.d1futo
        ijoin += "@CTEK_d1hoso,"       'CTEK.d1hoso
        ijoin += "@CTEK_d2futo,"       'CTEK.d2futo
        ijoin += "@CTEK_d2hoso,"       'CTEK.d2hoso
        ijoin += "@CTEK_d3futo,"       'CTEK.d3futo
        ijoin += "@CTEK_d3hoso,"       'CTEK.d3hoso
        ijoin += "@RTEK_FKEI,"       'RTEK.FKEI
        ijoin += "@RTEK_HKEI,"       'RTEK.HKEI
        ijoin += "@RTEK_u1futo,"       'RTEK.u1futo
        ijoin += "@RTEK_u1hoso,"       'RTEK.u1hoso
        ijoin += "@RTEK_u2futo,"       'RTEK.u2futo
        ijoin += "@RTEK_u2hoso,"       'RTEK.u2hoso
        ijoin += "@RTEK_u3futo,"       'RTEK.u3futo
        ijoin += "@RTEK_u3hoso,"       'RTEK.u3hoso
        ijoin += "@RTEK_d1futo,"       'RTEK.d1futo
        ijoin += "@RTEK_d1hoso,"       'RTEK.d1hoso
        ijoin += "@RTEK_d2futo,"       'RTEK.d2futo
        ijoin += "@RTEK_d2hoso,"       'RTEK.d2hoso
        ijoin += "@RTEK_d3futo,"       'RTEK.d3futo
        ijoin += "@RTEK_d3hoso,"       'RTEK.d3hoso
        ijoin += "@LSTP_KEI,"       'LSTP.KEI
        ijoin += "@LSTP_NUM,"       'LSTP.NUM
        ijoin += "@LSTP_TYPS,"       'LSTP.TYPS
        ijoin += "@LSTP_PIT,"       'LSTP.PIT
        ijoin += "@CSTP_KEI,"       'CSTP.KEI
        ijoin += "@CSTP_NUM,"       'CSTP.NUM
        ijoin += "@CSTP_TYPS,"       'CSTP.TYPS
        ijoin += "@CSTP_PIT,"       'CSTP.PIT
        ijoin += "@RSTP_KEI,"       'RSTP.KEI
        ijoin += "@RSTP_NUM,"       'RSTP.NUM
        ijoin += "@RSTP_TYPS,"       'RSTP.TYPS
        ijoin += "@RSTP_PIT,"       'RSTP.PIT
        ijoin += "@HARD,"      'HARD
        ijoin += "@HARK,"      'HARK
        ijoin += "@STRS,"      'STRS
        ijoin += "@SCUTOFF,"    'SCUTOFF
        ijoin += "@ECUTOFF,"    'ECUTOFF
        ijoin += "@TypeS,"      'TypeS
        ijoin += "@LShape_KEI,"       'LShape.KEI
        ijoin += "@LShape_HH,"       'LShape.HH
        ijoin += "@LShape_BB,"       'LShape.BB
        ijoin += "@LShape_TW,"       'LShape.TW
        ijoin += "@LShape_TF,"       'LShape.TF
        ijoin += "@LShape_RR,"       'LShape.RR
        ijoin += "@LShape_MM,"       'LShape.MM
        ijoin += "@CShape_KEI,"       'CShape.KEI
        ijoin += "@CShape_HH,"       'CShape.HH
        ijoin += "@CShape_BB,"       'CShape.BB
        ijoin += "@CShape_TW,"       'CShape.TW
        ijoin += "@CShape_TF,"       'CShape.TF
        ijoin += "@CShape_RR,"       'CShape.RR
        ijoin += "@CShape_MM,"       'CShape.MM
        ijoin += "@RShape_KEI,"       'RShape.KEI
        ijoin += "@RShape_HH,"       'RShape.HH
        ijoin += "@RShape_BB,"       'RShape.BB
        ijoin += "@RShape_TW,"       'RShape.TW
        ijoin += "@RShape_TF,"       'RShape.TF
        ijoin += "@RShape_RR,"       'RShape.RR
        ijoin += "@RShape_MM,"       'RShape.MM
        ijoin += "@LLLS,"      'LLLS
        ijoin += "@RLLS,"      'RLLS
        ijoin += "@LKbr_e1,"    'LKbr.e1
        ijoin += "@LKbr_e2,"     'LKbr.e2
        ijoin += "@CKbr_e1,"    'CKbr.e1
        ijoin += "@CKbr_e2,"     'CKbr.e2
        ijoin += "@RKbr_e1,"    'RKbr.e1
        ijoin += "@RKbr_e2,"     'RKbr.e2
        ' These branches test the same table name and flags as the column tail, which keeps the
        ' column count and the placeholder count equal.
        If tableName = "GGGSTA" Then
            If BasicTool.DevelopmentFlag.ColGirJointSTA Then
                ijoin += "@ActiveFlag,"   'ACTIVE FLAG 2007/08/02
                ijoin += "@JGFugo)"      'TK-041-0004(2006/10/02)
            Else
                ijoin += "@ActiveFlag)"   'ACTIVE FLAG 2007/08/02
            End If
        Else
            If BasicTool.DevelopmentFlag.BeamConSpecSTA Then
                ijoin += "@ActiveFlag,"   'ACTIVE FLAG 2007/08/02
                ijoin += "@SRot,"  '20170317
                ijoin += "@JBFugo)"  '20170317
            Else
                ijoin += "@ActiveFlag,"   'ACTIVE FLAG 2007/08/02
                ijoin += "@SRot)"  '20170317
            End If
        End If

        Try
            ' recordId counts only rows actually sent, so IDs run 1, 2, 3 with no gaps when items
            ' are skipped. Example: kinds GGG, FGG, GGG with kindIndex 1 give IDs 1 and 2 to items
            ' 1 and 3.
            recordId = 0
            For i = 1 To UBound(structures)

                ' The filter applies only to a positive kindIndex. With kindIndex above 4, kindno
                ' is empty, so only items whose KIND is empty are inserted. With 0 or a negative
                ' index, every item is inserted. Because And is not short-circuiting, KIND is
                ' compared even when the filter is off.
                If 0 < kindIndex And structures(i).KIND <> kindno Then Continue For
                recordId = recordId + 1

                ' _command belongs to the class, so the previous row's parameters must be cleared
                ' before this row's values are bound.
                _command.Parameters.Clear()

                _command.Parameters.Add("@ID", DbType.Int16).Value = recordId
                If tableName = "GGGSTA" Then
                    _command.Parameters.Add("@Bkai", DbType.Int16).Value = structures(i).BlockNumber
                    _command.Parameters.Add("@Tkai", DbType.Int16).Value = structures(i).SegmentNumber
                End If
                ' Fugo and KIND are bound as parameters here, so unlike the lookup SQL in
                ' SaveStructuresWithHistory they need no quote doubling.
                _command.Parameters.Add("@Fugo", DbType.String).Value = structures(i).Fugo
                _command.Parameters.Add("@KIND", DbType.String).Value = structures(i).KIND
                _command.Parameters.Add("@ST", DbType.Int16).Value = structures(i).StageNumber
                _command.Parameters.Add("@TypeRC", DbType.String).Value = structures(i).TypeRC
                _command.Parameters.Add("@LBB", DbType.Double).Value = structures(i).LeftBottomWidth
                _command.Parameters.Add("@LDD", DbType.Double).Value = structures(i).LeftDeckDepth
                _command.Parameters.Add("@CBB", DbType.Double).Value = structures(i).CenterBottomWidth
                _command.Parameters.Add("@CDD", DbType.Double).Value = structures(i).CenterDeckDepth
                _command.Parameters.Add("@RBB", DbType.Double).Value = structures(i).RightBottomWidth
                _command.Parameters.Add("@RDD", DbType.Double).Value = structures(i).RightDeckDepth
                _command.Parameters.Add("@LLLRC", DbType.Double).Value = structures(i).LeftLengthRc
                _command.Parameters.Add("@RLLRC", DbType.Double).Value = structures(i).RightLengthRc
                _command.Parameters.Add("@LTEK_FKEI", DbType.String).Value = structures(i).LTEK.FKEI
                _command.Parameters.Add("@LTEK_HKEI", DbType.String).Value = structures(i).LTEK.HKEI
                _command.Parameters.Add("@LTEK_u1futo", DbType.Int16).Value = structures(i).LTEK.u1futo
                _command.Parameters.Add("@LTEK_u1hoso", DbType.Int16).Value = structures(i).LTEK.u1hoso
                _command.Parameters.Add("@LTEK_u2futo", DbType.Int16).Value = structures(i).LTEK.u2futo
                _command.Parameters.Add("@LTEK_u2hoso", DbType.Int16).Value = structures(i).LTEK.u2hoso
                _command.Parameters.Add("@LTEK_u3futo", DbType.Int16).Value = structures(i).LTEK.u3futo
                _command.Parameters.Add("@LTEK_u3hoso", DbType.Int16).Value = structures(i).LTEK.u3hoso
                _command.Parameters.Add("@LTEK_d1futo", DbType.Int16).Value = structures(i).LTEK.d1futo
                _command.Parameters.Add("@LTEK_d1hoso", DbType.Int16).Value = structures(i).LTEK.d1hoso
                _command.Parameters.Add("@LTEK_d2futo", DbType.Int16).Value = structures(i).LTEK.d2futo
                _command.Parameters.Add("@LTEK_d2hoso", DbType.Int16).Value = structures(i).LTEK.d2hoso
                _command.Parameters.Add("@LTEK_d3futo", DbType.Int16).Value = structures(i).LTEK.d3futo
                _command.Parameters.Add("@LTEK_d3hoso", DbType.Int16).Value = structures(i).LTEK.d3hoso
                _command.Parameters.Add("@CTEK_FKEI", DbType.String).Value = structures(i).CTEK.FKEI
                _command.Parameters.Add("@CTEK_HKEI", DbType.String).Value = structures(i).CTEK.HKEI
                _command.Parameters.Add("@CTEK_u1futo", DbType.Int16).Value = structures(i).CTEK.u1futo
                _command.Parameters.Add("@CTEK_u1hoso", DbType.Int16).Value = structures(i).CTEK.u1hoso
                _command.Parameters.Add("@CTEK_u2futo", DbType.Int16).Value = structures(i).CTEK.u2futo
                _command.Parameters.Add("@CTEK_u2hoso", DbType.Int16).Value = structures(i).CTEK.u2hoso
                _command.Parameters.Add("@CTEK_u3futo", DbType.Int16).Value = structures(i).CTEK.u3futo
                _command.Parameters.Add("@CTEK_u3hoso", DbType.Int16).Value = structures(i).CTEK.u3hoso
                _command.Parameters.Add("@CTEK_d1futo", DbType.Int16).Value = structures(i).CTEK.d1futo
                _command.Parameters.Add("@CTEK_d1hoso", DbType.Int16).Value = structures(i).CTEK.d1hoso
                _command.Parameters.Add("@CTEK_d2futo", DbType.Int16).Value = structures(i).CTEK.d2futo
                _command.Parameters.Add("@CTEK_d2hoso", DbType.Int16).Value = structures(i).CTEK.d2hoso
                _command.Parameters.Add("@CTEK_d3futo", DbType.Int16).Value = structures(i).CTEK.d3futo
                _command.Parameters.Add("@CTEK_d3hoso", DbType.Int16).Value = structures(i).CTEK.d3hoso
                _command.Parameters.Add("@RTEK_FKEI", DbType.String).Value = structures(i).RTEK.FKEI
                _command.Parameters.Add("@RTEK_HKEI", DbType.String).Value = structures(i).RTEK.HKEI
                _command.Parameters.Add("@RTEK_u1futo", DbType.Int16).Value = structures(i).RTEK.u1futo
                _command.Parameters.Add("@RTEK_u1hoso", DbType.Int16).Value = structures(i).RTEK.u1hoso
                _command.Parameters.Add("@RTEK_u2futo", DbType.Int16).Value = structures(i).RTEK.u2futo
                _command.Parameters.Add("@RTEK_u2hoso", DbType.Int16).Value = structures(i).RTEK.u2hoso
                _command.Parameters.Add("@RTEK_u3futo", DbType.Int16).Value = structures(i).RTEK.u3futo
                _command.Parameters.Add("@RTEK_u3hoso", DbType.Int16).Value = structures(i).RTEK.u3hoso
                _command.Parameters.Add("@RTEK_d1futo", DbType.Int16).Value = structures(i).RTEK.d1futo
                _command.Parameters.Add("@RTEK_d1hoso", DbType.Int16).Value = structures(i).RTEK.d1hoso
                _command.Parameters.Add("@RTEK_d2futo", DbType.Int16).Value = structures(i).RTEK.d2futo
                _command.Parameters.Add("@RTEK_d2hoso", DbType.Int16).Value = structures(i).RTEK.d2hoso
                _command.Parameters.Add("@RTEK_d3futo", DbType.Int16).Value = structures(i).RTEK.d3futo
                _command.Parameters.Add("@RTEK_d3hoso", DbType.Int16).Value = structures(i).RTEK.d3hoso
                _command.Parameters.Add("@LSTP_KEI", DbType.String).Value = structures(i).LeftStiffener.KEI
                _command.Parameters.Add("@LSTP_NUM", DbType.Int16).Value = structures(i).LeftStiffener.NUM
                _command.Parameters.Add("@LSTP_TYPS", DbType.String).Value = structures(i).LeftStiffener.TYPS
                _command.Parameters.Add("@LSTP_PIT", DbType.Double).Value = structures(i).LeftStiffener.PIT
                _command.Parameters.Add("@CSTP_KEI", DbType.String).Value = structures(i).CSTP.KEI
                _command.Parameters.Add("@CSTP_NUM", DbType.Int16).Value = structures(i).CSTP.NUM
                _command.Parameters.Add("@CSTP_TYPS", DbType.String).Value = structures(i).CSTP.TYPS
                _command.Parameters.Add("@CSTP_PIT", DbType.Double).Value = structures(i).CSTP.PIT
                _command.Parameters.Add("@RSTP_KEI", DbType.String).Value = structures(i).RightStiffener.KEI
                _command.Parameters.Add("@RSTP_NUM", DbType.Int16).Value = structures(i).RightStiffener.NUM
                _command.Parameters.Add("@RSTP_TYPS", DbType.String).Value = structures(i).RightStiffener.TYPS
                _command.Parameters.Add("@RSTP_PIT", DbType.Double).Value = structures(i).RightStiffener.PIT
                _command.Parameters.Add("@HARD", DbType.Int16).Value = structures(i).HARD
                _command.Parameters.Add("@HARK", DbType.String).Value = structures(i).HARK
                _command.Parameters.Add("@STRS", DbType.Int16).Value = structures(i).StiffenerCount
                _command.Parameters.Add("@SCUTOFF", DbType.Double).Value = structures(i).SCUTOFF
                _command.Parameters.Add("@ECUTOFF", DbType.Double).Value = structures(i).ECUTOFF
                _command.Parameters.Add("@TypeS", DbType.String).Value = structures(i).TypeS
                _command.Parameters.Add("@LShape_KEI", DbType.String).Value = structures(i).LShape.KEI
                _command.Parameters.Add("@LShape_HH", DbType.Double).Value = structures(i).LShape.HH
                _command.Parameters.Add("@LShape_BB", DbType.Double).Value = structures(i).LShape.BB
                _command.Parameters.Add("@LShape_TW", DbType.Double).Value = structures(i).LShape.TW
                _command.Parameters.Add("@LShape_TF", DbType.Double).Value = structures(i).LShape.TF
                _command.Parameters.Add("@LShape_RR", DbType.Double).Value = structures(i).LShape.RR
                _command.Parameters.Add("@LShape_MM", DbType.Int16).Value = structures(i).LShape.MM
                _command.Parameters.Add("@CShape_KEI", DbType.String).Value = structures(i).CShape.KEI
                _command.Parameters.Add("@CShape_HH", DbType.Double).Value = structures(i).CShape.HH
                _command.Parameters.Add("@CShape_BB", DbType.Double).Value = structures(i).CShape.BB
                _command.Parameters.Add("@CShape_TW", DbType.Double).Value = structures(i).CShape.TW
                _command.Parameters.Add("@CShape_TF", DbType.Double).Value = structures(i).CShape.TF
                _command.Parameters.Add("@CShape_RR", DbType.Double).Value = structures(i).CShape.RR
                _command.Parameters.Add("@CShape_MM", DbType.Int16).Value = structures(i).CShape.MM
                _command.Parameters.Add("@RShape_KEI", DbType.String).Value = structures(i).RShape.KEI
                _command.Parameters.Add("@RShape_HH", DbType.Double).Value = structures(i).RShape.HH
                _command.Parameters.Add("@RShape_BB", DbType.Double).Value = structures(i).RShape.BB
                _command.Parameters.Add("@RShape_TW", DbType.Double).Value = structures(i).RShape.TW
                _command.Parameters.Add("@RShape_TF", DbType.Double).Value = structures(i).RShape.TF
                _command.Parameters.Add("@RShape_RR", DbType.Double).Value = structures(i).RShape.RR
                _command.Parameters.Add("@RShape_MM", DbType.Int16).Value = structures(i).RShape.MM
                _command.Parameters.Add("@LLLS", DbType.Double).Value = structures(i).LeftLengthS
                _command.Parameters.Add("@RLLS", DbType.Double).Value = structures(i).RightLengthS
                _command.Parameters.Add("@LKbr_e1", DbType.Double).Value = structures(i).LeftBracing.e1
                _command.Parameters.Add("@LKbr_e2", DbType.Double).Value = structures(i).LeftBracing.e2
                _command.Parameters.Add("@CKbr_e1", DbType.Double).Value = structures(i).CenterBracing.e1
                _command.Parameters.Add("@CKbr_e2", DbType.Double).Value = structures(i).CenterBracing.e2
                _command.Parameters.Add("@RKbr_e1", DbType.Double).Value = structures(i).RightBracing.e1
                _command.Parameters.Add("@RKbr_e2", DbType.Double).Value = structures(i).RightBracing.e2
                ' ActiveFlag is bound for every table, matching the ActiveFlag column present in
                ' every branch of the statement.
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = structures(i).ActiveFlag 'ACTIVE FLAG 2007/08/02
                ' The optional parameters follow the same table and flag tests as the SQL text, so
                ' each placeholder gets exactly one bound value.
                If tableName = "GGGSTA" Then
                    If BasicTool.DevelopmentFlag.ColGirJointSTA Then
                        _command.Parameters.Add("@JGFugo", DbType.String).Value = structures(i).JointGroupMark      'TK-041-0004(2006/10/02)
                    End If
                Else
                    ' SRot is bound for every table other than GGGSTA, whatever BeamConSpecSTA
                    ' says, just as its column is always present there.
                    _command.Parameters.Add("@SRot", DbType.Double).Value = structures(i).SRot  '20170317
                    If BasicTool.DevelopmentFlag.BeamConSpecSTA Then
                        _command.Parameters.Add("@JBFugo", DbType.String).Value = structures(i).JointBoltMark  '20170317
                    End If
                End If

                ' The text is identical on every pass; it is assigned after the parameters so that
                ' the command carries both before executing.
                _command.CommandText = ijoin

                ' ExecuteNonQuery returns the number of rows the INSERT affected, which is
                ' translated into this method's codes just below.
                result = _command.ExecuteNonQuery()

                '処理結果
                If result > 0 Then
                    ' Each row's outcome overwrites result, so after the loop it reflects only the
                    ' last row sent; a 10000 from an earlier row does not stop the loop.
                    result = 0
                ElseIf result = 0 Then
                    'レコードなしなのでセットしない
                    result = 10000
                End If

            Next i
        Catch oEx As SQLiteException
            ' A database error stops the loop at the failing row and returns the provider's error
            ' code; nothing in this method removes rows inserted before it.
            result = oEx.ErrorCode

        Catch ex As Exception
            'トランザクションエラー
            _lastErrorMessage = ex.Message

            ' Any other exception also stops the loop; its message stays in _lastErrorMessage for
            ' later reading, and 10000 is returned.
            result = 10000
        End Try

        ' This method only ever clears _succeeded and never sets it, so once an insert fails the
        ' flag stays False as far as this code is concerned.
        If result <> 0 Then _succeeded = False
        ' Closing comes after both catch blocks, so in AutoAccess mode the connection is closed on
        ' the success path and on both error paths.
        If AutoAccess Then Close()

        ' Result 0 also covers the case where every item was filtered out, since result keeps its
        ' initial 0; UpdateJobInfo and WriteArrays then run even though no row was inserted.
        If result = 0 Then
            'ID(GUID)設定
            UpdateJobInfo()
            ' The flag only chooses the Boolean handed to WriteArrays: False when
            ' StaChangePolyCalc1 is on, True otherwise.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then '20170202
                WriteArrays(False) '20170202
            Else
                WriteArrays(True)
            End If
        End If

        ' Returns 0 on success, 10000 when the last row affected nothing or a non-SQLite exception
        ' occurred, or the SQLite error code.
        Return result

    End Function
End Class
End Namespace
