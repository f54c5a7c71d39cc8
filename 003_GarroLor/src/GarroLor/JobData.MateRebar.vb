' Looks up a rebar material name from a diameter text KEI, a member code Buzai, a position code
' Bui, a direction code Hoko and, for one table only, a first index Sou. When KEI is in the list
' from BasicTool.GetRebarDiameters, its 1-based position becomes a row number, and that row is
' read from up to four per-diameter tables in a fixed order: TblMateRebar, MateRebarStd,
' MateRebarZsBase and MateRebarZs. Each later table that is loaded and long enough overwrites the
' earlier answer, so MateRebarZs has the last word. When KEI is not in that list, the HighBar
' entries are searched by their joined diameter text instead. TblMateRebar is read from the job
' file on the first call that needs it and kept for later calls, while the other three tables are
' only read if they are already filled. An empty string comes back when no source supplies a name.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class JobData

    ''' <summary>
    ''' All four tables are selected by the same rules. Buzai picks the set, Bui picks Main, Hokyo
    ''' or Other where the set has those fields, and Hoko picks the X or Y variant in the
    ''' directional sets. Bui and Hoko values that no branch handles raise no error; they leave the
    ''' current result as it is. A Buzai outside 1 to 20 goes to StandardRebar. Of the tables, only
    ''' TblMateRebar can be assigned inside this function, and only when it is Nothing on entry.
    ''' </summary>
    Public Shared Function GetMateRebar(Sou As Integer, Buzai As Integer, Bui As Integer, Hoko As Integer, KEI As String) As String

        ' Starts as an empty string and is the only value returned. Only the HighBar search or the
        ' final copy from strMateRebar changes it, so it stays empty on every path where neither
        ' supplies text.
        Dim MateName As String = ""
        ' 1-based position of KEI in the diameter list, where 0 means KEI is absent. The same
        ' number is the row index used in every per-diameter table below, and in the second
        ' dimension of MateRebarZs.
        Dim Kei_Number As Integer
        ' True only when KEI was not found in the diameter list. It chooses between the HighBar
        ' search and the table lookups and is not read after that.
        Dim b_Chk As Boolean

        ' IndexOf reports -1 for a missing entry, so adding 1 turns "not found" into 0 and the
        ' first entry into 1. For example, a KEI that is the third entry gives IndexOf 2 and
        ' Kei_Number 3, so row 3 of each table is read. Row 0 of the tables is therefore never
        ' reached through this function.
        Kei_Number = BasicTool.GetRebarDiameters(False).IndexOf(KEI) + 1  '材料名を番号に
        b_Chk = False
        ' Since Kei_Number is never negative, testing for 0 catches exactly the case where KEI is
        ' missing from the list.
        If Kei_Number = 0 Then b_Chk = True 'インデックス管理番号が0の場合

        ' Diameters outside the standard list are resolved only from HighBar. No table is loaded
        ' or read for them, and Sou, Buzai, Bui and Hoko have no effect on the result in this
        ' branch.
        If b_Chk Then
            ' With no HighBar array, the loop is skipped and MateName stays an empty string.
            If HighBar IsNot Nothing Then
                ' The loop starts at 1, so element 0 of HighBar is never compared. An array whose
                ' upper bound is 0 runs no pass at all.
                For i = 1 To UBound(HighBar)
                    ' The key is BarDiameter followed directly by NominalDiameter as text, with no
                    ' separator. For instance, BarDiameter "A" with NominalDiameter 25 gives
                    ' "A25", and that must equal KEI under the project's Option Compare setting.
                    If HighBar(i).BarDiameter & HighBar(i).NominalDiameter.ToString = KEI Then
                        ' The first matching entry wins and Exit For stops the search, so a later
                        ' entry with the same joined key is never used.
                        MateName = HighBar(i).Mate
                        Exit For
                    End If
                Next i
            End If
        Else
            ' Holds the running answer for the table branch. Each of the four table blocks may
            ' overwrite it, and whatever it holds after the last block becomes the result. If all
            ' four blocks are skipped, it stays empty.
            Dim strMateRebar As String = ""
            ' Lazy load. Only a call that reaches this branch while TblMateRebar is still Nothing
            ' opens the job file. Later calls reuse the table already in memory, so data changed
            ' in the file after that first read is not seen through this path.
            If TblMateRebar Is Nothing Then
                ' The Database is built from BasicTool.JobFile with an empty second argument and
                ' is used here only for this one read.
                Dim db As New Database(BasicTool.JobFile, "")
                ' TblMateRebar is handed to ReadMateTk to be filled. The check that follows also
                ' covers the case where the table is still Nothing after the call, and then this
                ' first block is skipped.
                db.ReadMateTk(TblMateRebar)
            End If
            ' Kei_Number is at least 1 in this branch, so only the upper bound is compared. A row
            ' beyond the loaded table is skipped rather than read. For example, a table with upper
            ' bound 10 and a Kei_Number of 12 leaves strMateRebar empty at this stage.
            If TblMateRebar IsNot Nothing AndAlso Kei_Number <= UBound(TblMateRebar) Then
                ' Buzai chooses the rebar set. Codes 1 to 4 read the Main entry of RebarSet01 to
                ' RebarSet04 and ignore both Bui and Hoko.
                Select Case Buzai
                    Case 1
                        strMateRebar = TblMateRebar(Kei_Number).RebarSet01.Main.BarMate
                    Case 2
                        strMateRebar = TblMateRebar(Kei_Number).RebarSet02.Main.BarMate
                    Case 3
                        strMateRebar = TblMateRebar(Kei_Number).RebarSet03.Main.BarMate
                    Case 4
                        strMateRebar = TblMateRebar(Kei_Number).RebarSet04.Main.BarMate
                    ' Codes 5, 6 and 7 map to RebarSet05, RebarSet06 and RebarSet07. In these
                    ' sets, Bui 0, 1 and 2 select Main, Hokyo and Other. Any other Bui matches no
                    ' inner case and leaves strMateRebar empty in this first block.
                    Case 5  '柱主筋
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet05.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet05.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet05.Other.BarMate
                        End Select
                    ' Same layout as code 5, reading RebarSet06 for the given diameter row.
                    Case 6  '柱帯筋
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet06.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet06.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet06.Other.BarMate
                        End Select
                    ' Code 7 follows the three-way Bui split of codes 5 and 6 and reads
                    ' RebarSet07.
                    Case 7
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet07.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet07.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet07.Other.BarMate
                        End Select
                    ' Codes 8 to 15 use the directional sets, numbered as Buzai minus 7: code 8
                    ' reads DirectionalSet01 and code 15 reads DirectionalSet08. Bui chooses Main,
                    ' Hokyo or Other as before. Hoko then chooses the X field for 0 or the Y field
                    ' for 1.
                    Case 8  '基礎スラブ筋
                        Select Case Bui
                            Case 0  '主筋
                                ' The two Hoko tests are separate Ifs, not an If/ElseIf. Because 0
                                ' and 1 exclude each other, at most one of them assigns. A Hoko of
                                ' 2 or -1 assigns nothing and keeps the current value.
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet01.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet01.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet01.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet01.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet01.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet01.OtherY.BarMate
                        End Select
                    ' Worked case: Buzai 9, Bui 1 and Hoko 1 read DirectionalSet02.HokyoY at row
                    ' Kei_Number. The same inputs with Hoko 0 would read HokyoX instead.
                    Case 9  '地中梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet02.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet02.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet02.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet02.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet02.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet02.OtherY.BarMate
                        End Select
                    ' Code 10 is the third directional set. Buzai 10 minus 7 gives
                    ' DirectionalSet03.
                    Case 10  '大梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet03.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet03.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet03.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet03.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet03.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet03.OtherY.BarMate
                        End Select
                    ' Code 11 reads DirectionalSet04. Code 18 further down does not reuse this
                    ' set; it reads Spec01.
                    Case 11  '小梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet04.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet04.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet04.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet04.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet04.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet04.OtherY.BarMate
                        End Select
                    ' Buzai 12 minus 7 gives DirectionalSet05. With Bui 2 and Hoko 0, the value
                    ' read is OtherX of that set.
                    Case 12  '片持梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet05.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet05.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet05.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet05.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet05.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet05.OtherY.BarMate
                        End Select
                    ' Code 13 reads DirectionalSet06, using the same Bui and Hoko rules as the
                    ' other directional codes.
                    Case 13  '地中梁片持主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet06.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet06.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet06.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet06.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet06.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet06.OtherY.BarMate
                        End Select
                    ' Code 14 reads DirectionalSet07.
                    Case 14  '壁梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet07.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet07.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet07.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet07.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet07.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet07.OtherY.BarMate
                        End Select
                    ' Code 15 reads DirectionalSet08, the last directional set. Higher codes go
                    ' back to the non-directional layout.
                    Case 15  '地中梁壁梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet08.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet08.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet08.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet08.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet08.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = TblMateRebar(Kei_Number).DirectionalSet08.OtherY.BarMate
                        End Select
                    ' Codes 16 and 17 continue the RebarSet numbering at RebarSet08 and
                    ' RebarSet09. They ignore Hoko again and split only on Bui.
                    Case 16  '壁の筋
                        Select Case Bui
                            Case 0   '主筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet08.Main.BarMate
                            Case 1   '副筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet08.Hokyo.BarMate
                            Case 2   'その他筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet08.Other.BarMate
                        End Select
                    ' Code 17 reads RebarSet09. As with code 16, a Bui outside 0 to 2 leaves the
                    ' current value untouched.
                    Case 17  '地中梁壁の筋
                        Select Case Bui
                            Case 0   '主筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet09.Main.BarMate
                            Case 1   '副筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet09.Hokyo.BarMate
                            Case 2   'その他筋
                                strMateRebar = TblMateRebar(Kei_Number).RebarSet09.Other.BarMate
                        End Select
                    ' Codes 18 and 19 each read a single entry, Spec01 and Spec02. Bui and Hoko do
                    ' not affect these codes.
                    Case 18 '小梁側筋 (小梁主筋と共通)
                        strMateRebar = TblMateRebar(Kei_Number).Spec01.BarMate
                    Case 19 '片持梁側筋 (片持梁主筋と共通)
                        strMateRebar = TblMateRebar(Kei_Number).Spec02.BarMate
                    ' Code 20 reads the VOID entry, also without regard to Bui or Hoko.
                    Case 20
                        strMateRebar = TblMateRebar(Kei_Number).VOID.BarMate
                    ' Any other code falls here, including 0, negative codes and codes above 20.
                    ' An unrecognised member code therefore still reads StandardRebar instead of
                    ' leaving the result empty.
                    Case Else
                        strMateRebar = TblMateRebar(Kei_Number).StandardRebar.BarMate
                End Select
            End If
            ' Second table. When MateRebarStd is loaded and covers the row, its value replaces
            ' whatever TblMateRebar gave. The replacement happens without looking at either value.
            ' Unlike TblMateRebar, this table is never loaded here, so when it is Nothing the
            ' block is simply skipped.
            If MateRebarStd IsNot Nothing AndAlso Kei_Number <= UBound(MateRebarStd) Then
                ' The four blocks repeat one mapping written out four times. Changing a code in
                ' only one block makes the tables disagree for that code, because the block that
                ' runs last decides the result.
                Select Case Buzai
                    Case 1
                        strMateRebar = MateRebarStd(Kei_Number).RebarSet01.Main.BarMate
                    Case 2
                        strMateRebar = MateRebarStd(Kei_Number).RebarSet02.Main.BarMate
                    Case 3
                        strMateRebar = MateRebarStd(Kei_Number).RebarSet03.Main.BarMate
                    Case 4
                        strMateRebar = MateRebarStd(Kei_Number).RebarSet04.Main.BarMate
                    ' In this and every later block, a Bui outside 0 to 2 assigns nothing. The
                    ' value left by TblMateRebar then survives, and the same holds for an
                    ' unmatched Hoko in the directional cases.
                    Case 5  '柱主筋
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet05.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet05.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet05.Other.BarMate
                        End Select
                    Case 6  '柱帯筋
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet06.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet06.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet06.Other.BarMate
                        End Select
                    Case 7
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet07.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet07.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet07.Other.BarMate
                        End Select
                    ' Example with this table loaded: Buzai 8, Bui 0 and Hoko 1 replace the
                    ' earlier result with DirectionalSet01.MainY of MateRebarStd at row
                    ' Kei_Number.
                    Case 8  '基礎スラブ筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet01.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet01.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet01.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet01.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet01.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet01.OtherY.BarMate
                        End Select
                    Case 9  '地中梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet02.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet02.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet02.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet02.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet02.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet02.OtherY.BarMate
                        End Select
                    Case 10  '大梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet03.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet03.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet03.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet03.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet03.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet03.OtherY.BarMate
                        End Select
                    Case 11  '小梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet04.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet04.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet04.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet04.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet04.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet04.OtherY.BarMate
                        End Select
                    ' Code 12 reads DirectionalSet05 here as well. With both TblMateRebar and
                    ' MateRebarStd covering the row, the value from MateRebarStd is the one kept.
                    Case 12  '片持梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet05.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet05.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet05.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet05.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet05.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet05.OtherY.BarMate
                        End Select
                    Case 13  '地中梁片持主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet06.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet06.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet06.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet06.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet06.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet06.OtherY.BarMate
                        End Select
                    Case 14  '壁梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet07.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet07.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet07.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet07.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet07.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet07.OtherY.BarMate
                        End Select
                    Case 15  '地中梁壁梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet08.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet08.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet08.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet08.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet08.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarStd(Kei_Number).DirectionalSet08.OtherY.BarMate
                        End Select
                    ' Codes 16 and 17 again read RebarSet08 and RebarSet09 in this table, matching
                    ' the first block.
                    Case 16  '壁の筋
                        Select Case Bui
                            Case 0   '主筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet08.Main.BarMate
                            Case 1   '副筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet08.Hokyo.BarMate
                            Case 2   'その他筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet08.Other.BarMate
                        End Select
                    Case 17  '地中梁壁の筋
                        Select Case Bui
                            Case 0   '主筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet09.Main.BarMate
                            Case 1   '副筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet09.Hokyo.BarMate
                            Case 2   'その他筋
                                strMateRebar = MateRebarStd(Kei_Number).RebarSet09.Other.BarMate
                        End Select
                    Case 18 '小梁側筋 (小梁主筋と共通)
                        strMateRebar = MateRebarStd(Kei_Number).Spec01.BarMate
                    Case 19 '片持梁側筋 (片持梁主筋と共通)
                        strMateRebar = MateRebarStd(Kei_Number).Spec02.BarMate
                    Case 20
                        strMateRebar = MateRebarStd(Kei_Number).VOID.BarMate
                    ' The fallback to StandardRebar also applies here. For an unknown Buzai, a
                    ' loaded MateRebarStd always replaces the earlier value.
                    Case Else
                        strMateRebar = MateRebarStd(Kei_Number).StandardRebar.BarMate
                End Select
            End If

            ' Third table. MateRebarZsBase is indexed by the diameter row alone, like the two
            ' before it. When it is present and long enough, its value overrides both TblMateRebar
            ' and MateRebarStd. When it is Nothing, the MateRebarStd or TblMateRebar answer stays.
            If MateRebarZsBase IsNot Nothing AndAlso Kei_Number <= UBound(MateRebarZsBase) Then
                ' The mapping matches the earlier blocks. For example, Buzai 3 reads
                ' RebarSet03.Main here, whatever Bui and Hoko are.
                Select Case Buzai
                    Case 1
                        strMateRebar = MateRebarZsBase(Kei_Number).RebarSet01.Main.BarMate
                    Case 2
                        strMateRebar = MateRebarZsBase(Kei_Number).RebarSet02.Main.BarMate
                    Case 3
                        strMateRebar = MateRebarZsBase(Kei_Number).RebarSet03.Main.BarMate
                    Case 4
                        strMateRebar = MateRebarZsBase(Kei_Number).RebarSet04.Main.BarMate
                    Case 5  '柱主筋
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet05.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet05.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet05.Other.BarMate
                        End Select
                    Case 6  '柱帯筋
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet06.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet06.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet06.Other.BarMate
                        End Select
                    Case 7
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet07.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet07.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet07.Other.BarMate
                        End Select
                    Case 8  '基礎スラブ筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet01.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet01.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet01.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet01.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet01.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet01.OtherY.BarMate
                        End Select
                    Case 9  '地中梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet02.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet02.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet02.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet02.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet02.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet02.OtherY.BarMate
                        End Select
                    Case 10  '大梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet03.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet03.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet03.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet03.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet03.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet03.OtherY.BarMate
                        End Select
                    Case 11  '小梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet04.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet04.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet04.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet04.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet04.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet04.OtherY.BarMate
                        End Select
                    ' Code 12 again reads DirectionalSet05. For instance, Bui 1 with Hoko 1 gives
                    ' HokyoY from MateRebarZsBase.
                    Case 12  '片持梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet05.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet05.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet05.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet05.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet05.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet05.OtherY.BarMate
                        End Select
                    Case 13  '地中梁片持主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet06.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet06.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet06.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet06.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet06.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet06.OtherY.BarMate
                        End Select
                    Case 14  '壁梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet07.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet07.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet07.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet07.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet07.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet07.OtherY.BarMate
                        End Select
                    Case 15  '地中梁壁梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet08.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet08.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet08.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet08.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet08.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZsBase(Kei_Number).DirectionalSet08.OtherY.BarMate
                        End Select
                    ' Codes 16 and 17 use RebarSet08 and RebarSet09, split on Bui as before.
                    Case 16  '壁の筋
                        Select Case Bui
                            Case 0   '主筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet08.Main.BarMate
                            Case 1   '副筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet08.Hokyo.BarMate
                            Case 2   'その他筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet08.Other.BarMate
                        End Select
                    Case 17  '地中梁壁の筋
                        Select Case Bui
                            Case 0   '主筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet09.Main.BarMate
                            Case 1   '副筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet09.Hokyo.BarMate
                            Case 2   'その他筋
                                strMateRebar = MateRebarZsBase(Kei_Number).RebarSet09.Other.BarMate
                        End Select
                    Case 18 '小梁側筋 (小梁主筋と共通)
                        strMateRebar = MateRebarZsBase(Kei_Number).Spec01.BarMate
                    Case 19 '片持梁側筋 (片持梁主筋と共通)
                        strMateRebar = MateRebarZsBase(Kei_Number).Spec02.BarMate
                    Case 20
                        strMateRebar = MateRebarZsBase(Kei_Number).VOID.BarMate
                    ' An unknown Buzai reads StandardRebar from this table, replacing any earlier
                    ' fallback value.
                    Case Else
                        strMateRebar = MateRebarZsBase(Kei_Number).StandardRebar.BarMate
                End Select
            End If

            ' Last and highest-priority table. MateRebarZs is two-dimensional, with Sou as the
            ' first index and Kei_Number as the second, and each index is compared against the
            ' upper bound of its own dimension. Sou is used nowhere else, so it changes the result
            ' only when this table is loaded. For example, with upper bounds (3, 20), Sou 2 and
            ' Kei_Number 5 read element (2, 5), while Sou 4 skips the block and keeps the
            ' MateRebarZsBase answer.
            If MateRebarZs IsNot Nothing AndAlso Sou <= UBound(MateRebarZs, 1) AndAlso Kei_Number <= UBound(MateRebarZs, 2) Then
                ' The same Buzai mapping applies. Only the element access differs, adding Sou in
                ' front of the diameter row.
                Select Case Buzai
                    Case 1
                        strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet01.Main.BarMate
                    Case 2
                        strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet02.Main.BarMate
                    Case 3
                        strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet03.Main.BarMate
                    Case 4
                        strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet04.Main.BarMate
                    Case 5  '柱主筋
                        Select Case Bui
                            Case 0  '主筋
                                ' For Buzai 5 and Bui 0, RebarSet05.Main is read for the element
                                ' chosen by Sou and the diameter row.
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet05.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet05.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet05.Other.BarMate
                        End Select
                    Case 6  '柱帯筋
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet06.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet06.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet06.Other.BarMate
                        End Select
                    Case 7
                        Select Case Bui
                            Case 0  '主筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet07.Main.BarMate
                            Case 1  '副筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet07.Hokyo.BarMate
                            Case 2  'その他筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet07.Other.BarMate
                        End Select
                    ' In the directional cases, Hoko must again be exactly 0 or 1. Any other Hoko
                    ' leaves the result from the earlier tables in place.
                    Case 8  '基礎スラブ筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet01.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet01.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet01.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet01.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet01.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet01.OtherY.BarMate
                        End Select
                    Case 9  '地中梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet02.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet02.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet02.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet02.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet02.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet02.OtherY.BarMate
                        End Select
                    Case 10  '大梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet03.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet03.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet03.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet03.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet03.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet03.OtherY.BarMate
                        End Select
                    Case 11  '小梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet04.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet04.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet04.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet04.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet04.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet04.OtherY.BarMate
                        End Select
                    ' Example: Sou 1, Buzai 12, Bui 0 and Hoko 1 read DirectionalSet05.MainY from
                    ' element (1, Kei_Number).
                    Case 12  '片持梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet05.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet05.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet05.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet05.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet05.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet05.OtherY.BarMate
                        End Select
                    Case 13  '地中梁片持主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet06.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet06.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet06.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet06.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet06.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet06.OtherY.BarMate
                        End Select
                    Case 14  '壁梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet07.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet07.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet07.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet07.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet07.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet07.OtherY.BarMate
                        End Select
                    Case 15  '地中梁壁梁主筋
                        Select Case Bui
                            Case 0  '主筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet08.MainX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet08.MainY.BarMate
                            Case 1  '副筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet08.HokyoX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet08.HokyoY.BarMate
                            Case 2  'その他筋
                                If Hoko = 0 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet08.OtherX.BarMate
                                If Hoko = 1 Then strMateRebar = MateRebarZs(Sou, Kei_Number).DirectionalSet08.OtherY.BarMate
                        End Select
                    Case 16  '壁の筋
                        Select Case Bui
                            Case 0   '主筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet08.Main.BarMate
                            Case 1   '副筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet08.Hokyo.BarMate
                            Case 2   'その他筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet08.Other.BarMate
                        End Select
                    Case 17  '地中梁壁の筋
                        Select Case Bui
                            Case 0   '主筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet09.Main.BarMate
                            Case 1   '副筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet09.Hokyo.BarMate
                            Case 2   'その他筋
                                strMateRebar = MateRebarZs(Sou, Kei_Number).RebarSet09.Other.BarMate
                        End Select
                    ' Codes 18 and 19 read Spec01 and Spec02 for this Sou and diameter row.
                    Case 18 '小梁側筋 (小梁主筋と共通)
                        strMateRebar = MateRebarZs(Sou, Kei_Number).Spec01.BarMate
                    Case 19 '片持梁側筋 (片持梁主筋と共通)
                        strMateRebar = MateRebarZs(Sou, Kei_Number).Spec02.BarMate
                    Case 20
                        strMateRebar = MateRebarZs(Sou, Kei_Number).VOID.BarMate
                    ' A Buzai outside 1 to 20 reads StandardRebar. When this table covers the
                    ' indices, that value is final.
                    Case Else
                        strMateRebar = MateRebarZs(Sou, Kei_Number).StandardRebar.BarMate
                End Select
            End If
            ' Only the table branch copies strMateRebar into MateName. The HighBar branch writes
            ' MateName directly and never touches strMateRebar. When all four tables are loaded
            ' and cover the indices, four assignments happen and only the MateRebarZs one is
            ' returned.
            MateName = strMateRebar

        End If
        ' An empty string can come from several cases: KEI found neither in the diameter list nor
        ' in HighBar, no table covering the row, codes that matched no branch in any loaded table,
        ' or a table entry whose BarMate is itself empty.
        Return MateName
    End Function

End Class
End Namespace
