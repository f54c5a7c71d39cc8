' Builds the CCCHP table schema and stores and loads VIEW3D display settings in SQLite, all
' through the shared _command object of the partial Database class. WriteVIEW3D and ReadVIEW3D
' follow the same pattern. When AutoAccess is set they open the connection first and close it on
' every return path. In between, WriteVIEW3D runs a parameterized INSERT and ReadVIEW3D runs a
' SELECT whose columns are matched by name. Both return 0 on success and a SQLite error code or
' 10000 on failure, and both clear _succeeded whenever the result is nonzero. Option Strict Off
' lets reader values and Integer results convert implicitly further down.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCraftLib4
Imports SCraftLib4.SCLIB

Namespace GarroLor

Partial Public Class Database

	' ---------------------------------------------------------------
	'		具体的なテーブルへの実装関数
	' ---------------------------------------------------------------

	Private Function CreateCCCHPTable() As Boolean
		' The result stays True unless the statement throws, so False means only that an exception
		' occurred.
		Dim ret As Boolean = True

		Dim str As String
		'柱用作用外力
		' ZKAI=2の時はRC・SRC、ZKAI=2の時はSのみ、ZKAI=1の時はすべて

		str = "CREATE TABLE  IF NOT EXISTS CCCHP( "
		' Because the statement uses IF NOT EXISTS, a database that already holds CCCHP keeps its
		' old column set, and adding a column here does not alter that table.
		str += "ZKAI INTEGER(3),"				'データ構造区分
		str += "Fugo TEXT(32),"					'符号
		str += "DX REAL ,"					 	'節点座標X
		str += "DY REAL ,"					 	'節点座標Y
		str += "Htype TEXT(1) ,"			 	'仕口型 My:大梁母屋方向の曲げ 
		'Param:パラメーター 
		str += "TH_Kei TEXT(10) ,"		 	  'ワイド形鋼名
		str += "TH_TypX INTEGER(3) ,"			'ワイド形鋼仕口型 X方向
		str += "TH_TypY INTEGER(3) ,"			'ワイド形鋼仕口型 Y方向
		str += "TH_TypS TEXT(1) ,"		 	  'ワイド形鋼 T:PHフランジ平行線 H:PHハット型
		str += "TH_PIT REAL ,"			 	  'PHフランジ間隔
		str += "BH_Kei TEXT(10) ,"		 	  'H形鋼名
		str += "BH_TypX INTEGER(3) ,"			'H形鋼仕口型 X方向
		str += "BH_TypY INTEGER(3) ,"			'H形鋼仕口型 Y方向
		str += "BH_TypS TEXT(1) ,"		 	  'H形鋼性 H:ハット型
		str += "BH_PIT REAL ,"			 	  'H形鋼PHフランジ間隔
		str += "JType  TEXT(1) ,"			 	'仕口型(柱梁仕口）
		'Ajust:アジャスター付き
		'Param:パラメーター
		str += "TJ_Kei TEXT(10) ,"		 	  '柱ワイド形鋼名
		str += "TJ_TypX INTEGER(3) ,"			'柱ワイド形鋼仕口型X方向
		str += "TJ_TypY INTEGER(3) ,"			'柱ワイド形鋼仕口型Y方向
		str += "TJ_TypS TEXT(1) ,"		 	  'ワイド形鋼 T:PHフランジ平行線 H:PHハット型
		str += "TJ_PIT REAL ,"			 	  'PHフランジ間隔
		str += "BJ_Kei TEXT(10) ,"		 	  '柱H形鋼名
		str += "BJ_TypX INTEGER(3) ,"			'柱H形鋼仕口型 X方向
		str += "BJ_TypY INTEGER(3) ,"			'柱H形鋼仕口型 Y方向
		str += "BJ_TypS TEXT(1) ,"		 	  'H形鋼性 H:ハット型
		str += "BJ_PIT REAL ,"					'H形鋼PHフランジ間隔
		str += "Hflag TEXT(1) ,"			 	'べースプレート 1:データあり 0:無し
		str += "Jflag TEXT(1) ,"			 	'仕口計算 1:データあり 0:無し
		str += "AnsTHX_A REAL ,"			 	'計算結果 割増係数 X方向
		str += "AnsTHX_n INTEGER(8) ,"		  '計算結果 納まり 0:OK -1:NG
		str += "AnsTHX_Aw REAL ,"			 	'計算結果 補強プレート断面X方向
		str += "AnsTHX_b REAL ,"			 	'計算結果 ワッシャー径 X方向
		str += "AnsTHX_X REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsTHX_Pw REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsTHX_Judg TEXT(1) ,"		  '計算結果判定 1:OK -1 NG
		str += "AnsTHY_A REAL ,"			 	'計算結果 割増係数 Y方向
		str += "AnsTHY_n INTEGER(8) ,"		  '計算結果 納まり 0:OK -1:NG
		str += "AnsTHY_Aw REAL ,"			 	'計算結果 補強プレート断面Y方向
		str += "AnsTHY_b REAL ,"			 	'計算結果 ワッシャー径 Y方向
		str += "AnsTHY_X REAL ,"			 	'計算結果 補強プレート辺長さY方向
		str += "AnsTHY_Pw REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsTHY_Judg TEXT(1) ,"		  '計算結果判定 1:OK -1 NG
		str += "AnsBHX_A REAL ,"			 	'計算結果 割増係数 X方向
		str += "AnsBHX_n INTEGER(8) ,"		  '計算結果 納まり 0:OK -1:NG
		str += "AnsBHX_Aw REAL ,"			 	'計算結果 補強プレート断面X方向
		str += "AnsBHX_b REAL ,"			 	'計算結果 ワッシャー径 X方向
		str += "AnsBHX_X REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsBHX_Pw REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsBHX_Judg TEXT(1) ,"		  '計算結果判定 1:OK -1 NG
		str += "AnsBHY_A REAL ,"			 	'計算結果 割増係数 Y方向
		str += "AnsBHY_n INTEGER(8) ,"		  '計算結果 納まり 0:OK -1:NG
		str += "AnsBHY_Aw REAL ,"			 	'計算結果 補強プレート断面Y方向
		str += "AnsBHY_b REAL ,"			 	'計算結果 ワッシャー径 Y方向
		str += "AnsBHY_X REAL ,"			 	'計算結果 補強プレート辺長さY方向
		str += "AnsBHY_Pw REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsBHY_Judg TEXT(1) ,"		  '計算結果判定 1:OK -1 NG
		str += "AnsTJX_A REAL ,"			 	'計算結果 割増係数 X方向
		str += "AnsTJX_n INTEGER(8) ,"		  '計算結果 納まり 0:OK -1:NG
		str += "AnsTJX_Aw REAL ,"			 	'計算結果 補強プレート断面X方向
		str += "AnsTJX_b REAL ,"			 	'計算結果 ワッシャー径 X方向
		str += "AnsTJX_X REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsTJX_Pw REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsTJX_Judg TEXT(1) ,"		  '計算結果判定 1:OK -1 NG
		str += "AnsTJY_A REAL ,"			 	'計算結果 割増係数 Y方向
		str += "AnsTJY_n INTEGER(8) ,"		  '計算結果 納まり 0:OK -1:NG
		str += "AnsTJY_Aw REAL ,"			 	'計算結果 補強プレート断面Y方向
		str += "AnsTJY_b REAL ,"			 	'計算結果 ワッシャー径 Y方向
		str += "AnsTJY_X REAL ,"			 	'計算結果 補強プレート辺長さY方向
		str += "AnsTJY_Pw REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsTJY_Judg TEXT(1) ,"		  '計算結果判定 1:OK -1 NG
		str += "AnsBJX_A REAL ,"			 	'計算結果 割増係数 X方向
		str += "AnsBJX_n INTEGER(8) ,"		  '計算結果 納まり 0:OK -1:NG
		str += "AnsBJX_Aw REAL ,"			 	'計算結果 補強プレート断面X方向
		str += "AnsBJX_b REAL ,"			 	'計算結果 ワッシャー径 X方向
		str += "AnsBJX_X REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsBJX_Pw REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsBJX_Judg TEXT(1) ,"		  '計算結果判定 1:OK -1 NG
		str += "AnsBJY_A REAL ,"			 	'計算結果 割増係数 Y方向
		str += "AnsBJY_n INTEGER(8) ,"		  '計算結果 納まり 0:OK -1:NG
		str += "AnsBJY_Aw REAL ,"			 	'計算結果 補強プレート断面Y方向
		str += "AnsBJY_b REAL ,"			 	'計算結果 ワッシャー径 Y方向
		str += "AnsBJY_X REAL ,"			 	'計算結果 補強プレート辺長さY方向
		str += "AnsBJY_Pw REAL ,"			 	'計算結果 補強プレート辺長さX方向
		str += "AnsBJY_Judg TEXT(1) ,"		  '計算結果判定 1:OK -1 NG
		str += "ActiveFlag INTEGER(1) ,"		'データ生成に必要な条件
		' Rows are keyed by the pair (ZKAI, Fugo), so one Fugo may appear once for each ZKAI
		' value, and inserting a repeated pair violates the key.
		str += "Primary Key(ZKAI,Fugo))"
		Try
			_command.CommandText = str

			' ClearTable is called only when ExecuteNonQuery reports a negative count; any other
			' count leaves the table contents as they are.
			If _command.ExecuteNonQuery() < 0 Then
				Call ClearTable("CCCHP")
			End If
		Catch exx As Exception
			' The exception is swallowed without recording its message in _lastErrorMessage, so
			' callers see only False.
			ret = False
		End Try

		Return ret
	End Function
	' -------------------------------------------------------------------------------
	' VIEW3Dのデータをレコードに変換

	Public Function WriteVIEW3D(ByVal VIEW3Ddata As FileFormat.VIEW3DxStructure) As Integer

		' 0 is the success value; any nonzero value marks a failure and clears _succeeded further
		' down.
		Dim ret As Integer = 0

		Dim str As String

		' Open here must be matched by Close on every exit, which is why each Return below is
		' preceded by the same AutoAccess check.
		If AutoAccess Then
			Open()
		End If

		' テーブルが存在するかチェックし、無ければ作成
		Call CreateView3DTable()

		' A Nothing argument still returns 0 after the table check, so callers cannot tell it
		' apart from a successful write.
		If VIEW3Ddata Is Nothing Then
			' データなしの場合、単に終了
			If AutoAccess Then
				Call Close()
			End If
			Return ret
		End If

		' データをDBへ書き込み
		'新規追加
		str = "INSERT INTO VIEW3D("
		' The 31 column names here must stay in the same order as the 31 placeholders in VALUES
		' and have a parameter bound for each; adding a field means editing all three lists.
		str += "ViewApp,"
		str += "ViewArea,"
		str += "ViewXs,"
		str += "ViewXe,"
		str += "ViewYs,"
		str += "ViewYe,"
		str += "ViewZs,"
		str += "ViewZe,"
		str += "DrawFlagTori,"
		str += "DrawFlagRC,"
		str += "DrawFlagS,"
		str += "DrawFlagTekkin,"
		str += "DrawFlagPlateBolt,"
		str += "SegFlagRC,"
		str += "SegFlagS,"
		str += "SegFlagTekkin,"
		str += "DrawFlagSinTekkin,"
		str += "UseFlagMechRebar,"
		str += "DrawFlagMechRebar,"
		str += "SegFlagPlateBolt,"
		str += "TransparentRC,"
		str += "TransparentWall,"
		str += "TransparentSlab,"
		str += "RateKui,"
		str += "RateTekkin,"
		str += "XvlApp,"
		str += "XvlCircleDiv,"
		str += "FileNameVRML,"
		str += "FileNameXVL,"
		str += "FileNameSCviewer,"
		str += "FileName3DDXF)"

		str += " VALUES (  "
		str += "@ViewApp,"
		str += "@ViewArea,"
		str += "@ViewXs,"
		str += "@ViewXe,"
		str += "@ViewYs,"
		str += "@ViewYe,"
		str += "@ViewZs,"
		str += "@ViewZe,"
		str += "@DrawFlagTori,"
		str += "@DrawFlagRC,"
		str += "@DrawFlagS,"
		str += "@DrawFlagTekkin,"
		str += "@DrawFlagPlateBolt,"
		str += "@SegFlagRC,"
		str += "@SegFlagS,"
		str += "@SegFlagTekkin,"
		str += "@DrawFlagSinTekkin,"
		str += "@UseFlagMechRebar,"
		str += "@DrawFlagMechRebar,"
		str += "@SegFlagPlateBolt,"
		str += "@TransparentRC,"
		str += "@TransparentWall,"
		str += "@TransparentSlab,"
		str += "@RateKui,"
		str += "@RateTekkin,"
		str += "@XvlApp,"
		str += "@XvlCircleDiv,"
		str += "@FileNameVRML,"
		str += "@FileNameXVL,"
		str += "@FileNameSCviewer,"
		str += "@FileName3DDXF)"

		Try
			' _command is shared by every method of the class, so parameters left over from an
			' earlier statement are removed before binding.
			_command.Parameters.Clear()
			' The view mode, area and X/Y/Z start and end values are bound as 16-bit integers.
			_command.Parameters.Add("@ViewApp", DbType.Int16).Value = VIEW3Ddata.ViewApp
			_command.Parameters.Add("@ViewArea", DbType.Int16).Value = VIEW3Ddata.ViewArea
			_command.Parameters.Add("@ViewXs", DbType.Int16).Value = VIEW3Ddata.ViewXs
			_command.Parameters.Add("@ViewXe", DbType.Int16).Value = VIEW3Ddata.ViewXe
			_command.Parameters.Add("@ViewYs", DbType.Int16).Value = VIEW3Ddata.ViewYs
			_command.Parameters.Add("@ViewYe", DbType.Int16).Value = VIEW3Ddata.ViewYe
			_command.Parameters.Add("@ViewZs", DbType.Int16).Value = VIEW3Ddata.ViewZs
			_command.Parameters.Add("@ViewZe", DbType.Int16).Value = VIEW3Ddata.ViewZe
			_command.Parameters.Add("@DrawFlagTori", DbType.Boolean).Value = VIEW3Ddata.DrawFlagTori
			_command.Parameters.Add("@DrawFlagRC", DbType.Boolean).Value = VIEW3Ddata.DrawFlagRC
			_command.Parameters.Add("@DrawFlagS", DbType.Boolean).Value = VIEW3Ddata.DrawFlagS
			_command.Parameters.Add("@DrawFlagTekkin", DbType.Boolean).Value = VIEW3Ddata.DrawFlagTekkin
			_command.Parameters.Add("@DrawFlagPlateBolt", DbType.Boolean).Value = VIEW3Ddata.DrawFlagPlateBolt
			_command.Parameters.Add("@SegFlagRC", DbType.Boolean).Value = VIEW3Ddata.SegFlagRC
			_command.Parameters.Add("@SegFlagS", DbType.Boolean).Value = VIEW3Ddata.SegFlagS
			_command.Parameters.Add("@SegFlagTekkin", DbType.Boolean).Value = VIEW3Ddata.SegFlagTekkin
			_command.Parameters.Add("@DrawFlagSinTekkin", DbType.Boolean).Value = VIEW3Ddata.DrawFlagSinTekkin
			_command.Parameters.Add("@UseFlagMechRebar", DbType.Boolean).Value = VIEW3Ddata.UseFlagMechRebar
			_command.Parameters.Add("@DrawFlagMechRebar", DbType.Boolean).Value = VIEW3Ddata.DrawFlagMechRebar
			_command.Parameters.Add("@SegFlagPlateBolt", DbType.Boolean).Value = VIEW3Ddata.SegFlagPlateBolt
			' The transparency and rate values are bound as doubles; the file names and XvlApp are
			' bound as strings.
			_command.Parameters.Add("@TransparentRC", DbType.Double).Value = VIEW3Ddata.TransparentRC
			_command.Parameters.Add("@TransparentWall", DbType.Double).Value = VIEW3Ddata.TransparentWall
			_command.Parameters.Add("@TransparentSlab", DbType.Double).Value = VIEW3Ddata.TransparentSlab
			_command.Parameters.Add("@RateKui", DbType.Double).Value = VIEW3Ddata.RateKui
			_command.Parameters.Add("@RateTekkin", DbType.Double).Value = VIEW3Ddata.RateTekkin
			_command.Parameters.Add("@XvlApp", DbType.String).Value = VIEW3Ddata.XvlApp
			_command.Parameters.Add("@XvlCircleDiv", DbType.Int16).Value = VIEW3Ddata.XvlCircleDiv
			_command.Parameters.Add("@FileNameVRML", DbType.String).Value = VIEW3Ddata.FileNameVRML
			_command.Parameters.Add("@FileNameXVL", DbType.String).Value = VIEW3Ddata.FileNameXVL
			_command.Parameters.Add("@FileNameSCviewer", DbType.String).Value = VIEW3Ddata.FileNameSCviewer
			_command.Parameters.Add("@FileName3DDXF", DbType.String).Value = VIEW3Ddata.FileName3DDXF

			_command.CommandText = str

			' A successful single-row INSERT reports 1 affected row, which is mapped to 0 below; a
			' 0 count passes through unchanged.
			ret = _command.ExecuteNonQuery()
			If ret > 0 Then
				ret = 0
			End If

		Catch ex As SQLiteException
			' SQLite failures return the provider's error code, so the caller receives a nonzero
			' SQLite code rather than the generic value.
			ret = ex.ErrorCode
		Catch ex As Exception
			_lastErrorMessage = ex.Message
			' 10000 serves as the generic failure code for non-SQLite exceptions, and the message
			' is kept in _lastErrorMessage.
			ret = 10000
		End Try

		' Under Option Strict Off the Integer converts to Boolean, so any nonzero code, including
		' a SQLite error code, counts as True; _succeeded is only ever cleared here, never set
		' back to True.
		If ret Then
			_succeeded = False
		End If

		' Close runs after both Catch blocks, so the connection is released whether or not the
		' insert failed.
		If AutoAccess Then
			Call Close()
		End If

		Return ret

	End Function
	' ---------------------------------------------------------------
	'		View3Dの読み込み
	' ---------------------------------------------------------------
	Public Function ReadVIEW3D(ByRef VIEW3Ddata As FileFormat.VIEW3DxStructure) As Integer
		' The return codes follow the same scheme as WriteVIEW3D: 0 on success, a SQLite error
		' code, or 10000.
		Dim ret As Integer = 0
		Dim str As String
		Dim dr As SQLiteDataReader
		Dim rec As Integer

		' The caller's reference is replaced with a new instance just below, so even the early
		' return hands back a non-Nothing object holding default values.
		If AutoAccess Then
			Call Open()
		End If

		' VIEW3Dクラスのインスタンス作成
		VIEW3Ddata = New FileFormat.VIEW3DxStructure

		' When the count is below 1, the method returns 0 with the default instance, so an empty
		' table is treated as success rather than as an error.
		rec = GetRecordNumber("VIEW3D", "")
		If rec < 1 Then
			If AutoAccess Then
				Call Close()
			End If
			Return 0
		End If

		str = "SELECT * FROM VIEW3D"
		Try
			_command.CommandText = str
			dr = _command.ExecuteReader()
			' rec is reused as a counter of rows processed, starting at 1 so that a value of 2 or
			' more means at least one row was read.
			rec = 1
			While (True)
				' The loop ignores Read's return value and depends on HasRows being False to stop.
				dr.Read()
				If dr.HasRows = False Then
					Exit While
				End If

				' Null columns are skipped, so the matching property keeps its default from the
				' new instance.
				For i As Integer = 0 To dr.FieldCount - 1
					If Not (dr.IsDBNull(i)) Then
						' Fields are matched by column name, so column order in the table does not
						' matter and unknown columns are ignored. If the table holds two rows,
						' each pass overwrites the properties and the second row's values win.
						Select Case dr.GetName(i)
							' dr.Item returns Object, and Option Strict Off converts it implicitly
							' to each property's type; a value that cannot convert throws and
							' lands in the generic Catch with code 10000.
							Case "ViewApp" : VIEW3Ddata.ViewApp = dr.Item("ViewApp")
							Case "ViewArea" : VIEW3Ddata.ViewArea = dr.Item("ViewArea")
							Case "ViewXs" : VIEW3Ddata.ViewXs = dr.Item("ViewXs")
							Case "ViewXe" : VIEW3Ddata.ViewXe = dr.Item("ViewXe")
							Case "ViewYs" : VIEW3Ddata.ViewYs = dr.Item("ViewYs")
							Case "ViewYe" : VIEW3Ddata.ViewYe = dr.Item("ViewYe")
							Case "ViewZs" : VIEW3Ddata.ViewZs = dr.Item("ViewZs")
							Case "ViewZe" : VIEW3Ddata.ViewZe = dr.Item("ViewZe")
							Case "DrawFlagTori" : VIEW3Ddata.DrawFlagTori = dr.Item("DrawFlagTori")
							Case "DrawFlagRC" : VIEW3Ddata.DrawFlagRC = dr.Item("DrawFlagRC")
							Case "DrawFlagS" : VIEW3Ddata.DrawFlagS = dr.Item("DrawFlagS")
							Case "DrawFlagTekkin" : VIEW3Ddata.DrawFlagTekkin = dr.Item("DrawFlagTekkin")
							Case "DrawFlagPlateBolt" : VIEW3Ddata.DrawFlagPlateBolt = dr.Item("DrawFlagPlateBolt")
							Case "SegFlagRC" : VIEW3Ddata.SegFlagRC = dr.Item("SegFlagRC")
							Case "SegFlagS" : VIEW3Ddata.SegFlagS = dr.Item("SegFlagS")
							Case "SegFlagTekkin" : VIEW3Ddata.SegFlagTekkin = dr.Item("SegFlagTekkin")
							Case "DrawFlagSinTekkin" : VIEW3Ddata.DrawFlagSinTekkin = dr.Item("DrawFlagSinTekkin")
							Case "UseFlagMechRebar" : VIEW3Ddata.UseFlagMechRebar = dr.Item("UseFlagMechRebar")
							Case "DrawFlagMechRebar" : VIEW3Ddata.DrawFlagMechRebar = dr.Item("DrawFlagMechRebar")
							Case "SegFlagPlateBolt" : VIEW3Ddata.SegFlagPlateBolt = dr.Item("SegFlagPlateBolt")
							Case "TransparentRC" : VIEW3Ddata.TransparentRC = dr.Item("TransparentRC")
							Case "TransparentWall" : VIEW3Ddata.TransparentWall = dr.Item("TransparentWall")
							Case "TransparentSlab" : VIEW3Ddata.TransparentSlab = dr.Item("TransparentSlab")
							Case "RateKui" : VIEW3Ddata.RateKui = dr.Item("RateKui")
							Case "RateTekkin" : VIEW3Ddata.RateTekkin = dr.Item("RateTekkin")
							Case "XvlApp" : VIEW3Ddata.XvlApp = dr.Item("XvlApp")
							Case "XvlCircleDiv" : VIEW3Ddata.XvlCircleDiv = dr.Item("XvlCircleDiv")
							Case "FileNameVRML" : VIEW3Ddata.FileNameVRML = dr.Item("FileNameVRML")
							Case "FileNameXVL" : VIEW3Ddata.FileNameXVL = dr.Item("FileNameXVL")
							Case "FileNameSCviewer" : VIEW3Ddata.FileNameSCviewer = dr.Item("FileNameSCviewer")
							Case "FileName3DDXF" : VIEW3Ddata.FileName3DDXF = dr.Item("FileName3DDXF")
						End Select

					End If
				Next

				' After one row rec is 2, after two rows it is 3.
				rec += 1
			End While

			' The count check above already found at least one record, so reaching this point with
			' rec still 1 means no row was read, and the method reports 10000.
			If rec < 2 Then
				ret = 10000
			End If
			dr.Close()

		Catch ex As SQLiteException
			ret = ex.ErrorCode
		Catch ex As Exception
			_lastErrorMessage = ex.Message
			ret = 10000
		End Try

		' As in WriteVIEW3D, any nonzero code clears _succeeded before the connection is closed.
		If ret Then
			_succeeded = False
		End If

		If AutoAccess Then
			Call Close()
		End If

		Return ret

	End Function

End Class
End Namespace
