' Loads KOBTHAI table rows into a 1-based array of KOBTHAIxStructure, copying each non-null column
' by name onto the matching nested field. When AutoAccess is set, it opens the connection itself
' and closes it on every exit path. It sizes the array from GetRecordNumber before running the
' query. If the secondary member calculation flag is on, it then loads each record's point, line,
' triangle and trapezoid loads by GID. Failures become a nonzero return code and clear _succeeded.
Option Strict Off
Option Explicit On


Imports System.Data.SQLite
Imports SCLIB4
Imports BasicTool
Imports System.Runtime.InteropServices

Namespace GarroLor
Partial Public Class Database



#Region "KOBTHAIへのアクセス"

    '部分の共通データベースから指定したレコードを取り出す
    Public Function ReadKOBTHAI(ByRef rdatas() As FileFormat.KOBTHAIxStructure, Optional whereinfo As String = "Select * FROM KOBTHAI") As Integer
        ReadKOBTHAI = 0
        ' Gives the caller a valid array even on the early return; index 0 is never filled.
        ReDim rdatas(0)
        If AutoAccess = True Then Open()
        ' The count uses the whole table with an empty condition, not whereinfo, so a filtered
        ' query can leave trailing slots holding freshly constructed structures.
        Dim Num As Integer = GetRecordNumber("KOBTHAI", "")
        If Num < 1 Then
            If AutoAccess = True Then Close()
            Return 0
        End If
        ' Slots 1 to Num are used, so the array needs Num+1 elements; for example, 5 records give
        ' indices 0 to 5.
        ReDim rdatas(Num)
        Dim i As Integer
        ' Every used slot gets a new structure before any field is written into it.
        For i = 1 To Num
            rdatas(i) = New FileFormat.KOBTHAIxStructure
        Next
        Try
            _command.CommandText = whereinfo
            Dim r As SQLiteDataReader = Nothing
            r = _command.ExecuteReader()
            ' Num is reused here as the 1-based write cursor; after the loop it sits one past the
            ' last row filled.
            Num = 1
            Do
                r.Read()
                ' The loop ends only through this HasRows check.
                If r.HasRows = False Then
                    Exit Do
                End If
                ' Columns are matched by name rather than position, so any column order works,
                ' unknown columns are skipped, and NULL columns leave the field at its constructed
                ' value.
                For i = 0 To r.FieldCount - 1
                    If Not r.IsDBNull(i) Then
                        Dim readstr As String
                        readstr = r.GetName(i)
                        Select Case readstr
                            ' Option Strict Off lets each Object from the reader convert
                            ' implicitly to the field's type.
                            Case "GID" : rdatas(Num).GID = r("GID")
                            Case "SNodeID" : rdatas(Num).SNodeID = r("SNodeID")
                            Case "ENodeID" : rdatas(Num).ENodeID = r("ENodeID")
                            Case "Fugo" : rdatas(Num).Fugo = r("Fugo")
                            Case "OffsetRC_SX" : rdatas(Num).OffsetRC.SX = r("OffsetRC_SX")
                            Case "OffsetRC_SY" : rdatas(Num).OffsetRC.SY = r("OffsetRC_SY")
                            Case "OffsetRC_SZ" : rdatas(Num).OffsetRC.SZ = r("OffsetRC_SZ")
                            Case "OffsetRC_EX" : rdatas(Num).OffsetRC.EX = r("OffsetRC_EX")
                            Case "OffsetRC_EY" : rdatas(Num).OffsetRC.EY = r("OffsetRC_EY")
                            Case "OffsetRC_EZ" : rdatas(Num).OffsetRC.EZ = r("OffsetRC_EZ")

                            Case "Fks_LW" : rdatas(Num).Fks.LW = r("Fks_LW")
                            Case "Fks_DW" : rdatas(Num).Fks.DW = r("Fks_DW")
                            Case "Fks_RW" : rdatas(Num).Fks.RW = r("Fks_RW")
                            Case "Fks_UW" : rdatas(Num).Fks.UW = r("Fks_UW")
                            Case "Sigu_S" : rdatas(Num).Sigu.S = r("Sigu_S")
                            Case "Sigu_E" : rdatas(Num).Sigu.E = r("Sigu_E")
                            Case "Angle" : rdatas(Num).Angle = r("Angle")
                            Case "OsaeS" : rdatas(Num).OsaeS = r("OsaeS")
                            Case "FugoPos_FuseU_Flag" : rdatas(Num).FugoPos.FuseU.Flag = r("FugoPos_FuseU_Flag")
                            Case "FugoPos_FuseU_Xpos" : rdatas(Num).FugoPos.FuseU.Xpos = r("FugoPos_FuseU_Xpos")
                            Case "FugoPos_FuseU_Ypos" : rdatas(Num).FugoPos.FuseU.Ypos = r("FugoPos_FuseU_Ypos")
                            Case "FugoPos_FuseD_Flag" : rdatas(Num).FugoPos.FuseD.Flag = r("FugoPos_FuseD_Flag")
                            Case "FugoPos_FuseD_Xpos" : rdatas(Num).FugoPos.FuseD.Xpos = r("FugoPos_FuseD_Xpos")
                            Case "FugoPos_FuseD_Ypos" : rdatas(Num).FugoPos.FuseD.Ypos = r("FugoPos_FuseD_Ypos")
                            Case "GUID" : rdatas(Num).GUID = r("GUID")
                            Case "AutoFlagS" : rdatas(Num).AutoFlagS = r("AutoFlagS")
                            Case "AutoFlagE" : rdatas(Num).AutoFlagE = r("AutoFlagE")
                            Case "Kbr_L" : rdatas(Num).Kbr.L = r("Kbr_L")
                            Case "Kbr_D" : rdatas(Num).Kbr.D = r("Kbr_D")
                            Case "Kbr_R" : rdatas(Num).Kbr.R = r("Kbr_R")
                            Case "Kbr_U" : rdatas(Num).Kbr.U = r("Kbr_U")
                            Case "Rebar_NigeS_U1" : rdatas(Num).Rebar.NigeS.U1 = r("Rebar_NigeS_U1")
                            Case "Rebar_NigeS_U2" : rdatas(Num).Rebar.NigeS.U2 = r("Rebar_NigeS_U2")
                            Case "Rebar_NigeS_U3" : rdatas(Num).Rebar.NigeS.U3 = r("Rebar_NigeS_U3")
                            Case "Rebar_NigeS_D1" : rdatas(Num).Rebar.NigeS.D1 = r("Rebar_NigeS_D1")
                            Case "Rebar_NigeS_D2" : rdatas(Num).Rebar.NigeS.D2 = r("Rebar_NigeS_D2")
                            Case "Rebar_NigeS_D3" : rdatas(Num).Rebar.NigeS.D3 = r("Rebar_NigeS_D3")
                            Case "Rebar_NigeE_U1" : rdatas(Num).Rebar.NigeE.U1 = r("Rebar_NigeE_U1")
                            Case "Rebar_NigeE_U2" : rdatas(Num).Rebar.NigeE.U2 = r("Rebar_NigeE_U2")
                            Case "Rebar_NigeE_U3" : rdatas(Num).Rebar.NigeE.U3 = r("Rebar_NigeE_U3")
                            Case "Rebar_NigeE_D1" : rdatas(Num).Rebar.NigeE.D1 = r("Rebar_NigeE_D1")
                            Case "Rebar_NigeE_D2" : rdatas(Num).Rebar.NigeE.D2 = r("Rebar_NigeE_D2")
                            Case "Rebar_NigeE_D3" : rdatas(Num).Rebar.NigeE.D3 = r("Rebar_NigeE_D3")
                            Case "Rebar_TopYocho_Tanbu" : rdatas(Num).Rebar.TopYocho.Tanbu = r("Rebar_TopYocho_Tanbu")
                            Case "Rebar_TopYocho_Chuou" : rdatas(Num).Rebar.TopYocho.Chuou = r("Rebar_TopYocho_Chuou")
                            Case "Rebar_AnchorMinLength" : rdatas(Num).Rebar.AnchorMinLength = r("Rebar_AnchorMinLength")
                            Case "Rebar_Hara_Yocho" : rdatas(Num).Rebar.Hara.Yocho = r("Rebar_Hara_Yocho")
                            Case "Rebar_Hara_MinKEI" : rdatas(Num).Rebar.Hara.MinKEI = r("Rebar_Hara_MinKEI")
                            Case "Rebar_Hara_Teichaku" : rdatas(Num).Rebar.Hara.Teichaku = r("Rebar_Hara_Teichaku")
                        End Select
                    End If
                Next i
                Num = Num + 1
            Loop
            r.Close()
            ' A cursor still at 1 means no row was read, which is reported as 10000. With three
            ' rows, Num ends at 4 and the load pass below runs for i = 1 to 3.
            If Num < 2 Then
                ReadKOBTHAI = 10000
            Else
                If DevelopmentFlag.SecondaryMemberCalculationFlag = True Then
                    For i = 1 To Num - 1
                        ' Each call overwrites the return value, so only the trapezoid load result
                        ' for the last record decides the final code.
                        ReadKOBTHAI = LoadBeamPoints(rdatas(i).GID, rdatas(i).LoadCase.LoadPoint)
                        ReadKOBTHAI = LoadBeamLines(rdatas(i).GID, rdatas(i).LoadCase.LoadLine)
                        ReadKOBTHAI = LoadBeamTriangles(rdatas(i).GID, rdatas(i).LoadCase.LoadTriangle)
                        ReadKOBTHAI = LoadBeamTrapezoids(rdatas(i).GID, rdatas(i).LoadCase.LoadTrapezoid)
                    Next i
                End If
            End If
        Catch ex As SQLiteException
            ' SQLite failures return the provider's error code instead of 10000.
            ReadKOBTHAI = ex.ErrorCode
        Catch ex As Exception
            ' Other exceptions keep their message for later inspection and return the generic
            ' 10000.
            _lastErrorMessage = ex.Message
            ReadKOBTHAI = 10000
        End Try
        ' This method only ever clears _succeeded; it never sets it back to True.
        If ReadKOBTHAI <> 0 Then
            _succeeded = False
        End If
        ' Because both exception types are caught above, this close runs after errors as well as
        ' after success.
        If AutoAccess = True Then Close()
        Return ReadKOBTHAI
    End Function

#End Region

End Class
End Namespace
