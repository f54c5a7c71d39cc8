' Reads one row of drawing-output settings for a TblID from either TblEstOutJwcad or EstOutJwcad
' into an EstOutJwcxStructure, then calls LoadLayerRecords to fill its Layer member. It runs its
' queries through the shared _command and returns an integer status code.
Imports System.Data.SQLite
Imports FileFormat = GarroLor.FileFormat

Namespace GarroLor
Partial Public Class Database


    ''' <summary>
    ''' [TblEstOut**]テーブルから[**]計上項目リスト用の情報を読込む (*：「Top」,「Jwcad」)
    ''' </summary>
    ''' <param name="TblID">算定外項目TblID</param>
    ''' <param name="Jwcad_data">算定外項目情報</param>
    ''' <returns>0:正常終了 10000:未取得 0以外:異常終了</returns>
    ''' <remarks></remarks>
    Private Function LoadEstOutJwcad(ByVal TblID As Integer,
                            ByRef Jwcad_data As FileFormat.EstOutJwcxStructure,
                            ByVal IsTop As Boolean) As Integer

        Dim EstOutJwcad_Data_flg As Boolean = False

        Dim Temporary_EstOutJwcad_Sql As String
        Dim WhereJwcad_Sql As String
        Dim Jwcad_Sql As String

        Dim dr As SQLiteDataReader = Nothing

        Jwcad_data = New FileFormat.EstOutJwcxStructure

        ' IsTop picks the table, and the same flag goes to LoadLayerRecords so both reads use the
        ' matching table set.
        If IsTop Then
            Temporary_EstOutJwcad_Sql = "TblEstOutJwcad"
        Else
            Temporary_EstOutJwcad_Sql = "EstOutJwcad"
        End If

        WhereJwcad_Sql = " WHERE TblID=" & TblID

        Jwcad_Sql = "Select * FROM " & _
                    Temporary_EstOutJwcad_Sql & WhereJwcad_Sql

        Try
            '[TblEstOut**]からJwcadデータを取得する
            _command.CommandText = Jwcad_Sql
            dr = _command.ExecuteReader

            ' Only the first row is used, so any other rows with this TblID are ignored.
            dr.Read()
            If dr.HasRows Then
                For i As Integer = 0 To dr.FieldCount - 1
                    ' NULL columns are skipped and keep the default values of the new structure
                    ' created above.
                    If Not dr.IsDBNull(i) Then
                        Select Case dr.GetName(i)
                            Case "PARAM1"
                                Jwcad_data.PARAM1 = CDbl(dr("PARAM1"))

                            Case "PARAM2"
                                Jwcad_data.PARAM2 = CDbl(dr("PARAM2"))

                            Case "PARAM3"
                                Jwcad_data.PARAM3 = CDbl(dr("PARAM3"))

                            Case "PARAM4"
                                Jwcad_data.PARAM4 = CInt(dr("PARAM4"))

                            Case "PARAM5"
                                Jwcad_data.PARAM5 = CInt(dr("PARAM5"))

                            Case "PARAM6"
                                Jwcad_data.PARAM6 = CInt(dr("PARAM6"))

                            Case "SunpoMaruD"
                                Jwcad_data.SunpoMaruD = CDbl(dr("SunpoMaruD"))

                        End Select
                    End If

                Next

                EstOutJwcad_Data_flg = True
            End If

            dr.Close()

            ' If no row was found, the method returns 10000; otherwise it returns whatever
            ' LoadLayerRecords returns.
            If Not EstOutJwcad_Data_flg Then
                Return 10000
            Else
                Return LoadLayerRecords(TblID, Jwcad_data.Layer, IsTop)
            End If

        Catch ex As System.Data.SQLite.SQLiteException
            ' SQLite errors return the provider's ErrorCode, while any other exception saves its
            ' message and returns 10000, the same code as when no row is found.
            Return ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Return 10000

        Finally
            ' Closes the reader when an exception skips the normal Close above.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If

        End Try

    End Function

End Class
End Namespace
