' Reads one row of layout settings from an SQLite table into a caller's structure, using four
' private loaders that differ only in table name, structure type and the columns they copy. Each
' loader builds a SELECT on TblID against the "Tbl"-prefixed table when bTmp is True, or the
' unprefixed one otherwise. It runs the query through the shared _command, copies every non-NULL
' recognised column by name, and reports the outcome as an integer code. The loaders share
' _command and _lastErrorMessage with the rest of the Database class, so each call overwrites the
' command text left by any earlier query. Option Strict Off lets the Object values from the reader
' be assigned straight to typed fields.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database


#Region "見積一覧作成モード選択情報取得"
	''' <summary>見積一覧作成モード選択情報テーブルから見積一覧作成モード選択情報を取得する関数</summary>
	''' <param name="nTblID">[IN]選択情報インデックス[1,2]</param>
	''' <param name="nt">[OUT]見積一覧作成モード選択情報構造体</param>
	''' <param name="bTmp">[IN]True->Tempバージョン false->Permanentバージョン</param>
	''' <returns>0:正常終了 10000：見積一覧作成モード選択情報取得失敗 
	'''  0以外：異常終了</returns>
	''' <remarks></remarks>
	Private Function LoadEstMojiListGGG(ByVal nTblID As Integer, ByRef nt As FileFormat.EstMojiListGGGxStructure, ByVal bTmp As Boolean) As Integer

		' Stays 0 only when a row is found and no exception occurs; every other path replaces it
		' with 10000 or an SQLite error code.
		Dim nRet As Integer = 0
		Dim strSQL As String
		Dim strWhere As String
		Dim cR As SQLiteDataReader
		Dim strTableName As String
		Dim bExist As Boolean = False
		Dim strName As String

		' The output is replaced with a new structure before any query, so after a failure the
		' caller gets defaults rather than leftover values, and fields whose columns are NULL or
		' absent also keep those defaults.
		nt = New FileFormat.EstMojiListGGGxStructure

		If bTmp = True Then
			strTableName = "TblEstMojiListGGG"
		Else
			strTableName = "EstMojiListGGG"
		End If

		'SELECT文の生成
		strWhere = " WHERE TblID=" & nTblID
		' Example: with bTmp True and nTblID 2 this gives "Select * FROM TblEstMojiListGGG WHERE
		' TblID=2"; with bTmp False and the same ID it reads EstMojiListGGG instead.
		strSQL = "Select * FROM " & strTableName & strWhere

		Try
			'データベースアクセスコマンドオブジェクトに、SQL文を設定
			_command.CommandText = strSQL

			'問い合わせ結果をセット
			cR = _command.ExecuteReader()

			'データの読み込み
			cR.Read()

			'１件もレコードがない場合、データリーダーのHasRowsはFalse
			If cR.HasRows = True Then

				'データセット
				For i As Integer = 0 To cR.FieldCount - 1
					' NULL columns are skipped so the structure's default stays in place and no
					' DBNull conversion is attempted.
					If cR.IsDBNull(i) = False Then
						strName = cR.GetName(i)
						' Matching on the column name rather than its position means column order
						' in the table does not matter; columns with no Case here, such as TblID,
						' are ignored. A value the field type cannot hold throws, and the general
						' handler turns that into 10000.
						Select Case strName
							Case "TitleGGG"
								nt.TitleGGG = cR.Item("TitleGGG")
							Case "TitleCGG"
								nt.TitleCGG = cR.Item("TitleCGG")
							Case "TitleBBB"
								nt.TitleBBB = cR.Item("TitleBBB")
							Case "TitleCBB"
								nt.TitleCBB = cR.Item("TitleCBB")
							Case "LayoutMode"
								nt.LayoutMode = cR.Item("LayoutMode")
							Case "Waku1DanRow"
								nt.Waku1DanRow = cR.Item("Waku1DanRow")
							Case "Waku1Width1"
								nt.Waku1Width1 = cR.Item("Waku1Width1")
							Case "Waku1Width2"
								nt.Waku1Width2 = cR.Item("Waku1Width2")
							Case "Waku1Height1"
								nt.Waku1Height1 = cR.Item("Waku1Height1")
							Case "Waku1Height2"
								nt.Waku1Height2 = cR.Item("Waku1Height2")
							Case "Waku2Yobi"
								nt.Waku2Yobi = cR.Item("Waku2Yobi")
							Case "Waku2Bikou"
								nt.Waku2Bikou = cR.Item("Waku2Bikou")
							Case "Waku2Width1"
								nt.Waku2Width1 = cR.Item("Waku2Width1")
							Case "Waku2Width2"
								nt.Waku2Width2 = cR.Item("Waku2Width2")
							Case "Waku2Width3"
								nt.Waku2Width3 = cR.Item("Waku2Width3")
							Case "Waku2Width4"
								nt.Waku2Width4 = cR.Item("Waku2Width4")
							Case "Waku2Width5"
								nt.Waku2Width5 = cR.Item("Waku2Width5")
							Case "Waku2Height1"
								nt.Waku2Height1 = cR.Item("Waku2Height1")
							Case "Waku2Height2"
								nt.Waku2Height2 = cR.Item("Waku2Height2")
						End Select
					End If
				Next
				' Only the row reached by the single Read is copied; if several rows share the
				' TblID, the rest are not examined.
				bExist = True

			End If

			cR.Close()

			' An empty result raises no exception, so this check is what turns "no row for this
			' TblID" into 10000.
			If bExist = False Then
				'DBエラー
				nRet = 10000

			End If

		Catch ex As System.Data.SQLite.SQLiteException
			' The SQLite error code is returned as is, giving callers a value other than 0 and
			' 10000; this path returns the code only.
			nRet = ex.ErrorCode

		Catch ex As Exception
			' Any other failure, including a failed value conversion, records its message and maps
			' to 10000, the same code used for a missing row.
			_lastErrorMessage = ex.Message
			nRet = 10000
		Finally
			' Closes the reader when an exception skipped the normal Close; on the normal path
			' IsClosed is already True and nothing happens.
			If cR IsNot Nothing AndAlso Not cR.IsClosed Then
				cR.Close()
			End If
		End Try

		Return nRet

	End Function
	''' <summary>見積一覧作成モード選択情報テーブルから見積一覧作成モード選択情報を取得する関数</summary>
	''' <param name="nTblID">[IN]選択情報インデックス[1,2]</param>
	''' <param name="nt">[OUT]見積一覧作成モード選択情報構造体</param>
	''' <param name="bTmp">[IN]True->Tempバージョン false->Permanentバージョン</param>
	''' <returns>0:正常終了 10000：見積一覧作成モード選択情報取得失敗 
	'''  0以外：異常終了</returns>
	''' <remarks></remarks>
	Private Function LoadEstMojiListBRA(ByVal nTblID As Integer, ByRef nt As FileFormat.EstMojiListBRAxStructure, ByVal bTmp As Boolean) As Integer

		Dim nRet As Integer = 0
		Dim strSQL As String
		Dim strWhere As String
		Dim cR As SQLiteDataReader
		Dim strTableName As String
		Dim bExist As Boolean = False
		Dim strName As String

		' Same flow as LoadEstMojiListGGG, reading the BRA tables into a fresh
		' EstMojiListBRAxStructure.
		nt = New FileFormat.EstMojiListBRAxStructure

		If bTmp = True Then
			strTableName = "TblEstMojiListBRA"
		Else
			strTableName = "EstMojiListBRA"
		End If

		'SELECT文の生成
		strWhere = " WHERE TblID=" & nTblID
		strSQL = "Select * FROM " & strTableName & strWhere

		Try
			'データベースアクセスコマンドオブジェクトに、SQL文を設定
			_command.CommandText = strSQL

			'問い合わせ結果をセット
			cR = _command.ExecuteReader()

			'データの読み込み
			cR.Read()

			'１件もレコードがない場合、データリーダーのHasRowsはFalse
			If cR.HasRows = True Then

				'データセット
				For i As Integer = 0 To cR.FieldCount - 1
					If cR.IsDBNull(i) = False Then
						strName = cR.GetName(i)
						' Only the title, two width columns and two height columns are copied; any
						' other non-NULL column is passed over.
						Select Case strName
							Case "Title"
								nt.Title = cR.Item("Title")
							Case "WakuWidth1"
								nt.WakuWidth1 = cR.Item("WakuWidth1")
							Case "WakuWidth2"
								nt.WakuWidth2 = cR.Item("WakuWidth2")
							Case "WakuHeight1"
								nt.WakuHeight1 = cR.Item("WakuHeight1")
							Case "WakuHeight2"
								nt.WakuHeight2 = cR.Item("WakuHeight2")
						End Select
					End If
				Next
				bExist = True

			End If

			cR.Close()

			If bExist = False Then
				'DBエラー
				nRet = 10000

			End If

		Catch ex As System.Data.SQLite.SQLiteException
			' As in the first loader, SQLite failures return their own code while other exceptions
			' become 10000.
			nRet = ex.ErrorCode

		Catch ex As Exception
			_lastErrorMessage = ex.Message
			nRet = 10000
		Finally
			If cR IsNot Nothing AndAlso Not cR.IsClosed Then
				cR.Close()
			End If
		End Try

		Return nRet

	End Function
	''' <summary>見積一覧作成モード選択情報テーブルから見積一覧作成モード選択情報を取得する関数</summary>
	''' <param name="nTblID">[IN]選択情報インデックス[1,2]</param>
	''' <param name="nt">[OUT]見積一覧作成モード選択情報構造体</param>
	''' <param name="bTmp">[IN]True->Tempバージョン false->Permanentバージョン</param>
	''' <returns>0:正常終了 10000：見積一覧作成モード選択情報取得失敗 
	'''  0以外：異常終了</returns>
	''' <remarks></remarks>
	Private Function LoadEstMojiListWWW(ByVal nTblID As Integer, ByRef nt As FileFormat.EstMojiListWWWxStructure, ByVal bTmp As Boolean) As Integer

		Dim nRet As Integer = 0
		Dim strSQL As String
		Dim strWhere As String
		Dim cR As SQLiteDataReader
		Dim strTableName As String
		Dim bExist As Boolean = False
		Dim strName As String

		' Same flow again for the WWW tables.
		nt = New FileFormat.EstMojiListWWWxStructure

		If bTmp = True Then
			strTableName = "TblEstMojiListWWW"
		Else
			strTableName = "EstMojiListWWW"
		End If

		'SELECT文の生成
		strWhere = " WHERE TblID=" & nTblID
		strSQL = "Select * FROM " & strTableName & strWhere

		Try
			'データベースアクセスコマンドオブジェクトに、SQL文を設定
			_command.CommandText = strSQL

			'問い合わせ結果をセット
			cR = _command.ExecuteReader()

			'データの読み込み
			cR.Read()

			'１件もレコードがない場合、データリーダーのHasRowsはFalse
			If cR.HasRows = True Then

				'データセット
				For i As Integer = 0 To cR.FieldCount - 1
					If cR.IsDBNull(i) = False Then
						strName = cR.GetName(i)
						Select Case strName
							Case "Title"
								nt.Title = cR.Item("Title")
							Case "RowsO"
								nt.RowsO = cR.Item("RowsO")
							Case "OnOffO"
								nt.OnOffO = cR.Item("OnOffO")
							Case "RowsI"
								nt.RowsI = cR.Item("RowsI")

							Case "OnOffI"
								nt.OnOffI = cR.Item("OnOffI")
							Case "RowsB"
								nt.RowsB = cR.Item("RowsB")
							Case "OnOffB"
								nt.OnOffB = cR.Item("OnOffB")
							Case "WakuWidth1"
								nt.WakuWidth1 = cR.Item("WakuWidth1")
							Case "WakuWidth2"
								nt.WakuWidth2 = cR.Item("WakuWidth2")
							Case "WakuWidth3"
								nt.WakuWidth3 = cR.Item("WakuWidth3")
							Case "WakuWidth4"
								nt.WakuWidth4 = cR.Item("WakuWidth4")
							Case "WakuWidth5"
								nt.WakuWidth5 = cR.Item("WakuWidth5")
							Case "WakuWidth6"
								nt.WakuWidth6 = cR.Item("WakuWidth6")
							Case "WakuWidth7"
								nt.WakuWidth7 = cR.Item("WakuWidth7")
							Case "WakuWidth8"
								nt.WakuWidth8 = cR.Item("WakuWidth8")
							Case "WakuWidth9"
								nt.WakuWidth9 = cR.Item("WakuWidth9")
							Case "WakuHeight1"
								nt.WakuHeight1 = cR.Item("WakuHeight1")
							Case "WakuHeight2"
								nt.WakuHeight2 = cR.Item("WakuHeight2")
						End Select
					End If
				Next
				' Set once a row exists, even if every column was NULL and the structure holds
				' only defaults, so such a row still returns 0.
				bExist = True
			End If

			cR.Close()

			If bExist = False Then
				'DBエラー
				nRet = 10000

			End If

		Catch ex As System.Data.SQLite.SQLiteException
			nRet = ex.ErrorCode

		Catch ex As Exception
			_lastErrorMessage = ex.Message
			nRet = 10000
		Finally
			If cR IsNot Nothing AndAlso Not cR.IsClosed Then
				cR.Close()
			End If
		End Try

		Return nRet

	End Function
	''' <summary>見積一覧作成モード選択情報テーブルから見積一覧作成モード選択情報を取得する関数</summary>
	''' <param name="nTblID">[IN]選択情報インデックス[1,2]</param>
	''' <param name="nt">[OUT]見積一覧作成モード選択情報構造体</param>
	''' <param name="bTmp">[IN]True->Tempバージョン false->Permanentバージョン</param>
	''' <returns>0:正常終了 10000：見積一覧作成モード選択情報取得失敗 
	'''  0以外：異常終了</returns>
	''' <remarks></remarks>
	Private Function LoadEstMojiListBWW(ByVal nTblID As Integer, ByRef nt As FileFormat.EstMojiListBWWxStructure, ByVal bTmp As Boolean) As Integer

		Dim nRet As Integer = 0
		Dim strSQL As String
		Dim strWhere As String
		Dim cR As SQLiteDataReader
		Dim strTableName As String
		Dim bExist As Boolean = False
		Dim strName As String

		' Same flow for the BWW tables, which have nine width columns and two height columns
		' besides the title.
		nt = New FileFormat.EstMojiListBWWxStructure

		If bTmp = True Then
			strTableName = "TblEstMojiListBWW"
		Else
			strTableName = "EstMojiListBWW"
		End If

		'SELECT文の生成
		strWhere = " WHERE TblID=" & nTblID
		strSQL = "Select * FROM " & strTableName & strWhere

		Try
			'データベースアクセスコマンドオブジェクトに、SQL文を設定
			_command.CommandText = strSQL

			'問い合わせ結果をセット
			cR = _command.ExecuteReader()

			'データの読み込み
			cR.Read()

			'１件もレコードがない場合、データリーダーのHasRowsはFalse
			If cR.HasRows = True Then

				'データセット
				For i As Integer = 0 To cR.FieldCount - 1
					If cR.IsDBNull(i) = False Then
						strName = cR.GetName(i)
						Select Case strName
							Case "Title"
								nt.Title = cR.Item("Title")
							Case "WakuWidth1"
								nt.WakuWidth1 = cR.Item("WakuWidth1")
							Case "WakuWidth2"
								nt.WakuWidth2 = cR.Item("WakuWidth2")
							Case "WakuWidth3"
								nt.WakuWidth3 = cR.Item("WakuWidth3")
							Case "WakuWidth4"
								nt.WakuWidth4 = cR.Item("WakuWidth4")
							Case "WakuWidth5"
								nt.WakuWidth5 = cR.Item("WakuWidth5")
							Case "WakuWidth6"
								nt.WakuWidth6 = cR.Item("WakuWidth6")
							Case "WakuWidth7"
								nt.WakuWidth7 = cR.Item("WakuWidth7")
							Case "WakuWidth8"
								nt.WakuWidth8 = cR.Item("WakuWidth8")
							Case "WakuWidth9"
								nt.WakuWidth9 = cR.Item("WakuWidth9")
							Case "WakuHeight1"
								nt.WakuHeight1 = cR.Item("WakuHeight1")
							Case "WakuHeight2"
								nt.WakuHeight2 = cR.Item("WakuHeight2")
						End Select
					End If
				Next
				bExist = True

			End If

			cR.Close()

			If bExist = False Then
				'DBエラー
				nRet = 10000

			End If

		Catch ex As System.Data.SQLite.SQLiteException
			nRet = ex.ErrorCode

		Catch ex As Exception
			_lastErrorMessage = ex.Message
			nRet = 10000
		Finally
			If cR IsNot Nothing AndAlso Not cR.IsClosed Then
				cR.Close()
			End If
		End Try

		' 0 means a row for nTblID was found in the chosen table; 10000 covers both a missing row
		' and non-SQLite exceptions, so this value alone cannot tell them apart.
		Return nRet

	End Function
#End Region

End Class
End Namespace
