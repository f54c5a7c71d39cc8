' Writes an array of CJJSTA records into the CJJSTA table of the SQLite database that the Database
' class holds, with one INSERT per record through the shared _command object. WriteCJJSTA opens
' the connection when AutoAccess is set and calls CreateCjjstaTable. It then builds a single
' parameterized INSERT over 108 columns and loops over the records, binding each record's own
' fields and its XShape, YShape, XJOIN and YJOIN sub-structures to named placeholders. Any
' exception stops the loop and becomes a nonzero result that also clears _succeeded. UpdateJobInfo
' and then WriteArrays run only when the whole loop finished without an error.
Option Strict Off
Option Explicit On

Imports SCLib
Imports SCLib.StructureVB
Imports SCLib.SetFunction
Imports SCLib.GetFunction
Imports SCLib.Matrix

Imports GarroLor
Imports GarroLor.FileFormat
Imports GarroLor.BasicTool
Imports GarroLor.BasicFunction

Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

#Region "要素データ"

#Region "CJJSTA要素データ"

#End Region

#End Region

#Region "要素データ書き込み"

#Region "CJJSTA"
	''' <summary>
	''' Returns 0 when the input is empty or every row was inserted, the SQLiteException's ErrorCode
	''' when SQLite throws, or &amp;H2710 for any other exception. The array is read as 1-based, so
	''' element 0 is never written. For example, with UBound 3, elements 1 to 3 become rows with ID
	''' 1, 2 and 3. This method begins no transaction and rolls nothing back, so rows inserted
	''' before a failure are not removed by it.
	''' </summary>
	Public Function WriteCJJSTA(ByVal CJJSTAdata() As CJJSTAxStructure) As Integer
		' Used only on the early exit for empty input, so that path always returns 0.
		Dim ReturnCode As Integer '関数戻り値
		' Holds the outcome of the latest statement and is the value returned at the end. It
		' defaults to 0 and, after the loop, is 0 on success or the code set by a catch block.
		Dim RecCount As Integer 'レコード単位での結果
		Dim i As Integer 'カウンタ
		' Built once before the loop and assigned as CommandText for every row, since only the
		' bound values change between rows.
		Dim SQLstr As String 'SQL文字列

		ReturnCode = 0

		'データベースオープン
		If AutoAccess Then Call Open()
		' CreateCjjstaTable runs before the empty-input check, so it is called even when nothing
		' will be written afterwards.
		Call CreateCjjstaTable()
		'移行対象の有無チェック
		If CJJSTAdata Is Nothing OrElse UBound(CJJSTAdata) < 1 Then
			' A Nothing array, or one whose upper bound is 0 (a single element sitting at the
			' skipped index 0), counts as no data. The connection is closed under the same
			' AutoAccess condition that opened it. _succeeded, UpdateJobInfo and WriteArrays are
			' all left untouched on this path.
			If AutoAccess Then Call Close()
			' ReturnCode is still 0 here, so empty input is reported the same way as a fully
			' successful write.
			Return ReturnCode
		End If

		'レコード単位にDB書き込み処理
		SQLstr = ""
		' The column list and the VALUES list below must keep the same order and length, because
		' SQLite pairs them by position. The placeholder names must also match the names passed to
		' Parameters.Add, because values are bound by name. Adding a column therefore means
		' editing all three places.
		SQLstr = SQLstr & "INSERT INTO CJJSTA("
		'フィールド名
		SQLstr = SQLstr & "ID,"

		SQLstr = SQLstr & "Fugo,"
		SQLstr = SQLstr & "PAT,"

		' Each direction has seven shape columns with the same suffixes in the same order, KEI
		' through MM.
		SQLstr = SQLstr & "Xshape_KEI,"
		SQLstr = SQLstr & "Xshape_HH,"
		SQLstr = SQLstr & "Xshape_BB,"
		SQLstr = SQLstr & "Xshape_TW,"
		SQLstr = SQLstr & "Xshape_TF,"
		SQLstr = SQLstr & "Xshape_RR,"
		SQLstr = SQLstr & "Xshape_MM,"
		SQLstr = SQLstr & "Yshape_KEI,"
		SQLstr = SQLstr & "Yshape_HH,"
		SQLstr = SQLstr & "Yshape_BB,"
		SQLstr = SQLstr & "Yshape_TW,"
		SQLstr = SQLstr & "Yshape_TF,"
		SQLstr = SQLstr & "Yshape_RR,"
		SQLstr = SQLstr & "Yshape_MM,"

		' The 45 XJOIN columns are mirrored field for field and in the same order by the YJOIN
		' columns that follow.
		SQLstr = SQLstr & "XJOIN_FNN,"
		SQLstr = SQLstr & "XJOIN_FBN,"
		SQLstr = SQLstr & "XJOIN_FBKEI,"
		SQLstr = SQLstr & "XJOIN_FT1,"
		SQLstr = SQLstr & "XJOIN_FT2,"
		SQLstr = SQLstr & "XJOIN_FlaPN,"
		SQLstr = SQLstr & "XJOIN_FlaPP,"
		SQLstr = SQLstr & "XJOIN_FlaPE,"
		SQLstr = SQLstr & "XJOIN_FlaPES,"
		SQLstr = SQLstr & "XJOIN_FlaGN,"
		SQLstr = SQLstr & "XJOIN_FlaGP,"
		SQLstr = SQLstr & "XJOIN_FlaGE,"
		SQLstr = SQLstr & "XJOIN_FlaGES,"
		SQLstr = SQLstr & "XJOIN_FlaBH,"
		SQLstr = SQLstr & "XJOIN_W1N,"
		SQLstr = SQLstr & "XJOIN_W1H3,"
		SQLstr = SQLstr & "XJOIN_W1BN,"
		SQLstr = SQLstr & "XJOIN_W1BKei,"
		SQLstr = SQLstr & "XJOIN_W1P3,"
		SQLstr = SQLstr & "XJOIN_W1T3,"
		SQLstr = SQLstr & "XJOIN_Web1PN,"
		SQLstr = SQLstr & "XJOIN_Web1PP,"
		SQLstr = SQLstr & "XJOIN_Web1PE,"
		SQLstr = SQLstr & "XJOIN_Web1PES,"
		SQLstr = SQLstr & "XJOIN_Web1GN,"
		SQLstr = SQLstr & "XJOIN_Web1GP,"
		SQLstr = SQLstr & "XJOIN_Web1GE,"
		SQLstr = SQLstr & "XJOIN_Web1GES,"
		SQLstr = SQLstr & "XJOIN_Web1BH,"
		SQLstr = SQLstr & "XJOIN_W2N,"
		SQLstr = SQLstr & "XJOIN_W2H4,"
		SQLstr = SQLstr & "XJOIN_W2BN,"
		SQLstr = SQLstr & "XJOIN_W2BKei,"
		SQLstr = SQLstr & "XJOIN_W2P4,"
		SQLstr = SQLstr & "XJOIN_W2T4,"
		SQLstr = SQLstr & "XJOIN_W2T5,"
		SQLstr = SQLstr & "XJOIN_Web2PN,"
		SQLstr = SQLstr & "XJOIN_Web2PP,"
		SQLstr = SQLstr & "XJOIN_Web2PE,"
		SQLstr = SQLstr & "XJOIN_Web2PES,"
		SQLstr = SQLstr & "XJOIN_Web2GN,"
		SQLstr = SQLstr & "XJOIN_Web2GP,"
		SQLstr = SQLstr & "XJOIN_Web2GE,"
		SQLstr = SQLstr & "XJOIN_Web2GES,"
		SQLstr = SQLstr & "XJOIN_Web2BH,"

		SQLstr = SQLstr & "YJOIN_FNN,"
		SQLstr = SQLstr & "YJOIN_FBN,"
		SQLstr = SQLstr & "YJOIN_FBKEI,"
		SQLstr = SQLstr & "YJOIN_FT1,"
		SQLstr = SQLstr & "YJOIN_FT2,"
		SQLstr = SQLstr & "YJOIN_FlaPN,"
		SQLstr = SQLstr & "YJOIN_FlaPP,"
		SQLstr = SQLstr & "YJOIN_FlaPE,"
		SQLstr = SQLstr & "YJOIN_FlaPES,"
		SQLstr = SQLstr & "YJOIN_FlaGN,"
		SQLstr = SQLstr & "YJOIN_FlaGP,"
		SQLstr = SQLstr & "YJOIN_FlaGE,"
		SQLstr = SQLstr & "YJOIN_FlaGES,"
		SQLstr = SQLstr & "YJOIN_FlaBH,"
		SQLstr = SQLstr & "YJOIN_W1N,"
		SQLstr = SQLstr & "YJOIN_W1H3,"
		SQLstr = SQLstr & "YJOIN_W1BN,"
		SQLstr = SQLstr & "YJOIN_W1BKei,"
		SQLstr = SQLstr & "YJOIN_W1P3,"
		SQLstr = SQLstr & "YJOIN_W1T3,"
		SQLstr = SQLstr & "YJOIN_Web1PN,"
		SQLstr = SQLstr & "YJOIN_Web1PP,"
		SQLstr = SQLstr & "YJOIN_Web1PE,"
		SQLstr = SQLstr & "YJOIN_Web1PES,"
		SQLstr = SQLstr & "YJOIN_Web1GN,"
		SQLstr = SQLstr & "YJOIN_Web1GP,"
		SQLstr = SQLstr & "YJOIN_Web1GE,"
		SQLstr = SQLstr & "YJOIN_Web1GES,"
		SQLstr = SQLstr & "YJOIN_Web1BH,"
		SQLstr = SQLstr & "YJOIN_W2N,"
		SQLstr = SQLstr & "YJOIN_W2H4,"
		SQLstr = SQLstr & "YJOIN_W2BN,"
		SQLstr = SQLstr & "YJOIN_W2BKei,"
		SQLstr = SQLstr & "YJOIN_W2P4,"
		SQLstr = SQLstr & "YJOIN_W2T4,"
		SQLstr = SQLstr & "YJOIN_W2T5,"
		SQLstr = SQLstr & "YJOIN_Web2PN,"
		SQLstr = SQLstr & "YJOIN_Web2PP,"
		SQLstr = SQLstr & "YJOIN_Web2PE,"
		SQLstr = SQLstr & "YJOIN_Web2PES,"
		SQLstr = SQLstr & "YJOIN_Web2GN,"
		SQLstr = SQLstr & "YJOIN_Web2GP,"
		SQLstr = SQLstr & "YJOIN_Web2GE,"
		SQLstr = SQLstr & "YJOIN_Web2GES,"
		SQLstr = SQLstr & "YJOIN_Web2BH,"

		' ActiveFlag ends the column list. Counting ID, Fugo and PAT, 14 shape columns, 90 joint
		' columns and this flag gives 108 columns in all.
		SQLstr = SQLstr & "ActiveFlag)"
		'プレースホルダー設定
		SQLstr = SQLstr & " VALUES (  "
		' Exactly 108 placeholders, one for each column above and in the same order.
		SQLstr = SQLstr & "@ID,"
		SQLstr = SQLstr & "@Fugo,"
		SQLstr = SQLstr & "@PAT,"
		SQLstr = SQLstr & "@Xshape_KEI,"
		SQLstr = SQLstr & "@Xshape_HH,"
		SQLstr = SQLstr & "@Xshape_BB,"
		SQLstr = SQLstr & "@Xshape_TW,"
		SQLstr = SQLstr & "@Xshape_TF,"
		SQLstr = SQLstr & "@Xshape_RR,"
		SQLstr = SQLstr & "@Xshape_MM,"
		SQLstr = SQLstr & "@Yshape_KEI,"
		SQLstr = SQLstr & "@Yshape_HH,"
		SQLstr = SQLstr & "@Yshape_BB,"
		SQLstr = SQLstr & "@Yshape_TW,"
		SQLstr = SQLstr & "@Yshape_TF,"
		SQLstr = SQLstr & "@Yshape_RR,"
		SQLstr = SQLstr & "@Yshape_MM,"
		SQLstr = SQLstr & "@XJOIN_FNN,"
		SQLstr = SQLstr & "@XJOIN_FBN,"
		SQLstr = SQLstr & "@XJOIN_FBKEI,"
		SQLstr = SQLstr & "@XJOIN_FT1,"
		SQLstr = SQLstr & "@XJOIN_FT2,"
		SQLstr = SQLstr & "@XJOIN_FlaPN,"
		SQLstr = SQLstr & "@XJOIN_FlaPP,"
		SQLstr = SQLstr & "@XJOIN_FlaPE,"
		SQLstr = SQLstr & "@XJOIN_FlaPES,"
		SQLstr = SQLstr & "@XJOIN_FlaGN,"
		SQLstr = SQLstr & "@XJOIN_FlaGP,"
		SQLstr = SQLstr & "@XJOIN_FlaGE,"
		SQLstr = SQLstr & "@XJOIN_FlaGES,"
		SQLstr = SQLstr & "@XJOIN_FlaBH,"
		SQLstr = SQLstr & "@XJOIN_W1N,"
		SQLstr = SQLstr & "@XJOIN_W1H3,"
		SQLstr = SQLstr & "@XJOIN_W1BN,"
		SQLstr = SQLstr & "@XJOIN_W1BKei,"
		SQLstr = SQLstr & "@XJOIN_W1P3,"
		SQLstr = SQLstr & "@XJOIN_W1T3,"
		SQLstr = SQLstr & "@XJOIN_Web1PN,"
		SQLstr = SQLstr & "@XJOIN_Web1PP,"
		SQLstr = SQLstr & "@XJOIN_Web1PE,"
		SQLstr = SQLstr & "@XJOIN_Web1PES,"
		SQLstr = SQLstr & "@XJOIN_Web1GN,"
		SQLstr = SQLstr & "@XJOIN_Web1GP,"
		SQLstr = SQLstr & "@XJOIN_Web1GE,"
		SQLstr = SQLstr & "@XJOIN_Web1GES,"
		SQLstr = SQLstr & "@XJOIN_Web1BH,"
		SQLstr = SQLstr & "@XJOIN_W2N,"
		SQLstr = SQLstr & "@XJOIN_W2H4,"
		SQLstr = SQLstr & "@XJOIN_W2BN,"
		SQLstr = SQLstr & "@XJOIN_W2BKei,"
		SQLstr = SQLstr & "@XJOIN_W2P4,"
		SQLstr = SQLstr & "@XJOIN_W2T4,"
		SQLstr = SQLstr & "@XJOIN_W2T5,"
		SQLstr = SQLstr & "@XJOIN_Web2PN,"
		SQLstr = SQLstr & "@XJOIN_Web2PP,"
		SQLstr = SQLstr & "@XJOIN_Web2PE,"
		SQLstr = SQLstr & "@XJOIN_Web2PES,"
		SQLstr = SQLstr & "@XJOIN_Web2GN,"
		SQLstr = SQLstr & "@XJOIN_Web2GP,"
		SQLstr = SQLstr & "@XJOIN_Web2GE,"
		SQLstr = SQLstr & "@XJOIN_Web2GES,"
		SQLstr = SQLstr & "@XJOIN_Web2BH,"
		SQLstr = SQLstr & "@YJOIN_FNN,"
		SQLstr = SQLstr & "@YJOIN_FBN,"
		SQLstr = SQLstr & "@YJOIN_FBKEI,"
		SQLstr = SQLstr & "@YJOIN_FT1,"
		SQLstr = SQLstr & "@YJOIN_FT2,"
		SQLstr = SQLstr & "@YJOIN_FlaPN,"
		SQLstr = SQLstr & "@YJOIN_FlaPP,"
		SQLstr = SQLstr & "@YJOIN_FlaPE,"
		SQLstr = SQLstr & "@YJOIN_FlaPES,"
		SQLstr = SQLstr & "@YJOIN_FlaGN,"
		SQLstr = SQLstr & "@YJOIN_FlaGP,"
		SQLstr = SQLstr & "@YJOIN_FlaGE,"
		SQLstr = SQLstr & "@YJOIN_FlaGES,"
		SQLstr = SQLstr & "@YJOIN_FlaBH,"
		SQLstr = SQLstr & "@YJOIN_W1N,"
		SQLstr = SQLstr & "@YJOIN_W1H3,"
		SQLstr = SQLstr & "@YJOIN_W1BN,"
		SQLstr = SQLstr & "@YJOIN_W1BKei,"
		SQLstr = SQLstr & "@YJOIN_W1P3,"
		SQLstr = SQLstr & "@YJOIN_W1T3,"
		SQLstr = SQLstr & "@YJOIN_Web1PN,"
		SQLstr = SQLstr & "@YJOIN_Web1PP,"
		SQLstr = SQLstr & "@YJOIN_Web1PE,"
		SQLstr = SQLstr & "@YJOIN_Web1PES,"
		SQLstr = SQLstr & "@YJOIN_Web1GN,"
		SQLstr = SQLstr & "@YJOIN_Web1GP,"
		SQLstr = SQLstr & "@YJOIN_Web1GE,"
		SQLstr = SQLstr & "@YJOIN_Web1GES,"
		SQLstr = SQLstr & "@YJOIN_Web1BH,"
		SQLstr = SQLstr & "@YJOIN_W2N,"
		SQLstr = SQLstr & "@YJOIN_W2H4,"
		SQLstr = SQLstr & "@YJOIN_W2BN,"
		SQLstr = SQLstr & "@YJOIN_W2BKei,"
		SQLstr = SQLstr & "@YJOIN_W2P4,"
		SQLstr = SQLstr & "@YJOIN_W2T4,"
		SQLstr = SQLstr & "@YJOIN_W2T5,"
		SQLstr = SQLstr & "@YJOIN_Web2PN,"
		SQLstr = SQLstr & "@YJOIN_Web2PP,"
		SQLstr = SQLstr & "@YJOIN_Web2PE,"
		SQLstr = SQLstr & "@YJOIN_Web2PES,"
		SQLstr = SQLstr & "@YJOIN_Web2GN,"
		SQLstr = SQLstr & "@YJOIN_Web2GP,"
		SQLstr = SQLstr & "@YJOIN_Web2GE,"
		SQLstr = SQLstr & "@YJOIN_Web2GES,"
		SQLstr = SQLstr & "@YJOIN_Web2BH,"
		SQLstr = SQLstr & "@ActiveFlag)"

		' A single Try wraps the whole loop, so the first exception ends it. For example, a
		' failure on row 2 leaves row 1 written, never attempts row 3, and returns an error code
		' instead of 0.
		Try
			' Starts at 1, skipping element 0. The loop always runs at least once, because the
			' early exit already rejected an upper bound below 1.
			For i = 1 To UBound(CJJSTAdata)

				' _command is a class field reused for every row, so its parameters are cleared
				' first. Without this, each row would add another 108 parameters on top of the
				' previous row's.
				_command.Parameters.Clear()
				' ID comes from the loop index, not from the record, so IDs follow array order
				' from 1 to UBound. It is bound as Int16, so the index has to fit that type's
				' range (at most 32767).
				_command.Parameters.Add("@ID", DbType.Int16).Value = i
				_command.Parameters.Add("@Fugo", DbType.String).Value = CJJSTAdata(i).Fugo
				_command.Parameters.Add("@PAT", DbType.String).Value = CJJSTAdata(i).PAT
				' The DbType on each Add sets how the value is bound. For both shapes, KEI is a
				' String, MM is an Int16, and HH, BB, TW, TF and RR are Doubles.
				_command.Parameters.Add("@Xshape_KEI", DbType.String).Value = CJJSTAdata(i).XShape.KEI
				_command.Parameters.Add("@Xshape_HH", DbType.Double).Value = CJJSTAdata(i).XShape.HH
				_command.Parameters.Add("@Xshape_BB", DbType.Double).Value = CJJSTAdata(i).XShape.BB
				_command.Parameters.Add("@Xshape_TW", DbType.Double).Value = CJJSTAdata(i).XShape.TW
				_command.Parameters.Add("@Xshape_TF", DbType.Double).Value = CJJSTAdata(i).XShape.TF
				_command.Parameters.Add("@Xshape_RR", DbType.Double).Value = CJJSTAdata(i).XShape.RR
				_command.Parameters.Add("@Xshape_MM", DbType.Int16).Value = CJJSTAdata(i).XShape.MM
				_command.Parameters.Add("@Yshape_KEI", DbType.String).Value = CJJSTAdata(i).YShape.KEI
				_command.Parameters.Add("@Yshape_HH", DbType.Double).Value = CJJSTAdata(i).YShape.HH
				_command.Parameters.Add("@Yshape_BB", DbType.Double).Value = CJJSTAdata(i).YShape.BB
				_command.Parameters.Add("@Yshape_TW", DbType.Double).Value = CJJSTAdata(i).YShape.TW
				_command.Parameters.Add("@Yshape_TF", DbType.Double).Value = CJJSTAdata(i).YShape.TF
				_command.Parameters.Add("@Yshape_RR", DbType.Double).Value = CJJSTAdata(i).YShape.RR
				_command.Parameters.Add("@Yshape_MM", DbType.Int16).Value = CJJSTAdata(i).YShape.MM
				' In the XJOIN bindings, every member whose name ends in N (FNN, FBN, FlaPN, W1N,
				' W1BN, Web2GN and the rest) is Int16. FBKEI, W1BKei and W2BKei are Strings, and
				' every other member is Double.
				_command.Parameters.Add("@XJOIN_FNN", DbType.Int16).Value = CJJSTAdata(i).XJOIN.FNN
				_command.Parameters.Add("@XJOIN_FBN", DbType.Int16).Value = CJJSTAdata(i).XJOIN.FBN
				_command.Parameters.Add("@XJOIN_FBKEI", DbType.String).Value = CJJSTAdata(i).XJOIN.FBKEI
				_command.Parameters.Add("@XJOIN_FT1", DbType.Double).Value = CJJSTAdata(i).XJOIN.FT1
				_command.Parameters.Add("@XJOIN_FT2", DbType.Double).Value = CJJSTAdata(i).XJOIN.FT2
				_command.Parameters.Add("@XJOIN_FlaPN", DbType.Int16).Value = CJJSTAdata(i).XJOIN.FlaPN
				_command.Parameters.Add("@XJOIN_FlaPP", DbType.Double).Value = CJJSTAdata(i).XJOIN.FlaPP
				_command.Parameters.Add("@XJOIN_FlaPE", DbType.Double).Value = CJJSTAdata(i).XJOIN.FlaPE
				_command.Parameters.Add("@XJOIN_FlaPES", DbType.Double).Value = CJJSTAdata(i).XJOIN.FlaPES
				_command.Parameters.Add("@XJOIN_FlaGN", DbType.Int16).Value = CJJSTAdata(i).XJOIN.FlaGN
				_command.Parameters.Add("@XJOIN_FlaGP", DbType.Double).Value = CJJSTAdata(i).XJOIN.FlaGP
				_command.Parameters.Add("@XJOIN_FlaGE", DbType.Double).Value = CJJSTAdata(i).XJOIN.FlaGE
				_command.Parameters.Add("@XJOIN_FlaGES", DbType.Double).Value = CJJSTAdata(i).XJOIN.FlaGES
				_command.Parameters.Add("@XJOIN_FlaBH", DbType.Double).Value = CJJSTAdata(i).XJOIN.FlaBH
				_command.Parameters.Add("@XJOIN_W1N", DbType.Int16).Value = CJJSTAdata(i).XJOIN.W1N
				_command.Parameters.Add("@XJOIN_W1H3", DbType.Double).Value = CJJSTAdata(i).XJOIN.W1H3
				_command.Parameters.Add("@XJOIN_W1BN", DbType.Int16).Value = CJJSTAdata(i).XJOIN.W1BN
				_command.Parameters.Add("@XJOIN_W1BKei", DbType.String).Value = CJJSTAdata(i).XJOIN.W1BKei
				_command.Parameters.Add("@XJOIN_W1P3", DbType.Double).Value = CJJSTAdata(i).XJOIN.W1P3
				_command.Parameters.Add("@XJOIN_W1T3", DbType.Double).Value = CJJSTAdata(i).XJOIN.W1T3
				_command.Parameters.Add("@XJOIN_Web1PN", DbType.Int16).Value = CJJSTAdata(i).XJOIN.Web1PN
				_command.Parameters.Add("@XJOIN_Web1PP", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web1PP
				_command.Parameters.Add("@XJOIN_Web1PE", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web1PE
				_command.Parameters.Add("@XJOIN_Web1PES", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web1PES
				_command.Parameters.Add("@XJOIN_Web1GN", DbType.Int16).Value = CJJSTAdata(i).XJOIN.Web1GN
				_command.Parameters.Add("@XJOIN_Web1GP", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web1GP
				_command.Parameters.Add("@XJOIN_Web1GE", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web1GE
				_command.Parameters.Add("@XJOIN_Web1GES", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web1GES
				_command.Parameters.Add("@XJOIN_Web1BH", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web1BH
				_command.Parameters.Add("@XJOIN_W2N", DbType.Int16).Value = CJJSTAdata(i).XJOIN.W2N
				_command.Parameters.Add("@XJOIN_W2H4", DbType.Double).Value = CJJSTAdata(i).XJOIN.W2H4
				_command.Parameters.Add("@XJOIN_W2BN", DbType.Int16).Value = CJJSTAdata(i).XJOIN.W2BN
				_command.Parameters.Add("@XJOIN_W2BKei", DbType.String).Value = CJJSTAdata(i).XJOIN.W2BKei
				_command.Parameters.Add("@XJOIN_W2P4", DbType.Double).Value = CJJSTAdata(i).XJOIN.W2P4
				_command.Parameters.Add("@XJOIN_W2T4", DbType.Double).Value = CJJSTAdata(i).XJOIN.W2T4
				_command.Parameters.Add("@XJOIN_W2T5", DbType.Double).Value = CJJSTAdata(i).XJOIN.W2T5
				_command.Parameters.Add("@XJOIN_Web2PN", DbType.Int16).Value = CJJSTAdata(i).XJOIN.Web2PN
				_command.Parameters.Add("@XJOIN_Web2PP", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web2PP
				_command.Parameters.Add("@XJOIN_Web2PE", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web2PE
				_command.Parameters.Add("@XJOIN_Web2PES", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web2PES
				_command.Parameters.Add("@XJOIN_Web2GN", DbType.Int16).Value = CJJSTAdata(i).XJOIN.Web2GN
				_command.Parameters.Add("@XJOIN_Web2GP", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web2GP
				_command.Parameters.Add("@XJOIN_Web2GE", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web2GE
				_command.Parameters.Add("@XJOIN_Web2GES", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web2GES
				_command.Parameters.Add("@XJOIN_Web2BH", DbType.Double).Value = CJJSTAdata(i).XJOIN.Web2BH
				' The YJOIN bindings repeat the XJOIN member names and DbTypes exactly, reading
				' from the YJOIN sub-structure instead.
				_command.Parameters.Add("@YJOIN_FNN", DbType.Int16).Value = CJJSTAdata(i).YJOIN.FNN
				_command.Parameters.Add("@YJOIN_FBN", DbType.Int16).Value = CJJSTAdata(i).YJOIN.FBN
				_command.Parameters.Add("@YJOIN_FBKEI", DbType.String).Value = CJJSTAdata(i).YJOIN.FBKEI
				_command.Parameters.Add("@YJOIN_FT1", DbType.Double).Value = CJJSTAdata(i).YJOIN.FT1
				_command.Parameters.Add("@YJOIN_FT2", DbType.Double).Value = CJJSTAdata(i).YJOIN.FT2
				_command.Parameters.Add("@YJOIN_FlaPN", DbType.Int16).Value = CJJSTAdata(i).YJOIN.FlaPN
				_command.Parameters.Add("@YJOIN_FlaPP", DbType.Double).Value = CJJSTAdata(i).YJOIN.FlaPP
				_command.Parameters.Add("@YJOIN_FlaPE", DbType.Double).Value = CJJSTAdata(i).YJOIN.FlaPE
				_command.Parameters.Add("@YJOIN_FlaPES", DbType.Double).Value = CJJSTAdata(i).YJOIN.FlaPES
				_command.Parameters.Add("@YJOIN_FlaGN", DbType.Int16).Value = CJJSTAdata(i).YJOIN.FlaGN
				_command.Parameters.Add("@YJOIN_FlaGP", DbType.Double).Value = CJJSTAdata(i).YJOIN.FlaGP
				_command.Parameters.Add("@YJOIN_FlaGE", DbType.Double).Value = CJJSTAdata(i).YJOIN.FlaGE
				_command.Parameters.Add("@YJOIN_FlaGES", DbType.Double).Value = CJJSTAdata(i).YJOIN.FlaGES
				_command.Parameters.Add("@YJOIN_FlaBH", DbType.Double).Value = CJJSTAdata(i).YJOIN.FlaBH
				_command.Parameters.Add("@YJOIN_W1N", DbType.Int16).Value = CJJSTAdata(i).YJOIN.W1N
				_command.Parameters.Add("@YJOIN_W1H3", DbType.Double).Value = CJJSTAdata(i).YJOIN.W1H3
				_command.Parameters.Add("@YJOIN_W1BN", DbType.Int16).Value = CJJSTAdata(i).YJOIN.W1BN
				_command.Parameters.Add("@YJOIN_W1BKei", DbType.String).Value = CJJSTAdata(i).YJOIN.W1BKei
				_command.Parameters.Add("@YJOIN_W1P3", DbType.Double).Value = CJJSTAdata(i).YJOIN.W1P3
				_command.Parameters.Add("@YJOIN_W1T3", DbType.Double).Value = CJJSTAdata(i).YJOIN.W1T3
				_command.Parameters.Add("@YJOIN_Web1PN", DbType.Int16).Value = CJJSTAdata(i).YJOIN.Web1PN
				_command.Parameters.Add("@YJOIN_Web1PP", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web1PP
				_command.Parameters.Add("@YJOIN_Web1PE", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web1PE
				_command.Parameters.Add("@YJOIN_Web1PES", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web1PES
				_command.Parameters.Add("@YJOIN_Web1GN", DbType.Int16).Value = CJJSTAdata(i).YJOIN.Web1GN
				_command.Parameters.Add("@YJOIN_Web1GP", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web1GP
				_command.Parameters.Add("@YJOIN_Web1GE", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web1GE
				_command.Parameters.Add("@YJOIN_Web1GES", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web1GES
				_command.Parameters.Add("@YJOIN_Web1BH", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web1BH
				_command.Parameters.Add("@YJOIN_W2N", DbType.Int16).Value = CJJSTAdata(i).YJOIN.W2N
				_command.Parameters.Add("@YJOIN_W2H4", DbType.Double).Value = CJJSTAdata(i).YJOIN.W2H4
				_command.Parameters.Add("@YJOIN_W2BN", DbType.Int16).Value = CJJSTAdata(i).YJOIN.W2BN
				_command.Parameters.Add("@YJOIN_W2BKei", DbType.String).Value = CJJSTAdata(i).YJOIN.W2BKei
				_command.Parameters.Add("@YJOIN_W2P4", DbType.Double).Value = CJJSTAdata(i).YJOIN.W2P4
				_command.Parameters.Add("@YJOIN_W2T4", DbType.Double).Value = CJJSTAdata(i).YJOIN.W2T4
				_command.Parameters.Add("@YJOIN_W2T5", DbType.Double).Value = CJJSTAdata(i).YJOIN.W2T5
				_command.Parameters.Add("@YJOIN_Web2PN", DbType.Int16).Value = CJJSTAdata(i).YJOIN.Web2PN
				_command.Parameters.Add("@YJOIN_Web2PP", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web2PP
				_command.Parameters.Add("@YJOIN_Web2PE", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web2PE
				_command.Parameters.Add("@YJOIN_Web2PES", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web2PES
				_command.Parameters.Add("@YJOIN_Web2GN", DbType.Int16).Value = CJJSTAdata(i).YJOIN.Web2GN
				_command.Parameters.Add("@YJOIN_Web2GP", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web2GP
				_command.Parameters.Add("@YJOIN_Web2GE", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web2GE
				_command.Parameters.Add("@YJOIN_Web2GES", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web2GES
				_command.Parameters.Add("@YJOIN_Web2BH", DbType.Double).Value = CJJSTAdata(i).YJOIN.Web2BH
				' ActiveFlag is taken from the record and bound as Int16, like the other integer
				' fields.
				_command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = CJJSTAdata(i).ActiveFlag

				' The statement text is the same for every row; only the parameter values bound
				' above differ.
				_command.CommandText = SQLstr
				' ExecuteNonQuery returns the number of rows changed, which is 1 for a successful
				' single-row INSERT.
				RecCount = _command.ExecuteNonQuery()
				' A positive row count is folded to 0 so that RecCount follows the return
				' convention, where 0 means success. Each row overwrites it, so after a clean loop
				' it is 0.
				If RecCount > 0 Then RecCount = 0
			Next i
		Catch dbex As SQLiteException
			' The SQLite error code becomes the return value directly, and _lastErrorMessage is
			' left unchanged on this branch.
			RecCount = dbex.ErrorCode
		Catch ex As Exception
			' Only the general branch records the exception text in _lastErrorMessage, for callers
			' that read it after a nonzero return.
			_lastErrorMessage = ex.Message
			' Any exception that is not an SQLiteException yields the fixed code &H2710 (10000 in
			' decimal).
			RecCount = &H2710
		End Try

		' This method only clears _succeeded and never sets it back to True, so a success here
		' does not undo an earlier failure.
		If RecCount <> 0 Then _succeeded = False

		' The connection is closed before the follow-up calls below, whether the loop succeeded or
		' not, under the same AutoAccess condition as the open at the start.
		If AutoAccess Then Call Close()

		' The follow-up work runs only when every row was inserted, so any error skips both
		' UpdateJobInfo and WriteArrays. UpdateJobInfo always runs before WriteArrays.
		If RecCount = 0 Then
			Call UpdateJobInfo()
			' DevelopmentFlag.StaChangePolyCalc1 chooses the argument: when it is set WriteArrays
			' receives False, otherwise True.
			If DevelopmentFlag.StaChangePolyCalc1 Then
				WriteArrays(False)
			Else
				WriteArrays(True)
			End If
		End If
		' This is 0 on success, otherwise the code set by whichever catch block ran.
		Return RecCount
	End Function
#End Region
#End Region
End Class
End Namespace
