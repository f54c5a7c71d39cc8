' Reads rows of the EstDrawInsertFuseJiku SQLite table into one structure passed by reference,
' optionally filtered by ZumenBaseKind. When AutoAccess is set, the method opens the connection
' itself and closes it on every exit path. It first counts matching rows with GetRecordNumber,
' then runs the SELECT through the shared _command and copies each non-null column by name into
' rdata. The result is a return code: 0 on success or no rows, the SQLite error code, or 10000;
' any nonzero code also clears _succeeded.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite

Namespace GarroLor
    Partial Public Class Database

        '２．１．１．２	[EstDrawInsertFuseJiku] （見積結果のスパン伏せ図の軸線）
        Function ReadEstEstDrawInsert(BaseKind As Integer, ByRef rdata As FileFormat.EstDrawInsertFuseJikuxStructure) As Integer
            ' ret starts at 0, which is the success value returned unless the read below sets an
            ' error.
            Dim ret As Integer

            Dim w1 As String
            Dim sql As String = ""
            Dim tn As String = "EstDrawInsertFuseJiku"
            Dim cnt As Integer

            If AutoAccess = True Then Open()

            w1 = "SELECT * FROM " & tn
            ' sql holds only the WHERE clause, so it can be reused for the count and appended to
            ' the SELECT; BaseKind 0 means no filter. For example, BaseKind 3 yields "SELECT *
            ' FROM EstDrawInsertFuseJiku WHERE ZumenBaseKind=3".
            If BaseKind <> 0 Then sql = " WHERE ZumenBaseKind=" & BaseKind
            cnt = GetRecordNumber(tn, sql)
            ' With no matching rows the method returns 0 and leaves rdata exactly as the caller
            ' passed it, so callers cannot tell "empty" from "read" by the return value alone.
            If cnt < 1 Then
                If ret <> 0 Then _succeeded = False
                If AutoAccess = True Then Close()
                Return 0
            End If

            ' rdata is replaced only once rows are known to exist; any column that is NULL or not
            ' listed below keeps the constructor's value.
            rdata = New FileFormat.EstDrawInsertFuseJikuxStructure(BaseKind)

            If BaseKind <> 0 Then w1 = w1 & sql

            Dim dr As SQLiteDataReader = Nothing
            Try
                _command.CommandText = w1
                dr = _command.ExecuteReader
                ' cnt is reused as a row counter starting at 1, so after n rows it holds n+1.
                cnt = 1

                Do

                    If Not dr.Read() Then
                        Exit Do
                    End If
                    ' Every row writes into the same rdata, so when several rows match, each field
                    ' ends with the value from the last row that had it non-null.
                    For i As Integer = 0 To dr.FieldCount - 1
                        If Not dr.IsDBNull(i) Then
                            Dim kn As String = dr.GetName(i)
                            Select Case kn
                                ' dr.Item returns Object; with Option Strict Off it is converted
                                ' to the field's type at run time, and a failed conversion lands
                                ' in the general Exception handler.
                                Case "ID" : rdata.ID = dr.Item("ID")
                                Case "ZumenBaseKind" : rdata.ZumenBaseKind = dr.Item("ZumenBaseKind")
                                Case "Ipos" : rdata.Ipos = dr.Item("Ipos")
                                Case "Title1" : rdata.Title1 = dr.Item("Title1")
                                Case "Title2" : rdata.Title2 = dr.Item("Title2")
                                Case "Title3" : rdata.Title3 = dr.Item("Title3")
                                Case "Xs" : rdata.Xs = dr.Item("Xs")
                                Case "Xe" : rdata.Xe = dr.Item("Xe")
                                Case "Ys" : rdata.Ys = dr.Item("Ys")
                                Case "Ye" : rdata.Ye = dr.Item("Ye")
                                Case "XXs" : rdata.XXs = dr.Item("XXs")
                                Case "XXe" : rdata.XXe = dr.Item("XXe")
                                Case "XYs" : rdata.XYs = dr.Item("XYs")
                                Case "XYe" : rdata.XYe = dr.Item("XYe")
                                Case "YXs" : rdata.YXs = dr.Item("YXs")
                                Case "YXe" : rdata.YXe = dr.Item("YXe")
                                Case "YYs" : rdata.YYs = dr.Item("YYs")
                                Case "YYe" : rdata.YYe = dr.Item("YYe")
                                Case "Zs" : rdata.Zs = dr.Item("Zs")
                                Case "Ze" : rdata.Ze = dr.Item("Ze")
                                Case "ViewRCZ" : rdata.ViewRCZ = dr.Item("ViewRCZ")
                                Case "ViewSZ" : rdata.ViewSZ = dr.Item("ViewSZ")
                                Case "Idst" : rdata.Idst = dr.Item("Idst")
                                Case "Ikyori" : rdata.Ikyori = dr.Item("Ikyori")
                                Case "Scale1" : rdata.Scale1 = dr.Item("Scale1")
                                Case "Scale2" : rdata.Scale2 = dr.Item("Scale2")
                                Case "ZumenOnOff1" : rdata.ZumenOnOff1 = dr.Item("ZumenOnOff1")
                                Case "ZumenOnOff2" : rdata.ZumenOnOff2 = dr.Item("ZumenOnOff2")
                                Case "ZumenOnOff3" : rdata.ZumenOnOff3 = dr.Item("ZumenOnOff3")
                                Case "SpaceOnOffL" : rdata.SpaceOnOffL = dr.Item("SpaceOnOffL")
                                Case "SpaceOnOffD" : rdata.SpaceOnOffD = dr.Item("SpaceOnOffD")
                                Case "SpaceOnOffR" : rdata.SpaceOnOffR = dr.Item("SpaceOnOffR")
                                Case "SpaceOnOffU" : rdata.SpaceOnOffU = dr.Item("SpaceOnOffU")
                                Case "LevelOnOffFGG" : rdata.LevelOnOffFGG = dr.Item("LevelOnOffFGG")
                                Case "LevelOnOffFBB" : rdata.LevelOnOffFBB = dr.Item("LevelOnOffFBB")
                                Case "LevelOnOffGGG" : rdata.LevelOnOffGGG = dr.Item("LevelOnOffGGG")
                                Case "LevelOnOffBBB" : rdata.LevelOnOffBBB = dr.Item("LevelOnOffBBB")
                                Case "LevelOnOffFSS" : rdata.LevelOnOffFSS = dr.Item("LevelOnOffFSS")
                                Case "LevelOnOffSSS" : rdata.LevelOnOffSSS = dr.Item("LevelOnOffSSS")
                                Case "LevelFGG" : rdata.LevelFGG = dr.Item("LevelFGG")
                                Case "LevelFBB" : rdata.LevelFBB = dr.Item("LevelFBB")
                                Case "LevelGGG" : rdata.LevelGGG = dr.Item("LevelGGG")
                                Case "LevelBBB" : rdata.LevelBBB = dr.Item("LevelBBB")
                                Case "LevelFSS" : rdata.LevelFSS = dr.Item("LevelFSS")
                                Case "LevelSSS" : rdata.LevelSSS = dr.Item("LevelSSS")
                                Case "BoxROnOff" : rdata.BoxROnOff = dr.Item("BoxROnOff")

                                Case "TableVersion" : rdata.TableVersion = dr.Item("TableVersion")
                                Case "NotDrawHidden" : rdata.NotDrawHidden = dr.Item("NotDrawHidden")

                            End Select
                        End If
                    Next

                    cnt = cnt + 1

                Loop

                ' Guards the case where the count found rows but the reader returned none, giving
                ' error 10000.
                If cnt < 2 Then ret = 10000     'レコードがなかった場合、エラーにする

                dr.Close()
            Catch ex As SQLiteException
                ' Only the SQLite error code is kept here; _lastErrorMessage is set only for other
                ' exceptions.
                ret = ex.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ret = 10000
            Finally
                ' Closes the reader when an exception skipped the normal dr.Close above.
                If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            End Try
            ' Marks failure on the shared _succeeded flag before the connection is closed.
            If ret <> 0 Then _succeeded = False
            If AutoAccess = True Then Close()

            Return ret
        End Function

    End Class
End Namespace
