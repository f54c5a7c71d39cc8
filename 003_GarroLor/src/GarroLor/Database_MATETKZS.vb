' Stores and loads two SQLite tables for the Database class. MATETKZS holds one bar size and
' material per floor, slot, position and direction. HIGHBAR is a list of bar entries with
' diameter, area, weight and an active flag. WriteMATETKZS walks a floor-by-size grid plus
' optional base entries and hands each present slot, numbered 1 to 20, to ExecuteStockUpdate;
' ReadMATETKZS reads every row back, and SetBarValues uses the same 1-to-20 numbering to drop size
' and material into the matching member. Both writers create their table first, and all four
' public methods open and close the connection themselves only when AutoAccess is set. Results are
' 0, an SQLiteException's ErrorCode, or 10000 with the message kept in _lastErrorMessage, and any
' nonzero result clears _succeeded.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Copies one stored row's BarKei and BarMate into the member of rdata chosen by BarNumber: -1
    ''' is StandardRebar, 1 to 7 are RebarSet01 to RebarSet07, 8 to 15 are DirectionalSet01 to
    ''' DirectionalSet08, 16 and 17 are RebarSet08 and RebarSet09, 18 and 19 are Spec01 and Spec02,
    ''' and 20 is VOID. Any other BarNumber, such as the 0 that ReadMATETKZS keeps for a NULL Buzai,
    ''' changes nothing. The nested member must already exist in rdata; if it is Nothing the
    ''' assignment throws, and ReadMATETKZS's general Catch turns that into 10000.
    ''' </summary>
    Private Function SetBarValues(ByRef rdata As FileFormat.MATETKSTDxStructure, ByVal BarNumber As Integer, ByVal BarIti As String, ByVal BarDirc As String, ByVal BarKei As String, ByVal BarMate As String) As Integer

        Select Case BarNumber
            Case -1
                ' Only the StandardRebar slot has a fallback material: an empty BarMate becomes
                ' SD295, while BarKei is stored as given in both branches. A row with Buzai -1 and
                ' a NULL BarMate reaches this point with BarMate "" from ReadMATETKZS and so ends
                ' with SD295.
                If BarMate <> "" Then
                    rdata.StandardRebar.BarKei = BarKei
                    rdata.StandardRebar.BarMate = BarMate
                Else
                    rdata.StandardRebar.BarKei = BarKei
                    rdata.StandardRebar.BarMate = "SD295"
                End If
            Case 1
                ' String.Compare here is case-sensitive, so only an exact M picks Main and an
                ' exact S picks Hokyo. Everything else, including lower case, an empty string or
                ' Nothing, lands in Other. Sets 1 to 7 all follow this rule.
                If String.Compare(BarIti, "M") = 0 Then
                    rdata.RebarSet01.Main.BarKei = BarKei
                    rdata.RebarSet01.Main.BarMate = BarMate
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    rdata.RebarSet01.Hokyo.BarKei = BarKei
                    rdata.RebarSet01.Hokyo.BarMate = BarMate
                Else
                    rdata.RebarSet01.Other.BarKei = BarKei
                    rdata.RebarSet01.Other.BarMate = BarMate
                End If
            Case 2
                If String.Compare(BarIti, "M") = 0 Then
                    rdata.RebarSet02.Main.BarKei = BarKei
                    rdata.RebarSet02.Main.BarMate = BarMate
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    rdata.RebarSet02.Hokyo.BarKei = BarKei
                    rdata.RebarSet02.Hokyo.BarMate = BarMate
                Else
                    rdata.RebarSet02.Other.BarKei = BarKei
                    rdata.RebarSet02.Other.BarMate = BarMate
                End If
            Case 3
                If String.Compare(BarIti, "M") = 0 Then
                    rdata.RebarSet03.Main.BarKei = BarKei
                    rdata.RebarSet03.Main.BarMate = BarMate
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    rdata.RebarSet03.Hokyo.BarKei = BarKei
                    rdata.RebarSet03.Hokyo.BarMate = BarMate
                Else
                    rdata.RebarSet03.Other.BarKei = BarKei
                    rdata.RebarSet03.Other.BarMate = BarMate
                End If
            Case 4
                If String.Compare(BarIti, "M") = 0 Then
                    rdata.RebarSet04.Main.BarKei = BarKei
                    rdata.RebarSet04.Main.BarMate = BarMate
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    rdata.RebarSet04.Hokyo.BarKei = BarKei
                    rdata.RebarSet04.Hokyo.BarMate = BarMate
                Else
                    rdata.RebarSet04.Other.BarKei = BarKei
                    rdata.RebarSet04.Other.BarMate = BarMate
                End If
            Case 5
                If String.Compare(BarIti, "M") = 0 Then
                    rdata.RebarSet05.Main.BarKei = BarKei
                    rdata.RebarSet05.Main.BarMate = BarMate
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    rdata.RebarSet05.Hokyo.BarKei = BarKei
                    rdata.RebarSet05.Hokyo.BarMate = BarMate
                Else
                    rdata.RebarSet05.Other.BarKei = BarKei
                    rdata.RebarSet05.Other.BarMate = BarMate
                End If
            Case 6
                If String.Compare(BarIti, "M") = 0 Then
                    rdata.RebarSet06.Main.BarKei = BarKei
                    rdata.RebarSet06.Main.BarMate = BarMate
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    rdata.RebarSet06.Hokyo.BarKei = BarKei
                    rdata.RebarSet06.Hokyo.BarMate = BarMate
                Else
                    rdata.RebarSet06.Other.BarKei = BarKei
                    rdata.RebarSet06.Other.BarMate = BarMate
                End If
            Case 7
                If String.Compare(BarIti, "M") = 0 Then
                    rdata.RebarSet07.Main.BarKei = BarKei
                    rdata.RebarSet07.Main.BarMate = BarMate
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    rdata.RebarSet07.Hokyo.BarKei = BarKei
                    rdata.RebarSet07.Hokyo.BarMate = BarMate
                Else
                    rdata.RebarSet07.Other.BarKei = BarKei
                    rdata.RebarSet07.Other.BarMate = BarMate
                End If
            Case 8
                If String.Compare(BarIti, "M") = 0 Then
                    ' Directional sets split each position again by BarDirc: only an exact X picks
                    ' the X member, and any other value, whether Y or not, goes to the Y member.
                    ' For example, BarIti S with BarDirc x in lower case writes
                    ' DirectionalSet01.HokyoY.
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet01.MainX.BarKei = BarKei
                        rdata.DirectionalSet01.MainX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet01.MainY.BarKei = BarKei
                        rdata.DirectionalSet01.MainY.BarMate = BarMate
                    End If
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet01.HokyoX.BarKei = BarKei
                        rdata.DirectionalSet01.HokyoX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet01.HokyoY.BarKei = BarKei
                        rdata.DirectionalSet01.HokyoY.BarMate = BarMate
                    End If
                Else
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet01.OtherX.BarKei = BarKei
                        rdata.DirectionalSet01.OtherX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet01.OtherY.BarKei = BarKei
                        rdata.DirectionalSet01.OtherY.BarMate = BarMate
                    End If
                End If
            Case 9
                If String.Compare(BarIti, "M") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet02.MainX.BarKei = BarKei
                        rdata.DirectionalSet02.MainX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet02.MainY.BarKei = BarKei
                        rdata.DirectionalSet02.MainY.BarMate = BarMate
                    End If
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet02.HokyoX.BarKei = BarKei
                        rdata.DirectionalSet02.HokyoX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet02.HokyoY.BarKei = BarKei
                        rdata.DirectionalSet02.HokyoY.BarMate = BarMate
                    End If
                Else
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet02.OtherX.BarKei = BarKei
                        rdata.DirectionalSet02.OtherX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet02.OtherY.BarKei = BarKei
                        rdata.DirectionalSet02.OtherY.BarMate = BarMate
                    End If
                End If
            Case 10
                If String.Compare(BarIti, "M") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet03.MainX.BarKei = BarKei
                        rdata.DirectionalSet03.MainX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet03.MainY.BarKei = BarKei
                        rdata.DirectionalSet03.MainY.BarMate = BarMate
                    End If
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet03.HokyoX.BarKei = BarKei
                        rdata.DirectionalSet03.HokyoX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet03.HokyoY.BarKei = BarKei
                        rdata.DirectionalSet03.HokyoY.BarMate = BarMate
                    End If
                Else
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet03.OtherX.BarKei = BarKei
                        rdata.DirectionalSet03.OtherX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet03.OtherY.BarKei = BarKei
                        rdata.DirectionalSet03.OtherY.BarMate = BarMate
                    End If
                End If
            Case 11
                If String.Compare(BarIti, "M") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet04.MainX.BarKei = BarKei
                        rdata.DirectionalSet04.MainX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet04.MainY.BarKei = BarKei
                        rdata.DirectionalSet04.MainY.BarMate = BarMate
                    End If
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet04.HokyoX.BarKei = BarKei
                        rdata.DirectionalSet04.HokyoX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet04.HokyoY.BarKei = BarKei
                        rdata.DirectionalSet04.HokyoY.BarMate = BarMate
                    End If
                Else
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet04.OtherX.BarKei = BarKei
                        rdata.DirectionalSet04.OtherX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet04.OtherY.BarKei = BarKei
                        rdata.DirectionalSet04.OtherY.BarMate = BarMate
                    End If
                End If
            Case 12
                If String.Compare(BarIti, "M") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet05.MainX.BarKei = BarKei
                        rdata.DirectionalSet05.MainX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet05.MainY.BarKei = BarKei
                        rdata.DirectionalSet05.MainY.BarMate = BarMate
                    End If
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet05.HokyoX.BarKei = BarKei
                        rdata.DirectionalSet05.HokyoX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet05.HokyoY.BarKei = BarKei
                        rdata.DirectionalSet05.HokyoY.BarMate = BarMate
                    End If
                Else
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet05.OtherX.BarKei = BarKei
                        rdata.DirectionalSet05.OtherX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet05.OtherY.BarKei = BarKei
                        rdata.DirectionalSet05.OtherY.BarMate = BarMate
                    End If
                End If
            Case 13
                If String.Compare(BarIti, "M") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet06.MainX.BarKei = BarKei
                        rdata.DirectionalSet06.MainX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet06.MainY.BarKei = BarKei
                        rdata.DirectionalSet06.MainY.BarMate = BarMate
                    End If
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet06.HokyoX.BarKei = BarKei
                        rdata.DirectionalSet06.HokyoX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet06.HokyoY.BarKei = BarKei
                        rdata.DirectionalSet06.HokyoY.BarMate = BarMate
                    End If
                Else
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet06.OtherX.BarKei = BarKei
                        rdata.DirectionalSet06.OtherX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet06.OtherY.BarKei = BarKei
                        rdata.DirectionalSet06.OtherY.BarMate = BarMate
                    End If
                End If
            Case 14
                If String.Compare(BarIti, "M") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet07.MainX.BarKei = BarKei
                        rdata.DirectionalSet07.MainX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet07.MainY.BarKei = BarKei
                        rdata.DirectionalSet07.MainY.BarMate = BarMate
                    End If
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet07.HokyoX.BarKei = BarKei
                        rdata.DirectionalSet07.HokyoX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet07.HokyoY.BarKei = BarKei
                        rdata.DirectionalSet07.HokyoY.BarMate = BarMate
                    End If
                Else
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet07.OtherX.BarKei = BarKei
                        rdata.DirectionalSet07.OtherX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet07.OtherY.BarKei = BarKei
                        rdata.DirectionalSet07.OtherY.BarMate = BarMate
                    End If
                End If
            Case 15
                If String.Compare(BarIti, "M") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet08.MainX.BarKei = BarKei
                        rdata.DirectionalSet08.MainX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet08.MainY.BarKei = BarKei
                        rdata.DirectionalSet08.MainY.BarMate = BarMate
                    End If
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet08.HokyoX.BarKei = BarKei
                        rdata.DirectionalSet08.HokyoX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet08.HokyoY.BarKei = BarKei
                        rdata.DirectionalSet08.HokyoY.BarMate = BarMate
                    End If
                Else
                    If String.Compare(BarDirc, "X") = 0 Then
                        rdata.DirectionalSet08.OtherX.BarKei = BarKei
                        rdata.DirectionalSet08.OtherX.BarMate = BarMate
                    Else
                        rdata.DirectionalSet08.OtherY.BarKei = BarKei
                        rdata.DirectionalSet08.OtherY.BarMate = BarMate
                    End If
                End If
            Case 16
                ' RebarSet08 and RebarSet09 test O explicitly instead of using Other as the
                ' fallback. A BarIti that is not exactly M, O or S therefore leaves these two sets
                ' unchanged, unlike sets 1 to 7.
                If String.Compare(BarIti, "M") = 0 Then
                    rdata.RebarSet08.Main.BarKei = BarKei
                    rdata.RebarSet08.Main.BarMate = BarMate
                ElseIf String.Compare(BarIti, "O") = 0 Then
                    rdata.RebarSet08.Other.BarKei = BarKei
                    rdata.RebarSet08.Other.BarMate = BarMate
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    rdata.RebarSet08.Hokyo.BarKei = BarKei
                    rdata.RebarSet08.Hokyo.BarMate = BarMate
                End If
            Case 17
                If String.Compare(BarIti, "M") = 0 Then
                    rdata.RebarSet09.Main.BarKei = BarKei
                    rdata.RebarSet09.Main.BarMate = BarMate
                ElseIf String.Compare(BarIti, "O") = 0 Then
                    rdata.RebarSet09.Other.BarKei = BarKei
                    rdata.RebarSet09.Other.BarMate = BarMate
                ElseIf String.Compare(BarIti, "S") = 0 Then
                    rdata.RebarSet09.Hokyo.BarKei = BarKei
                    rdata.RebarSet09.Hokyo.BarMate = BarMate
                End If
            Case 18
                ' Slots 18 to 20 have no position or direction, so BarIti and BarDirc are ignored
                ' here, and when several rows reach the same slot the last one read wins.
                rdata.Spec01.BarKei = BarKei
                rdata.Spec01.BarMate = BarMate
            Case 19
                rdata.Spec02.BarKei = BarKei
                rdata.Spec02.BarMate = BarMate
            Case 20
                rdata.VOID.BarKei = BarKei
                rdata.VOID.BarMate = BarMate
        End Select

    End Function

    'Table:MATETKZS Write
    Public Function WriteMATETKZS(ByVal wdata(,) As FileFormat.MATETKSTDxStructure, Optional Basedata() As FileFormat.MATETKSTDxStructure = Nothing) As Integer
        ' Writes a grid wdata(floor, size) and an optional per-size Basedata into MATETKZS, making
        ' one ExecuteStockUpdate call per member that is not Nothing. Index 0 of the size
        ' dimension is never written in either array. The statement text in mstr is built once and
        ' handed unchanged to every call.
        Dim mstr As String
        Dim ErrorCode As Integer = 0

        ' CreateMatetTable runs before the empty check, so even a call that writes nothing still
        ' tries to create the table; its Boolean result is not looked at.
        If AutoAccess Then Call Open()
        Call CreateMatetTable()

        ' Both inputs must be empty for the early return, and an array counts as empty when it is
        ' Nothing or its first upper bound is below 1. Example: wdata dimensioned (0, 5) has
        ' UBound 0, so with Basedata Nothing the call returns 0 without writing floor 0. And
        ' evaluates both sides, but each side's OrElse keeps UBound from seeing Nothing.
        If (wdata Is Nothing OrElse UBound(wdata, 1) < 1) And (Basedata Is Nothing OrElse UBound(Basedata, 1) < 1) Then
            If AutoAccess Then Call Close()
            Return (ErrorCode)
        End If

        ' INSERT OR REPLACE makes a row whose Sou, Buzai, BarIti, BarDirc and BarKei match an
        ' existing row replace it instead of raising a key error, so writing the same grid twice
        ' does not fail on duplicates.
        mstr = "INSERT  OR REPLACE INTO MATETKZS("
        mstr &= "Sou,"
        mstr &= "Buzai,"
        mstr &= "BarIti,"
        mstr &= "BarDirc,"
        mstr &= "BarKei,"
        mstr &= "BarMate)"
        mstr &= " VALUES (  "
        mstr &= "@Sou,"
        mstr &= "@Buzai,"
        mstr &= "@BarIti,"
        mstr &= "@BarDirc,"
        mstr &= "@BarKei,"
        mstr &= "@BarMate)"

        Try
            Dim sc, Buzai As Integer
            Dim x, l As Integer
            ' x and l are lengths, not upper bounds: wdata(3, 6) gives x = 4 floors (0 to 3) and l
            ' = 7, and the inner loop then visits sizes 1 to 6. Past the early return wdata is
            ' read without a check, so a call with wdata Nothing and a non-empty Basedata ends in
            ' the general Catch with 10000.
            x = CInt(wdata.GetLongLength(0))    'Souの数
            l = CInt(wdata.GetLongLength(1))    'Buzaiの数
            For sc = 0 To x - 1
                For Buzai = 1 To l - 1
                    ' Cells that are Nothing are skipped, and inside a cell each member is tested
                    ' separately. ErrorCode takes each call's result in turn, so after the loops
                    ' it holds the result of the last ExecuteStockUpdate made.
                    If wdata(sc, Buzai) IsNot Nothing Then
                        ' The numbers 1 to 20 must stay in step with the Case labels in
                        ' SetBarValues: RebarSet08 and RebarSet09 are 16 and 17, after the
                        ' directional sets. Renumbering one side alone would send rows read back
                        ' to different members.
                        If wdata(sc, Buzai).RebarSet01 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 1, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).RebarSet02 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 2, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).RebarSet03 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 3, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).RebarSet04 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 4, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).RebarSet05 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 5, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).RebarSet06 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 6, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).RebarSet07 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 7, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).DirectionalSet01 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 8, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).DirectionalSet02 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 9, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).DirectionalSet03 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 10, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).DirectionalSet04 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 11, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).DirectionalSet05 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 12, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).DirectionalSet06 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 13, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).DirectionalSet07 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 14, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).DirectionalSet08 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 15, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).RebarSet08 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 16, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).RebarSet09 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 17, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).Spec01 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 18, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).Spec02 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 19, wdata(sc, Buzai), sc)
                        If wdata(sc, Buzai).VOID IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 20, wdata(sc, Buzai), sc)
                    End If
                Next
            Next
            ' Basedata reuses l from wdata's second dimension, so it needs indices 1 to l-1. A
            ' shorter array, or a Nothing element in that range, throws, and the general Catch
            ' returns 10000.
            If Basedata IsNot Nothing Then
                ' BarOrg = -1 takes the place the floor index has for wdata cells; ReadMATETKZS
                ' routes rows whose Sou is -1 into Basedata rather than into any floor.
                Dim BarOrg As Integer = -1
                For Buzai = 1 To l - 1
                    If Basedata(Buzai).RebarSet01 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 1, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).RebarSet02 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 2, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).RebarSet03 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 3, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).RebarSet04 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 4, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).RebarSet05 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 5, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).RebarSet06 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 6, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).RebarSet07 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 7, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).DirectionalSet01 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 8, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).DirectionalSet02 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 9, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).DirectionalSet03 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 10, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).DirectionalSet04 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 11, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).DirectionalSet05 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 12, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).DirectionalSet06 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 13, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).DirectionalSet07 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 14, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).DirectionalSet08 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 15, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).RebarSet08 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 16, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).RebarSet09 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 17, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).Spec01 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 18, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).Spec02 IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 19, Basedata(Buzai), BarOrg)
                    If Basedata(Buzai).VOID IsNot Nothing Then ErrorCode = ExecuteStockUpdate(mstr, 20, Basedata(Buzai), BarOrg)
                Next
            End If

        Catch er As SQLiteException
            ' An SQLiteException keeps the engine's own code; anything else, such as an index or
            ' null error from the arrays, maps to 10000 with its message saved. Either way the
            ' loops stop at the first exception.
            ErrorCode = er.ErrorCode

        Catch ex As Exception
            ' _lastErrorMessage is set only for non-SQLite exceptions; after an SQLiteException it
            ' keeps whatever it held before.
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        ' _succeeded is only cleared here; nothing in this file sets it back to True, so a failure
        ' stays visible after later calls that succeed.
        If ErrorCode <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Call Close()

        If ErrorCode = 0 Then Call UpdateJobInfo()
        Return (ErrorCode)
    End Function

    'Table:MATETKZS Read
    Public Function ReadMATETKZS(ByVal DiaNumber As Integer, ByVal SouCount As Integer, ByRef rdata(,) As FileFormat.MATETKSTDxStructure, ByRef Basedata() As FileFormat.MATETKSTDxStructure) As Integer
        ' Reads what WriteMATETKZS stores: floors 0 to SouCount into rdata(floor, size) and the
        ' Sou = -1 rows into Basedata(size), sizes 1 to DiaNumber. Every cell starts as a copy of
        ' the MATETKSTD settings of its size, so a floor or size with no stored row keeps them. A
        ' row's size slot is the position of its BarKei in the bar size list; rows of another size
        ' or of a floor past SouCount are skipped. Returns 0, an SQLite error code, or 10000.
        Dim ErrorCode As Integer = 0
        Dim std() As FileFormat.MATETKSTDxStructure = Nothing
        Dim dbR As SQLiteDataReader
        Dim Sou, Buzai, size As Integer
        Dim BarIti, BarDirc, BarKei, BarMate As String

        ' ReadMATETKSTD fills std and its return code is not checked. std must have entries 1 to
        ' DiaNumber, and because this setup runs before the Try, a short or Nothing std raises an
        ' exception to the caller instead of returning a code.
        ReadMATETKSTD(DiaNumber, std)
        ' ReDim discards whatever the caller passed and gives indices 0 to SouCount and 0 to
        ' DiaNumber. Size column 0 of rdata and Basedata(0) stay Nothing, matching the writer,
        ' which starts sizes at 1. Example: SouCount 2 and DiaNumber 3 give a 3-by-4 rdata with 9
        ' filled cells, sizes 1 to 3 on floors 0 to 2.
        ReDim rdata(SouCount, DiaNumber)
        ReDim Basedata(DiaNumber)
        For size = 1 To DiaNumber
            ' Each cell receives its own Clone() result rather than std(size) itself, so
            ' SetBarValues writes land in that clone and not in std.
            Basedata(size) = std(size).Clone()
            For Sou = 0 To SouCount
                rdata(Sou, size) = std(size).Clone()
            Next
        Next

        ' The connection is opened only after the defaults are in place, so when GetRecordNumber
        ' reports no rows the early return still hands back fully initialised arrays with code 0.
        If AutoAccess Then Call Open()
        If GetRecordNumber("MATETKZS", "") < 1 Then
            If AutoAccess Then Call Close()
            Return (ErrorCode)
        End If

        Try
            ' Every row is read regardless of floor or size; filtering happens per row below.
            _command.CommandText = "SELECT * FROM MATETKZS"
            dbR = _command.ExecuteReader()
            Do While dbR.Read()
                ' Each row starts from sentinel values so a NULL column is either skipped or
                ' harmless. Sou -2 fails the Sou < -1 test, and Buzai 0 matches no case in
                ' SetBarValues. An empty BarIti falls to Other in slots 1 to 15 and to no member
                ' in 16 and 17, and an empty BarDirc picks the Y member.
                Sou = -2 : Buzai = 0 : BarIti = "" : BarDirc = "" : BarKei = "" : BarMate = ""
                For col As Integer = 0 To dbR.FieldCount - 1
                    If dbR.IsDBNull(col) = False Then
                        ' Columns are matched by name, so the order of SELECT * does not matter
                        ' and any other column is ignored.
                        Select Case (dbR.GetName(col))
                            Case "Sou"
                                Sou = CInt(dbR("Sou"))
                            Case "Buzai"
                                Buzai = CInt(dbR("Buzai"))
                            Case "BarIti"
                                BarIti = CStr(dbR("BarIti"))
                            Case "BarDirc"
                                BarDirc = CStr(dbR("BarDirc"))
                            Case "BarKei"
                                BarKei = CStr(dbR("BarKei"))
                            Case "BarMate"
                                BarMate = CStr(dbR("BarMate"))
                        End Select
                    End If
                Next
                ' IndexOf returns -1 for a BarKei not in TableNames, which gives size 0 and is
                ' skipped next. Example: with BarKei equal to TableNames(4), size is 5, and when
                ' DiaNumber is 4 the row is skipped.
                size = Array.IndexOf(TableNames, BarKei) + 1
                If size < 1 OrElse size > DiaNumber OrElse Sou < -1 OrElse Sou > SouCount Then Continue Do
                ' Base rows and floor rows share SetBarValues, so a Buzai of -1 in either target
                ' writes StandardRebar, with SD295 for an empty material.
                If Sou = -1 Then
                    SetBarValues(Basedata(size), Buzai, BarIti, BarDirc, BarKei, BarMate)
                Else
                    SetBarValues(rdata(Sou, size), Buzai, BarIti, BarDirc, BarKei, BarMate)
                End If
            Loop
            dbR.Close()

        Catch er As SQLiteException
            ErrorCode = er.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        If ErrorCode <> 0 Then _succeeded = False

        If AutoAccess Then Call Close()
        Return (ErrorCode)
    End Function

    'Table:MATETKZS　作成
    Private Function CreateMatetTable() As Boolean
        ' Creates MATETKZS when missing. SQLite does not enforce lengths such as INTEGER(3) or
        ' TEXT(1); it only derives a type affinity from them, so longer values are still stored.
        ' The five-column primary key allows one row per floor, slot, position, direction and bar
        ' size, and WriteMATETKZS's INSERT OR REPLACE relies on that key to overwrite rows.
        Dim cmdstr As String
        Dim result As Boolean = True

        cmdstr = "CREATE TABLE  IF NOT EXISTS MATETKZS( "
        cmdstr &= "Sou INTEGER(3),"
        cmdstr &= "Buzai INTEGER(2),"
        cmdstr &= "BarIti TEXT(1),"
        cmdstr &= "BarDirc TEXT(1),"
        cmdstr &= "BarKei TEXT(4),"
        cmdstr &= "BarMate TEXT(8),"
        cmdstr &= "Primary Key(Sou,Buzai,BarIti,BarDirc,BarKei))"

        Try
            _command.CommandText = cmdstr
            ' ClearTable runs only when ExecuteNonQuery reports a negative count. Any exception is
            ' swallowed and shows only as a False result.
            If _command.ExecuteNonQuery() < 0 Then Call ClearTable("MATETKZS")
        Catch ex As Exception
            result = False
        End Try

        Return (result)
    End Function

    'WRITE HIGHBAR
    Public Function WriteHIGHBAR(ByVal wdata() As FileFormat.HIGHBARxStructure) As Integer
        ' Adds wdata(1) to wdata(UBound) to HIGHBAR, skipping index 0, which ReadHIGHBAR also
        ' leaves unused. Rows go in with plain INSERT, and existing rows stay unless
        ' CreateTableHIGHBAR clears them. A KeiM and KeiS pair that is already stored therefore
        ' breaks the primary key and stops the loop with an SQLiteException code.
        Dim mstr As String
        Dim ErrorCode As Integer = 0

        If AutoAccess Then Call Open()
        Call CreateTableHIGHBAR()

        ' A one-element array (UBound 0) counts as empty because writing starts at index 1; the
        ' table has still been created by then.
        If wdata Is Nothing OrElse UBound(wdata, 1) < 1 Then
            If AutoAccess Then Call Close()
            Return (ErrorCode)
        End If

        mstr = "INSERT INTO HIGHBAR("
        mstr &= "KeiM,"
        mstr &= "KeiS,"
        mstr &= "Mate,"
        mstr &= "Area,"
        mstr &= "Weight,"
        mstr &= "ActiveFlag)"
        mstr &= " VALUES (  "
        mstr &= "@KeiM,"
        mstr &= "@KeiS,"
        mstr &= "@Mate,"
        mstr &= "@Area,"
        mstr &= "@Weight,"
        mstr &= "@ActiveFlag)"

        Try
            Dim i As Integer
            For i = 1 To UBound(wdata, 1)
                ' Parameters.Add appends, so without Clear each pass would stack another set of
                ' the same names on the shared _command.
                _command.Parameters.Clear()
                ' BarDiameter goes to KeiM and NominalDiameter to KeiS, and ReadHIGHBAR maps them
                ' back the same way; this pair is the table's primary key.
                _command.Parameters.Add("@KeiM", DbType.String).Value = wdata(i).BarDiameter
                _command.Parameters.Add("@KeiS", DbType.Double).Value = wdata(i).NominalDiameter
                _command.Parameters.Add("@Mate", DbType.String).Value = wdata(i).Mate
                _command.Parameters.Add("@Area", DbType.Double).Value = wdata(i).Area
                _command.Parameters.Add("@Weight", DbType.Double).Value = wdata(i).Weight
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(i).ActiveFlag

                _command.CommandText = mstr
                ' ExecuteNonQuery returns the number of rows changed: 1 becomes 0 for success, 0
                ' becomes 10000, and a negative value is kept as it is. Each row overwrites
                ' ErrorCode, so the checks below see only the last row's code.
                ErrorCode = _command.ExecuteNonQuery()
                If ErrorCode > 0 Then
                    ErrorCode = 0      'row added
                ElseIf ErrorCode = 0 Then
                    ErrorCode = 10000  'no add
                End If
            Next

        Catch er As SQLiteException
            ErrorCode = er.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        If ErrorCode <> 0 Then _succeeded = False

        If AutoAccess Then Call Close()

        If ErrorCode = 0 Then Call UpdateJobInfo()
        Return (ErrorCode)
    End Function
    'Read HIGHBAR
    Public Function ReadHIGHBAR(ByRef rdata() As FileFormat.HIGHBARxStructure) As Integer
        ' Fills rdata(1 to num) from HIGHBAR and leaves index 0 unset. When the table has no rows,
        ' or the read fails, it falls back to DefaultDataSet.GetHighBarTable() instead. The
        ' empty-table fallback returns 0, the same code as a real read, while a failed read
        ' returns the defaults with a nonzero code.
        Dim mstr As String
        Dim dbR As SQLiteDataReader
        Dim ErrorCode As Integer = 0
        Dim aCnt As Integer = 0
        Dim num As Integer

        ' The 58-element array declared here is replaced by the one GetHighBarTable returns, so
        ' its size does not affect what is handed back.
        Dim DefHighBar(57) As FileFormat.HIGHBARxStructure

        ReDim rdata(0)

        If AutoAccess Then Call Open()

        DefHighBar = DefaultDataSet.GetHighBarTable()
        num = GetRecordNumber("HIGHBAR", "")    'HIGHBAR Records
        If num < 1 Then
            If AutoAccess Then Call Close()
            ' rdata = DefHighBar makes rdata refer to the defaults array itself, so the size given
            ' by the ReDim just before it has no effect on the result.
            ReDim rdata(57)
            rdata = DefHighBar
            Return (ErrorCode)
        End If

        ' num from GetRecordNumber sizes the array, and entries 1 to num are created first so each
        ' row read can set fields on an existing element.
        ReDim rdata(0 To num)
        For aCnt = 1 To num    'HIGHBAR Records
            rdata(aCnt) = New FileFormat.HIGHBARxStructure
        Next

        mstr = "SELECT * FROM HIGHBAR"

        Try
            _command.CommandText = mstr
            dbR = _command.ExecuteReader()
            aCnt = 1
            Do
                dbR.Read()
                If dbR.HasRows = False Then Exit Do

                ' Fields are set by column name, so a NULL column keeps the value the new element
                ' started with.
                For col As Integer = 0 To dbR.FieldCount - 1
                    If dbR.IsDBNull(col) = False Then
                        Select Case (dbR.GetName(col))
                            Case "KeiM"
                                rdata(aCnt).BarDiameter = CStr(dbR("KeiM"))
                            Case "KeiS"
                                rdata(aCnt).NominalDiameter = CDbl(dbR("KeiS"))
                            Case "Mate"
                                rdata(aCnt).Mate = CStr(dbR("Mate"))
                            Case "Area"
                                rdata(aCnt).Area = CDbl(dbR("Area"))
                            Case "Weight"
                                rdata(aCnt).Weight = CDbl(dbR("Weight"))
                            Case "ActiveFlag"
                                rdata(aCnt).ActiveFlag = CInt(dbR("ActiveFlag"))
                        End Select

                    End If
                Next
                aCnt += 1
            Loop
            ' aCnt starts at 1 and rises once per row, so a value below 2 means no row was read;
            ' this turns an empty result into 10000 and, below, into the default table.
            If aCnt < 2 Then        'no HIGHBAR Records
                ErrorCode = 10000
            End If
            dbR.Close()

        Catch er As SQLiteException
            ErrorCode = er.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        If ErrorCode <> 0 Then _succeeded = False

        If AutoAccess Then Call Close()

        ' Any nonzero code, from the empty check above or from either Catch, replaces the partly
        ' filled rdata with the defaults by the same reference assignment as the early return.
        If ErrorCode <> 0 Then      'default HIGHBAR Records
            ReDim rdata(57)
            rdata = DefHighBar
        End If

        Return (ErrorCode)
    End Function
    'Table:HIGHBAR　作成
    Private Function CreateTableHIGHBAR() As Boolean
        ' Creates HIGHBAR when missing, keyed on the KeiM and KeiS pair, so two entries with the
        ' same diameter text and nominal diameter cannot both be stored. As with MATETKZS, the
        ' declared lengths are not enforced, and WriteHIGHBAR does not check the Boolean result.
        Dim cmdstr As String
        Dim result As Boolean = True

        cmdstr = "CREATE TABLE  IF NOT EXISTS HIGHBAR( "
        cmdstr &= "KeiM TEXT(8),"
        cmdstr &= "KeiS REAL,"
        cmdstr &= "Mate TEXT(8),"
        cmdstr &= "Area REAL,"
        cmdstr &= "Weight REAL,"
        cmdstr &= "ActiveFlag INTEGER(1),"
        cmdstr &= "Primary Key(KeiM,KeiS))"

        Try
            _command.CommandText = cmdstr
            ' ClearTable runs only when ExecuteNonQuery reports a negative count, and any error is
            ' swallowed into a False result.
            If _command.ExecuteNonQuery() < 0 Then Call ClearTable("HIGHBAR")
        Catch ex As Exception
            result = False
        End Try

        Return (result)
    End Function

End Class
End Namespace
