' Writes one layout's drawings into SQLite. WriteFuseJikuZumenRows inserts a ZumenFuseJiku row for
' each drawing in the array, then calls the line, circle, text, sunpo and seko-tag writers for
' that drawing, so every child row carries the same ID and drawing number. Each writer uses the
' class's shared _command object and clears its parameters and sets its CommandText before each
' insert, so calls must not overlap. Each method returns 0 on success, the SQLiteException error
' code on a database error, or 10000 for any other exception, and in that last case it keeps the
' message in _lastErrorMessage. A missing or empty input writes nothing and returns 0.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Imports SCLib4
Namespace GarroLor
Partial Public Class Database

   ''' <summary>
   ''' Inserts one ZumenFuseJiku row for each drawing in ZdArray and uses the array index as
   ''' ZumenNo. After each row it writes that drawing's child shapes. Processing stops at the first
   ''' drawing whose child writers return a nonzero code, and that code is returned. Element 0 is
   ''' never written, so the array is read as 1-based.
   ''' </summary>
   Private Function WriteFuseJikuZumenRows(id As Integer, ByVal ZdArray As FileFormat.LayoutFuseJikuxStructure.ZumenFuseJikuxStructure()) As Integer

      Dim RecCount As Integer = 0

      ' A null array, or one whose upper bound is 0, returns 0 with no database access. For
      ' example, a one-element array has UBound 0 and counts as empty because its only element is
      ' index 0.
      If ZdArray Is Nothing OrElse UBound(ZdArray) < 1 Then
         Return (RecCount)
      End If

      ' The statement is built once before the loop and reassigned to the command on every pass.
      ' Its contents never depend on the drawing being written.
      Dim sql As String = "" ' SQL文

      ' < SQL文の設定 >
      sql = "INSERT INTO ZumenFuseJiku("
      ' The column list and the VALUES list below must keep the same order and count. A new column
      ' needs an entry here, a matching placeholder in VALUES and a parameter bound in the loop.
      sql += "ID,"
      sql += "ZumenNo,"
      sql += "ZumenKind,"
      sql += "Ztitle,"
      sql += "Zxo,"
      sql += "Zyo,"
      sql += "Zwidth,"
      sql += "ZHeight,"
      sql += "KijyunPos,"
      sql += "Pos1x,"
      sql += "Pos1y,"
      sql += "Pos2x,"
      sql += "Pos2y,"
      sql += "Rot,"
      sql += "Ipos,"
      sql += "TitleHeight,"
      sql += "FrameXYZ,"
      sql += "Xs,"
      sql += "Xe,"
      sql += "Ys,"
      sql += "Ye,"
      sql += "Zs,"
      sql += "Ze,"
      sql += "FrameNo,"
      sql += "ViewRCZ,"
      sql += "ViewSZ,"
      sql += "Idst,"
      sql += "Ikyori,"
      sql += "Scale1,"
      sql += "Scale2,"
      sql += "AutoCalcAki,"
      sql += "AkiL,"
      sql += "AkiD,"
      sql += "AkiR,"
      sql += "AkiU,"
      sql += "SpaceOnOffL,"
      sql += "TnameAreaL,"
      sql += "SunpoAreaL,"
      sql += "SpaceOnOffD,"
      sql += "TnameAreaD,"
      sql += "SunpoAreaD,"
      sql += "SpaceOnOffR,"
      sql += "TnameAreaR,"
      sql += "SunpoAreaR,"
      sql += "SpaceOnOffU,"
      sql += "TnameAreaU,"
      sql += "SunpoAreaU,"
      sql += "LevelOnOffFGG,"
      sql += "LevelOnOffFBB,"
      sql += "LevelOnOffGGG,"
      sql += "LevelOnOffBBB,"
      sql += "LevelOnOffFSS,"
      sql += "LevelOnOffSSS,"
      sql += "LevelFGG,"
      sql += "LevelFBB,"
      sql += "LevelGGG,"
      sql += "LevelBBB,"
      sql += "LevelFSS,"
      sql += "LevelSSS,"
      sql += "BoxROnOff,"
      sql += "OrgTreeNo,"
      sql += "TableVersion,"
      sql += "OrgAkiL,"
      sql += "OrgAkiD,"
      sql += "OrgAkiR,"
      sql += "OrgAkiU)"
      ' Each placeholder is matched by name to a parameter added inside the loop, so a placeholder
      ' with no bound parameter or a misspelled one breaks every insert.
      sql += " VALUES (  "
      sql += "@ID,"
      sql += "@ZumenNo,"
      sql += "@ZumenKind,"
      sql += "@Ztitle,"
      sql += "@Zxo,"
      sql += "@Zyo,"
      sql += "@ZWidth,"
      sql += "@ZHeight,"
      sql += "@KijyunPos,"
      sql += "@Pos1x,"
      sql += "@Pos1y,"
      sql += "@Pos2x,"
      sql += "@Pos2y,"
      sql += "@Rot,"
      sql += "@Ipos,"
      sql += "@TitleHeight,"
      sql += "@FrameXYZ,"
      sql += "@Xs,"
      sql += "@Xe,"
      sql += "@Ys,"
      sql += "@Ye,"
      sql += "@Zs,"
      sql += "@Ze,"
      sql += "@FrameNo,"
      sql += "@ViewRCZ,"
      sql += "@ViewSZ,"
      sql += "@Idst,"
      sql += "@Ikyori,"
      sql += "@Scale1,"
      sql += "@Scale2,"
      sql += "@AutoCalcAki,"
      sql += "@AkiL,"
      sql += "@AkiD,"
      sql += "@AkiR,"
      sql += "@AkiU,"
      sql += "@SpaceOnOffL,"
      sql += "@TnameAreaL,"
      sql += "@SunpoAreaL,"
      sql += "@SpaceOnOffD,"
      sql += "@TnameAreaD,"
      sql += "@SunpoAreaD,"
      sql += "@SpaceOnOffR,"
      sql += "@TnameAreaR,"
      sql += "@SunpoAreaR,"
      sql += "@SpaceOnOffU,"
      sql += "@TnameAreaU,"
      sql += "@SunpoAreaU,"
      sql += "@LevelOnOffFGG,"
      sql += "@LevelOnOffFBB,"
      sql += "@LevelOnOffGGG,"
      sql += "@LevelOnOffBBB,"
      sql += "@LevelOnOffFSS,"
      sql += "@LevelOnOffSSS,"
      sql += "@LevelFGG,"
      sql += "@LevelFBB,"
      sql += "@LevelGGG,"
      sql += "@LevelBBB,"
      sql += "@LevelFSS,"
      sql += "@LevelSSS,"
      sql += "@BoxROnOff,"
      sql += "@OrgTreeNo,"
      sql += "@TableVersion,"
      sql += "@OrgAkiL,"
      sql += "@OrgAkiD,"
      sql += "@OrgAkiR,"
      sql += "@OrgAkiU)"

      ' One Try wraps the whole loop. An exception on drawing i abandons that drawing and all
      ' later ones, and rows already inserted for earlier drawings are not removed here.
      Try

         ' The loop starts at 1 to match the 1-based array. With UBound 3, drawings 1, 2 and 3 are
         ' stored with ZumenNo 1, 2 and 3.
         For i As Integer = 1 To UBound(ZdArray)

            ' This must be cleared on every pass because the child writers called at the end of
            ' the previous pass leave their own parameters on the shared command.
            _command.Parameters.Clear()
            _command.Parameters.Add("@ID", DbType.Int32).Value = id
            ' ZumenNo is the loop index, bound as Int16. The child writers receive the same i, so
            ' their rows link back to this drawing through ID and ZumenNo.
            _command.Parameters.Add("@ZumenNo", DbType.Int16).Value = i
            _command.Parameters.Add("@ZumenKind", DbType.Int32).Value = ZdArray(i).ZumenKind
            _command.Parameters.Add("@Ztitle", DbType.String).Value = ZdArray(i).Ztitle
            _command.Parameters.Add("@Zxo", DbType.Double).Value = ZdArray(i).Zxo
            _command.Parameters.Add("@Zyo", DbType.Double).Value = ZdArray(i).Zyo
            _command.Parameters.Add("@ZWidth", DbType.Double).Value = ZdArray(i).ZWidth
            _command.Parameters.Add("@ZHeight", DbType.Double).Value = ZdArray(i).ZHeight
            _command.Parameters.Add("@KijyunPos", DbType.Int16).Value = ZdArray(i).KijyunPos
            _command.Parameters.Add("@Pos1x", DbType.Double).Value = ZdArray(i).Pos1x
            _command.Parameters.Add("@Pos1y", DbType.Double).Value = ZdArray(i).Pos1y
            _command.Parameters.Add("@Pos2x", DbType.Double).Value = ZdArray(i).Pos2x
            _command.Parameters.Add("@Pos2y", DbType.Double).Value = ZdArray(i).Pos2y
            _command.Parameters.Add("@Rot", DbType.Double).Value = ZdArray(i).Rot
            _command.Parameters.Add("@Ipos", DbType.Int32).Value = ZdArray(i).Ipos
            _command.Parameters.Add("@TitleHeight", DbType.Double).Value = ZdArray(i).TitleHeight
            _command.Parameters.Add("@FrameXYZ", DbType.String).Value = ZdArray(i).FrameXYZ
            _command.Parameters.Add("@Xs", DbType.Int32).Value = ZdArray(i).Xs
            _command.Parameters.Add("@Xe", DbType.Int32).Value = ZdArray(i).Xe
            _command.Parameters.Add("@Ys", DbType.Int32).Value = ZdArray(i).Ys
            _command.Parameters.Add("@Ye", DbType.Int32).Value = ZdArray(i).Ye
            _command.Parameters.Add("@Zs", DbType.Int32).Value = ZdArray(i).Zs
            _command.Parameters.Add("@Ze", DbType.Int32).Value = ZdArray(i).Ze
            _command.Parameters.Add("@FrameNo", DbType.Int32).Value = ZdArray(i).FrameNo
            _command.Parameters.Add("@ViewRCZ", DbType.Int32).Value = ZdArray(i).ViewRCZ
            _command.Parameters.Add("@ViewSZ", DbType.Int32).Value = ZdArray(i).ViewSZ
            _command.Parameters.Add("@Idst", DbType.Double).Value = ZdArray(i).Idst
            _command.Parameters.Add("@Ikyori", DbType.Double).Value = ZdArray(i).Ikyori
            _command.Parameters.Add("@Scale1", DbType.Double).Value = ZdArray(i).Scale1
            _command.Parameters.Add("@Scale2", DbType.Double).Value = ZdArray(i).Scale2
            _command.Parameters.Add("@AutoCalcAki", DbType.Int32).Value = ZdArray(i).AutoCalcAki
            _command.Parameters.Add("@AkiL", DbType.Double).Value = ZdArray(i).AkiL
            _command.Parameters.Add("@AkiD", DbType.Double).Value = ZdArray(i).AkiD
            _command.Parameters.Add("@AkiR", DbType.Double).Value = ZdArray(i).AkiR
            _command.Parameters.Add("@AkiU", DbType.Double).Value = ZdArray(i).AkiU
            _command.Parameters.Add("@SpaceOnOffL", DbType.Int32).Value = ZdArray(i).SpaceOnOffL
            _command.Parameters.Add("@TnameAreaL", DbType.Double).Value = ZdArray(i).TnameAreaL
            _command.Parameters.Add("@SunpoAreaL", DbType.Double).Value = ZdArray(i).SunpoAreaL
            _command.Parameters.Add("@SpaceOnOffD", DbType.Int32).Value = ZdArray(i).SpaceOnOffD
            _command.Parameters.Add("@TnameAreaD", DbType.Double).Value = ZdArray(i).TnameAreaD
            _command.Parameters.Add("@SunpoAreaD", DbType.Double).Value = ZdArray(i).SunpoAreaD
            _command.Parameters.Add("@SpaceOnOffR", DbType.Int32).Value = ZdArray(i).SpaceOnOffR
            _command.Parameters.Add("@TnameAreaR", DbType.Double).Value = ZdArray(i).TnameAreaR
            _command.Parameters.Add("@SunpoAreaR", DbType.Double).Value = ZdArray(i).SunpoAreaR
            _command.Parameters.Add("@SpaceOnOffU", DbType.Int32).Value = ZdArray(i).SpaceOnOffU
            _command.Parameters.Add("@TnameAreaU", DbType.Double).Value = ZdArray(i).TnameAreaU
            _command.Parameters.Add("@SunpoAreaU", DbType.Double).Value = ZdArray(i).SunpoAreaU
            _command.Parameters.Add("@LevelOnOffFGG", DbType.Int16).Value = ZdArray(i).LevelOnOffFGG
            _command.Parameters.Add("@LevelOnOffFBB", DbType.Int16).Value = ZdArray(i).LevelOnOffFBB
            _command.Parameters.Add("@LevelOnOffGGG", DbType.Int16).Value = ZdArray(i).LevelOnOffGGG
            _command.Parameters.Add("@LevelOnOffBBB", DbType.Int16).Value = ZdArray(i).LevelOnOffBBB
            _command.Parameters.Add("@LevelOnOffFSS", DbType.Int16).Value = ZdArray(i).LevelOnOffFSS
            _command.Parameters.Add("@LevelOnOffSSS", DbType.Int16).Value = ZdArray(i).LevelOnOffSSS
            _command.Parameters.Add("@LevelFGG", DbType.Double).Value = ZdArray(i).LevelFGG
            _command.Parameters.Add("@LevelFBB", DbType.Double).Value = ZdArray(i).LevelFBB
            _command.Parameters.Add("@LevelGGG", DbType.Double).Value = ZdArray(i).LevelGGG
            _command.Parameters.Add("@LevelBBB", DbType.Double).Value = ZdArray(i).LevelBBB
            _command.Parameters.Add("@LevelFSS", DbType.Double).Value = ZdArray(i).LevelFSS
            _command.Parameters.Add("@LevelSSS", DbType.Double).Value = ZdArray(i).LevelSSS
            _command.Parameters.Add("@BoxROnOff", DbType.Int16).Value = ZdArray(i).BoxROnOff
            _command.Parameters.Add("@OrgTreeNo", DbType.Int32).Value = ZdArray(i).OrgTreeNo
            ' TableVersion is written as the constant 3 for every row and is not taken from the
            ' drawing structure.
            _command.Parameters.Add("@TableVersion", DbType.Int32).Value = 3
            _command.Parameters.Add("@OrgAkiL", DbType.Double).Value = ZdArray(i).OrgAkiL
            _command.Parameters.Add("@OrgAkiD", DbType.Double).Value = ZdArray(i).OrgAkiD
            _command.Parameters.Add("@OrgAkiR", DbType.Double).Value = ZdArray(i).OrgAkiR
            _command.Parameters.Add("@OrgAkiU", DbType.Double).Value = ZdArray(i).OrgAkiU

            ' CommandText has to be reset on each pass because the child writers replace it with
            ' their own INSERT statements.
            _command.CommandText = sql
            ' ExecuteNonQuery returns the number of rows inserted. One or more becomes 0
            ' (success), and 0 rows becomes the shared error number 10000.
            RecCount = _command.ExecuteNonQuery()
            If RecCount > 0 Then
               RecCount = 0
            Else
               RecCount = 10000
            End If

            ' The child writers run in a fixed order: lines, circles, texts, sunpo, then seko
            ' tags, each for drawing i only. A nonzero code from any of them ends the loop and
            ' skips the remaining writers and drawings.
            RecCount = WriteFuseJikuZumenLine(id, i, ZdArray(i).DrawData.LineItem)
            If RecCount <> 0 Then Exit For
            RecCount = WriteFuseJikuZumenCircle(id, i, ZdArray(i).DrawData.CircleItem)
            If RecCount <> 0 Then Exit For
            RecCount = WriteFuseJikuZumenText(id, i, ZdArray(i).DrawData.TextItem)
            If RecCount <> 0 Then Exit For
            RecCount = WriteFuseJikuZumenSunpo(id, i, ZdArray(i).DrawData.SunpoItem)
            If RecCount <> 0 Then Exit For
            RecCount = WriteFuseJikuZumenSekoTag(id, i, ZdArray(i).DrawData.SekoTagBlock)
            If RecCount <> 0 Then Exit For
         Next i
      Catch ex As SQLiteException
         ' The SQLite error code is returned as it stands, and _lastErrorMessage is not updated on
         ' this path.
         RecCount = ex.ErrorCode
      Catch ex As Exception
         ' For any other exception, the message is kept on the instance so the caller can read it
         ' after getting 10000.
         _lastErrorMessage = ex.Message
         RecCount = 10000 ' エラーならば、共通エラー番号を与える
      End Try

      Return (RecCount)

   End Function

   ''' <summary>
   ''' Inserts one FuseJikuZumenLine row for each line item, tagged with the caller's ID and
   ''' ZumenNo. No numbers the items from 1 in list order, so the three lines of a drawing get No 1,
   ''' 2 and 3, and numbering restarts for each drawing.
   ''' </summary>
   Public Function WriteFuseJikuZumenLine(ID As Integer, ZumenNo As Integer, ByVal LineItems As List(Of FileFormat.FuseJikuPropLinexStructure)) As Integer

      Dim RecCount As Integer = 0
      Dim ri As Integer

      ' A null or empty list returns 0 without changing _command. This lets drawings with no lines
      ' pass straight through the caller's chain.
      If LineItems Is Nothing OrElse LineItems.Count < 1 Then
         Return (RecCount)
      End If

      Dim sql As String = "" ' SQL文

      ' < SQL文の設定 >
      sql = "INSERT INTO FuseJikuZumenLine("
      sql += "ID,"
      sql += "ZumenNo,"
      sql += "No,"
      sql += "LayerID,"
      sql += "LineNo,"
      sql += "LineWidth,"
      sql += "X1,"
      sql += "Y1,"
      sql += "X2,"
      sql += "Y2,"
      sql += "Scale,"
      sql += "TagID)"
      sql += " VALUES (  "
      sql += "@ID,"
      sql += "@ZumenNo,"
      sql += "@No,"
      sql += "@LayerID,"
      sql += "@LineNo,"
      sql += "@LineWidth,"
      sql += "@X1,"
      sql += "@Y1,"
      sql += "@X2,"
      sql += "@Y2,"
      sql += "@Scale,"
      sql += "@TagID)"

      Try
         ' The counter restarts at 0 on every call, so No is unique only within one ID and ZumenNo
         ' pair.
         ri = 0
         For Each LineItem As FileFormat.FuseJikuPropLinexStructure In LineItems

            ' The counter is incremented before it is bound, so the first item gets No 1, not 0.
            ri = ri + 1

            ' This removes parameters left by the previous item or by another writer that used the
            ' shared command.
            _command.Parameters.Clear()
            _command.Parameters.Add("@ID", DbType.Int32).Value = ID
            _command.Parameters.Add("@ZumenNo", DbType.Int32).Value = ZumenNo
            _command.Parameters.Add("@No", DbType.Int32).Value = ri
            _command.Parameters.Add("@LayerID", DbType.Int32).Value = LineItem.LayerID
            _command.Parameters.Add("@LineNo", DbType.Int32).Value = LineItem.LineNo
            _command.Parameters.Add("@LineWidth", DbType.Int32).Value = LineItem.LineWidth
            _command.Parameters.Add("@X1", DbType.Double).Value = LineItem.X1
            _command.Parameters.Add("@Y1", DbType.Double).Value = LineItem.Y1
            _command.Parameters.Add("@X2", DbType.Double).Value = LineItem.X2
            _command.Parameters.Add("@Y2", DbType.Double).Value = LineItem.Y2
            _command.Parameters.Add("@Scale", DbType.Double).Value = LineItem.Scale
            _command.Parameters.Add("@TagID", DbType.Int32).Value = LineItem.TagID

            ' The same statement is used on every pass, and only the parameter values change
            ' between items.
            _command.CommandText = sql
            ' A positive row count is turned into 0. Any other count is kept as returned, so an
            ' insert that reports 0 rows still yields 0 and the loop goes on.
            RecCount = _command.ExecuteNonQuery()
            If RecCount > 0 Then
               RecCount = 0
            End If

         Next LineItem

      Catch ex As SQLiteException
         ' Because the Try encloses the loop, an exception stops at the failing item. Items after
         ' it are not inserted, and items before it stay written.
         RecCount = ex.ErrorCode
      Catch ex As Exception
         _lastErrorMessage = ex.Message
         ' The shared error number matches the one used by the drawing-row writer, so the caller
         ' cannot tell which writer failed from the code alone.
         RecCount = 10000 ' エラーならば、共通エラー番号を与える
      End Try

      Return (RecCount)

   End Function


   ''' <summary>
   ''' Inserts one FuseJikuZumenCircle row for each circle item, storing line style, circle type,
   ''' centre, radius, start and end angles, scale and tag. It numbers items from 1 per call and
   ''' returns codes the same way as the line writer.
   ''' </summary>
   Public Function WriteFuseJikuZumenCircle(ID As Integer, ZumenNo As Integer, ByVal CircleItems As List(Of FileFormat.FuseJikuPropCirclexStructure)) As Integer

      Dim RecCount As Integer = 0
      Dim ri As Integer

      ' A null or empty list returns 0 without touching the database.
      If CircleItems Is Nothing OrElse CircleItems.Count < 1 Then
         Return (RecCount)
      End If

      Dim sql As String = "" ' SQL文

      ' < SQL文の設定 >
      sql = "INSERT INTO FuseJikuZumenCircle("
      sql += "ID,"
      sql += "ZumenNo,"
      sql += "No,"
      sql += "LayerID,"
      sql += "LineNo,"
      sql += "LineWidth,"
      sql += "CircleType,"
      sql += "Cx,"
      sql += "Cy,"
      sql += "Radius,"
      sql += "AngleS,"
      sql += "AngleE,"
      sql += "Scale,"
      sql += "TagID)"
      sql += " VALUES (  "
      sql += "@ID,"
      sql += "@ZumenNo,"
      sql += "@No,"
      sql += "@LayerID,"
      sql += "@LineNo,"
      sql += "@LineWidth,"
      sql += "@CircleType,"
      sql += "@Cx,"
      sql += "@Cy,"
      sql += "@Radius,"
      sql += "@AngleS,"
      sql += "@AngleE,"
      sql += "@Scale,"
      sql += "@TagID)"

      Try
         ' No starts again from 1 for each drawing, because the counter is reset on every call.
         ri = 0
         For Each CircleItem As FileFormat.FuseJikuPropCirclexStructure In CircleItems

            ri = ri + 1

            ' Parameters bound by the previous item or by the line writer are removed before
            ' rebinding.
            _command.Parameters.Clear()
            _command.Parameters.Add("@ID", DbType.Int32).Value = ID
            _command.Parameters.Add("@ZumenNo", DbType.Int32).Value = ZumenNo
            _command.Parameters.Add("@No", DbType.Int32).Value = ri
            _command.Parameters.Add("@LayerID", DbType.Int32).Value = CircleItem.LayerID
            _command.Parameters.Add("@LineNo", DbType.Int32).Value = CircleItem.LineNo
            _command.Parameters.Add("@LineWidth", DbType.Int32).Value = CircleItem.LineWidth
            ' CircleType and the two angles are stored exactly as given. This method does not
            ' check or normalise them.
            _command.Parameters.Add("@CircleType", DbType.Int32).Value = CircleItem.CircleType
            _command.Parameters.Add("@Cx", DbType.Double).Value = CircleItem.Cx
            _command.Parameters.Add("@Cy", DbType.Double).Value = CircleItem.Cy
            _command.Parameters.Add("@Radius", DbType.Double).Value = CircleItem.Radius
            _command.Parameters.Add("@AngleS", DbType.Double).Value = CircleItem.AngleS
            _command.Parameters.Add("@AngleE", DbType.Double).Value = CircleItem.AngleE
            _command.Parameters.Add("@Scale", DbType.Double).Value = CircleItem.Scale
            _command.Parameters.Add("@TagID", DbType.Int32).Value = CircleItem.TagID

            ' CommandText is set on every pass because the line writer, called just before this
            ' one, left its own statement on the shared command.
            _command.CommandText = sql
            ' A positive row count becomes 0. Only an exception yields a nonzero result from this
            ' method.
            RecCount = _command.ExecuteNonQuery()
            If RecCount > 0 Then
               RecCount = 0
            End If

         Next CircleItem

      Catch ex As SQLiteException
         ' An exception stops the loop at the failing circle. The caller then skips the text,
         ' sunpo and seko-tag writers for this drawing.
         RecCount = ex.ErrorCode
      Catch ex As Exception
         _lastErrorMessage = ex.Message
         RecCount = 10000 ' エラーならば、共通エラー番号を与える
      End Try

      Return (RecCount)

   End Function


   ''' <summary>
   ''' Inserts one FuseJikuZumenText row for each text item, with anchor position code, point,
   ''' angle, character height, string, scale and tag. It follows the same numbering, empty-input
   ''' and return-code rules as the line and circle writers.
   ''' </summary>
   Public Function WriteFuseJikuZumenText(ID As Integer, ZumenNo As Integer, ByVal TextItems As List(Of FileFormat.FuseJikuPropTextxStructure)) As Integer

      Dim RecCount As Integer = 0
      Dim ri As Integer

      ' Drawings with no text items return 0 here, so the caller goes on to the sunpo writer.
      If TextItems Is Nothing OrElse TextItems.Count < 1 Then
         Return (RecCount)
      End If

      Dim sql As String = "" ' SQL文

      ' < SQL文の設定 >
      sql = "INSERT INTO FuseJikuZumenText("
      sql += "ID,"
      sql += "ZumenNo,"
      sql += "No,"
      sql += "LayerID,"
      sql += "Pos,"
      sql += "Px,"
      sql += "Py,"
      sql += "Deg,"
      sql += "MojiHeight,"
      sql += "Txt,"
      sql += "Scale,"
      sql += "TagID)"
      sql += " VALUES (  "
      sql += "@ID,"
      sql += "@ZumenNo,"
      sql += "@No,"
      sql += "@LayerID,"
      sql += "@Pos,"
      sql += "@Px,"
      sql += "@Py,"
      sql += "@Deg,"
      sql += "@MojiHeight,"
      sql += "@Txt,"
      sql += "@Scale,"
      sql += "@TagID)"

      Try
         ri = 0
         ' Each text item becomes exactly one row, and its No is its 1-based position in the list.
         For Each TextItem As FileFormat.FuseJikuPropTextxStructure In TextItems

            ri = ri + 1

            ' The shared command still holds the circle writer's parameters from the earlier call,
            ' so they must be cleared first.
            _command.Parameters.Clear()
            _command.Parameters.Add("@ID", DbType.Int32).Value = ID
            _command.Parameters.Add("@ZumenNo", DbType.Int32).Value = ZumenNo
            _command.Parameters.Add("@No", DbType.Int32).Value = ri
            _command.Parameters.Add("@LayerID", DbType.Int32).Value = TextItem.LayerID
            _command.Parameters.Add("@Pos", DbType.Int32).Value = TextItem.Pos
            _command.Parameters.Add("@Px", DbType.Double).Value = TextItem.Px
            _command.Parameters.Add("@Py", DbType.Double).Value = TextItem.Py
            _command.Parameters.Add("@Deg", DbType.Double).Value = TextItem.Deg
            _command.Parameters.Add("@MojiHeight", DbType.Double).Value = TextItem.MojiHeight
            ' The text is bound as a string parameter, not joined into the SQL. Quotes or other
            ' special characters in Txt therefore need no escaping.
            _command.Parameters.Add("@Txt", DbType.String).Value = TextItem.Txt
            _command.Parameters.Add("@Scale", DbType.Double).Value = TextItem.Scale
            _command.Parameters.Add("@TagID", DbType.Int32).Value = TextItem.TagID

            _command.CommandText = sql
            ' A positive row count becomes 0. A nonzero return can only come from the exception
            ' handlers below.
            RecCount = _command.ExecuteNonQuery()
            If RecCount > 0 Then
               RecCount = 0
            End If

         Next TextItem

      Catch ex As SQLiteException
         ' The SQLite error code is passed back to the drawing-row writer, which then stops
         ' processing further drawings.
         RecCount = ex.ErrorCode
      Catch ex As Exception
         _lastErrorMessage = ex.Message
         RecCount = 10000 ' エラーならば、共通エラー番号を与える
      End Try

      Return (RecCount)

   End Function


End Class
End Namespace
