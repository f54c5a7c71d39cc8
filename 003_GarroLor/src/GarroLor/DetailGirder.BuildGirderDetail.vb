' Turns one polygon girder from the job data into a three-dimensional detail record,
' DetailTemplate, holding a stirrup record and a rebar layout per eight-point solid. The settings
' table is chosen by StaFile and the hatch by HaiRec, and the start and end nodes are resolved to
' grid coordinates. Connected members on each end are collected and handed to ComputeSolidLimits,
' which works on the shared cover values and end flags. Missing bar marks are filled in, and a
' local frame X with its inverse REP is built from the girder axis. Each solid is then cut to its
' end planes, and its corner envelope goes to BuildRebarLayout. The state shared with other
' members is DetailTemplate, GirderGroupSettings, GirderGroupHatch, RebarCache and the column and
' frame settings, and Detail3D.IsAborted with the three ProgressCount values narrows which ends
' and solids are built.
Option Strict Off
Option Explicit On

Imports SCLib4
Imports SCLib4.CoordCalcClass
Imports GarroLor.FileFormat
Imports GarroLor.CoordTool

Namespace GarroLor
Partial Public Class DetailGirder

	''' <summary>
	''' Builds DetailTemplate for the polygon girder: it loads the girder settings and hatch,
	''' applies the covers of the connected members, then makes one stirrup record and one rebar
	''' layout per eight-point solid. Every path that reaches the end returns True. DetailTemplate
	''' stays Nothing when the polygon is rejected. index is only handed on to BuildRebarLayout.
	''' </summary>
	Private Shared Function BuildGirderDetail(index As Integer, ByRef girder As Polygon3DArrayxStructure) As Boolean
		' i, j and k take LineID, SolidNum and HaiRec. j = 1 marks a girder made of a single
		' solid, and that changes both the end filter and how the solid is cut further down.
		Dim i, j, k As Integer
		Dim y4 As String
		Dim z4 As Integer
		Dim Fugo As String
		' Model coordinates of the girder axis. They stay as read unless the two points coincide,
		' in which case they are spread by 0.01 before the frame is built.
		Dim XSP, YSP, ZSP, XEP, YEP, ZEP As Double
		Dim Err As Boolean
		' Grid coordinates of the start and end nodes, as filled in by GetNodeCoordinates. They
		' are written into DetailTemplate and also supply the comparison keys below.
		Dim STX, STY, STZ, ENX, ENY, ENZ As Integer
		' TMP_Z becomes the lower of the two node levels. TMP_HO takes the hatch Correction value,
		' and only 0 and 1 are handled by the branches that use it.
		Dim TMP_Z, TMP_HO As Integer
		' Copies of the start and end plan coordinates, compared with Detail3D.ProgressCountA and
		' ProgressCountB to decide which end is being built.
		Dim YB_STX, YB_STY, YB_ENX, YB_ENY As Integer
		' Covers on the four sides of the section, measured inward from the solid's corner edges
		' when the stirrup and envelope corners are placed.
		Dim CovTop, CovBtm, CovLft, CovRgt As Double
		Dim SPX, SPY, SPZ As Double
		Dim PlnA, PlnB, PlnC, PlnD As Double
		Dim MvX, MvY, MvZ As Double
		Dim XX, YY As Double
		Dim EVX, EVY As Double
		Dim DX As Integer

		Dim TempPD1 As Polygon3DArrayxStructure
		Dim TempPD2 As Polygon3DArrayxStructure
		Dim TempPD3 As Polygon3DArrayxStructure
		Dim TempPD4 As Polygon3DArrayxStructure


		Dim TempCCS1 As CCCSTAxStructure
		Dim TempCCS2 As CCCSTAxStructure
		Dim TempCCH1 As CCCHAIxStructure
		Dim TempCCH2 As CCCHAIxStructure

		Dim TempFFS1 As FFFSTAxStructure
		Dim TempFFS2 As FFFSTAxStructure
		Dim TempFFH1 As FFFHAIxStructure
		Dim TempFFH2 As FFFHAIxStructure

		' Side flags gathered while walking girder.Connect. CrsCenterFlg and CCCFlg belong to the
		' BUI = 1 end, CrsLeftFlg and CCLEFTFlg to the BUI = 2 end, and CrsRightFlg and CCRIGHTFlg
		' mark a KisoID member on the BUI = 1 and BUI = 2 ends respectively.
		Dim CrsCenterFlg As Boolean
		Dim CrsLeftFlg As Boolean
		Dim CrsRightFlg As Boolean

		Dim CCCFlg As Boolean
		Dim CCLEFTFlg As Boolean
		Dim CCRIGHTFlg As Boolean

		' End flags handed to both ComputeSolidLimits calls. They are cleared once before the
		' first call, so the second call receives whatever the first one left in them.
		Dim STSKLOP, EDSKLOP, STSKSP, EDSKSP As Boolean

		Dim TekMrk As String
		Dim SubB As String

		' REP receives the matrix that InverseMatrix derives from X, and it is passed on together
		' with X to BuildRebarLayout.
		Dim REP(4, 4) As Double
		Dim L0 As Double
		Dim L1 As Double

		' Cleared first, so that a girder rejected anywhere below leaves Nothing in the shared
		' template rather than the record from an earlier call.
		DetailTemplate = Nothing

		i = girder.LineID
		j = girder.SolidNum
		k = girder.HaiRec
		y4 = girder.StaFile
		z4 = girder.StaRec
		Fugo = girder.FgoName

		XSP = girder.SinSx
		YSP = girder.SinSy
		ZSP = girder.SinSz
		XEP = girder.SinEx
		YEP = girder.SinEy
		ZEP = girder.SinEz

		Err = False

		' Only LineID 2402 goes through loading and member collection. Any other LineID jumps to
		' the Else branch, sets Err True and continues with whatever GirderGroupSettings and
		' GirderGroupHatch already hold.
		If i = 2402 Then
			' When IsSectionAligned returns False, Err stays False, nothing is built, and the
			' method still reaches its final True.
			If IsSectionAligned(girder, XSP, YSP, ZSP, XEP, YEP, ZEP) = True Then
				' StaFile names the table and StaRec is the row, which must lie between 1 and the
				' table's upper bound. An unknown name or an out-of-range row leaves
				' GirderGroupSettings unchanged from the previous girder.
				Select Case y4
					Case "FGGSTA"
						If (z4 > 0) And (z4 <= UBound(JobData.FGGSTA)) Then
							GirderGroupSettings = SetDataClass.SetGGGsta(JobData.FGGSTA(z4))
						End If
					Case "CFGSTA"
						If (z4 > 0) And (z4 <= UBound(JobData.CFGSTA)) Then
							GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CFGSTA(z4))
						End If
					Case "GGGSTA"
						If (z4 > 0) And (z4 <= UBound(JobData.GGGSTA)) Then
							GirderGroupSettings = SetDataClass.SetGGGsta(JobData.GGGSTA(z4))
						End If
					Case "CGGSTA"
						If (z4 > 0) And (z4 <= UBound(JobData.CGGSTA)) Then
							GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CGGSTA(z4))
						End If
				End Select
				' The hatch is found by HaiRec, and its Kbr covers are copied into the shared
				' RebarCache before any filtering takes place.
				GirderGroupHatch = SetDataClass.SearchJobDataGGhai(k)

				RebarCache.D = GirderGroupHatch.Kbr.D
				RebarCache.U = GirderGroupHatch.Kbr.U
				RebarCache.L = GirderGroupHatch.Kbr.L
				RebarCache.R = GirderGroupHatch.Kbr.R

				Dim NS As KEINODExStructure
				Dim NE As KEINODExStructure

				' The hatch names the start and end nodes of the girder, and they are resolved to
				' grid coordinates next.
				NS = CalcSub.GetPolyNode(GirderGroupHatch.SNodeID)
				NE = CalcSub.GetPolyNode(GirderGroupHatch.ENodeID)


				Dim TempNS1 As KEINODExStructure
				Dim NSYAKU As String
				Dim NSYAKU2 As String
				Dim NSYAKU3 As String


				' From here on Err works as a go-ahead flag. It is set True, and a failed lookup
				' of either node clears it.
				Err = True

				TempNS1 = NS
				NSYAKU = ""
				NSYAKU2 = ""
				NSYAKU3 = ""
				' The three text outputs are reset before each call and are not read afterwards in
				' this method.
				If CalcSub.GetNodeCoordinates(TempNS1, STX, STY, STZ, NSYAKU, NSYAKU2, NSYAKU3) = False Then
					Err = False
				End If

				NSYAKU3 = ""
				NSYAKU2 = ""
				NSYAKU = ""
				' The text arguments are passed in the reverse order from the call above. All
				' three are empty, so the two calls receive the same inputs.
				If CalcSub.GetNodeCoordinates(NE, ENX, ENY, ENZ, NSYAKU3, NSYAKU2, NSYAKU) = False Then
					Err = False
				End If


				If Err = True Then
					TMP_HO = GirderGroupHatch.Correction

					' Example: with STZ = 3 and ENZ = 2, TMP_Z is 2, and that value is written
					' back into the hatch as its Z.
					TMP_Z = System.Math.Min(STZ, ENZ)
					GirderGroupHatch.StartX = STX
					GirderGroupHatch.StartY = STY
					GirderGroupHatch.Z = TMP_Z

					GirderGroupHatch.EndX = ENX
					GirderGroupHatch.EndY = ENY
					YB_STX = STX
					YB_STY = STY

					YB_ENX = ENX
					YB_ENY = ENY


					' NormalizeEndConnections receives the girder, hatch and settings before the
					' covers are chosen. Err is then cleared and recomputed by the end filter
					' below.
					Call NormalizeEndConnections(girder, GirderGroupHatch, GirderGroupSettings)
					Err = False

					' When IsAborted is True, work continues only if ProgressCountA/B/C equal the
					' end point (YB_ENX, YB_ENY, TMP_Z) or the start point. Both TMP_HO branches
					' test the same condition, and any other TMP_HO value leaves Err False. When
					' IsAborted is False, the girder always continues.
					If Detail3D.IsAborted = True Then
						If TMP_HO = 0 Then
							If Detail3D.ProgressCountA = YB_ENX And Detail3D.ProgressCountB = YB_ENY And Detail3D.ProgressCountC = TMP_Z Then Err = True
							If Detail3D.ProgressCountA = YB_STX And Detail3D.ProgressCountB = YB_STY And Detail3D.ProgressCountC = TMP_Z Then Err = True
						ElseIf TMP_HO = 1 Then
							If Detail3D.ProgressCountA = YB_ENX And Detail3D.ProgressCountB = YB_ENY And Detail3D.ProgressCountC = TMP_Z Then Err = True
							If Detail3D.ProgressCountA = YB_STX And Detail3D.ProgressCountB = YB_STY And Detail3D.ProgressCountC = TMP_Z Then Err = True
						End If
					Else
						Err = True
					End If

					If Err = True Then

						' FGGSTA and CFGSTA rows take the Fine covers, and the other tables take
						' the Coarse ones. With TMP_HO = 0 and GirderBeamSideLeftRight False, the
						' left and right covers are taken crosswise.
						If y4 = "FGGSTA" OrElse y4 = "CFGSTA" Then
							If TMP_HO = 0 Then
								If BasicTool.DevelopmentFlag.GirderBeamSideLeftRight = True Then
									CovTop = FineXUpper
									CovBtm = FineXLower
									CovLft = FineXLeft
									CovRgt = FineXRight
								Else
									CovTop = FineXUpper
									CovBtm = FineXLower
									CovLft = FineXRight
									CovRgt = FineXLeft
								End If
							ElseIf TMP_HO = 1 Then
								CovTop = FineYUpper
								CovBtm = FineYLower
								CovLft = FineYLeft
								CovRgt = FineYRight
							End If

						Else
							If TMP_HO = 0 Then
								If BasicTool.DevelopmentFlag.GirderBeamSideLeftRight = True Then
									CovTop = CoarseXUpper
									CovBtm = CoarseXLower
									CovLft = CoarseXLeft
									CovRgt = CoarseXRight
								Else
									CovTop = CoarseXUpper
									CovBtm = CoarseXLower
									CovLft = CoarseXRight
									CovRgt = CoarseXLeft
								End If


							ElseIf TMP_HO = 1 Then
								CovTop = CoarseYUpper
								CovBtm = CoarseYLower
								CovLft = CoarseYLeft
								CovRgt = CoarseYRight
							End If
						End If


						' The covers carried into ComputeSolidLimits and into every corner
						' calculation below are the hatch Kbr values assigned here.
						CovTop = GirderGroupHatch.Kbr.U
						CovBtm = GirderGroupHatch.Kbr.D
						CovLft = GirderGroupHatch.Kbr.L
						CovRgt = GirderGroupHatch.Kbr.R

						STSKLOP = False
						EDSKLOP = False
						STSKSP = False
						EDSKSP = False

						' Fresh empty structures, so that an end without a connected member of a
						' given kind passes blank data to ComputeSolidLimits instead of data left
						' over from the previous girder.
						TempPD1 = New Polygon3DArrayxStructure
						TempPD2 = New Polygon3DArrayxStructure
						TempPD3 = New Polygon3DArrayxStructure
						TempPD4 = New Polygon3DArrayxStructure

						TempCCS1 = New CCCSTAxStructure
						TempCCS2 = New CCCSTAxStructure
						TempCCH1 = New CCCHAIxStructure
						TempCCH2 = New CCCHAIxStructure

						TempFFS1 = New FFFSTAxStructure
						TempFFS2 = New FFFSTAxStructure
						TempFFH1 = New FFFHAIxStructure
						TempFFH2 = New FFFHAIxStructure

						CrsCenterFlg = False
						CrsLeftFlg = False
						CrsRightFlg = False
						CCCFlg = False
						CCLEFTFlg = False
						CCRIGHTFlg = False

						Dim SX As Integer
						Dim EX As Integer

						' SX and EX become 1 when an RhasID member on that end has its upper level
						' equal to TMP_Z. Otherwise they stay 0.
						SX = 0
						EX = 0

						Dim S_KP1_X As Integer
						Dim S_KP1_Y As Integer
						Dim S_KP1_Z As Integer

						' Each Connect entry names a polygon by ConnectHaiRec, and that polygon's
						' LineID selects the branch. Entries with a BUI other than 1 or 2 change
						' nothing, and a later entry on the same end overwrites the clones taken
						' from an earlier one.
						For TSK As Integer = 1 To UBound(girder.Connect)


							Dim CRSHAIREC As Integer

							CRSHAIREC = girder.Connect(TSK).ConnectHaiRec

							Select Case JobData.PolygonArray(CRSHAIREC).LineID


								' An FhasID member loads FCC settings and hatch, and its hatch is
								' converted into ColumnCoreHatch. The member is taken only if its
								' node resolves, and it always sets SX or EX to 0.
								Case CadLineID.FhasID 'FCCSTA,FCCHAI

									ColumnCoreSettings = SetDataClass.SetFCCsta(JobData.FCCSTA(JobData.PolygonArray(CRSHAIREC).StaRec))
									FoundationCoreHatch = SetDataClass.SearchJobDataFCChai(JobData.PolygonArray(CRSHAIREC).HaiRec)

									ColumnCoreHatch = SetDataClass.SetCCChai(FoundationCoreHatch)

									Dim NS3 As KEINODExStructure
									NS3 = CalcSub.GetPolyNode(FoundationCoreHatch.NodeID)

									NSYAKU = ""
									NSYAKU2 = ""
									NSYAKU3 = ""
									' If the node cannot be resolved, the member is skipped. The
									' S_KP1 coordinates themselves are not used afterwards.
									If CalcSub.GetNodeCoordinates(NS3, S_KP1_X, S_KP1_Y, S_KP1_Z, NSYAKU, NSYAKU2, NSYAKU3) = False Then
									Else

										If girder.Connect(TSK).BUI = 1 Then
											SX = 0
											TempPD1 = JobData.PolygonArray(CRSHAIREC).Clone
											TempCCS1 = ColumnCoreSettings.Clone
											TempCCH1 = ColumnCoreHatch.Clone

											CrsCenterFlg = True
											CCCFlg = True


										ElseIf girder.Connect(TSK).BUI = 2 Then
											EX = 0
											TempPD2 = JobData.PolygonArray(CRSHAIREC).Clone
											TempCCS2 = ColumnCoreSettings.Clone
											TempCCH2 = ColumnCoreHatch.Clone

											CrsLeftFlg = True
											CCLEFTFlg = True
										End If
									End If

								' An RhasID member is read from its bottom and top nodes. The
								' member is used only if both nodes resolve, and their levels
								' decide SX or EX.
								Case CadLineID.RhasID

									ColumnCoreSettings = SetDataClass.SetCCCsta(JobData.CCCSTA(JobData.PolygonArray(CRSHAIREC).StaRec))
									ColumnCoreHatch = SetDataClass.SearchJobDataCChai(JobData.PolygonArray(CRSHAIREC).HaiRec)

									Dim NS2 As KEINODExStructure
									Dim NE2 As KEINODExStructure

									NS2 = CalcSub.GetPolyNode(ColumnCoreHatch.BNodeID)
									NE2 = CalcSub.GetPolyNode(ColumnCoreHatch.TNodeID)


									Dim KP1X2 As Integer
									Dim KP1Y2 As Integer
									Dim GUISUU2 As Integer


									NSYAKU3 = ""
									NSYAKU2 = ""
									NSYAKU = ""

									If CalcSub.GetNodeCoordinates(NS2, KP1X2, KP1Y2, GUISUU2, NSYAKU3, NSYAKU2, NSYAKU) = False Then

									Else

										Dim KP2X2 As Integer
										Dim KP2Y2 As Integer
										Dim GUISUU3 As Integer

										Dim TempNS4 As KEINODExStructure

										TempNS4 = NE2

										NSYAKU = ""
										NSYAKU2 = ""
										NSYAKU3 = ""

										If CalcSub.GetNodeCoordinates(TempNS4, KP2X2, KP2Y2, GUISUU3, NSYAKU, NSYAKU2, NSYAKU3) = False Then
										Else

											' The levels are ordered so that GUISUU3 is the higher
											' one. Example: bottom level 5 and top level 3 are
											' swapped, leaving GUISUU2 = 3 and GUISUU3 = 5.
											If GUISUU2 > GUISUU3 Then
												CoordTool.SwapValue(KP1X2, KP2X2)
												CoordTool.SwapValue(KP1Y2, KP2Y2)

												CoordTool.SwapValue(GUISUU2, GUISUU3)
											End If


											' Example: with TMP_Z = 5 and the member's upper level
											' GUISUU3 = 5, SX becomes 1. With GUISUU3 = 6, SX
											' becomes 0.
											If girder.Connect(TSK).BUI = 1 Then
												If TMP_Z = GUISUU3 Then
													SX = 1
												Else
													SX = 0
												End If

												TempPD1 = JobData.PolygonArray(CRSHAIREC).Clone
												TempCCS1 = ColumnCoreSettings.Clone
												TempCCH1 = ColumnCoreHatch.Clone


												CrsCenterFlg = True
												CCCFlg = True


											ElseIf girder.Connect(TSK).BUI = 2 Then
												If TMP_Z = GUISUU3 Then
													EX = 1
												Else
													EX = 0
												End If

												TempPD2 = JobData.PolygonArray(CRSHAIREC).Clone
												TempCCS2 = ColumnCoreSettings.Clone
												TempCCH2 = ColumnCoreHatch.Clone

												CrsLeftFlg = True
												CCLEFTFlg = True

											End If

										End If

									End If

								' A KisoID member needs no node lookup. On BUI 1 it raises
								' CrsCenterFlg and CrsRightFlg, and on BUI 2 it raises CrsLeftFlg
								' and CCRIGHTFlg.
								Case CadLineID.KisoID 'FFFSTA,FFFHAI

									FrameFormSettings = SetDataClass.SetFFFsta(JobData.FFFSTA(JobData.PolygonArray(CRSHAIREC).StaRec))
									FrameFormHatch = SetDataClass.SearchJobDataFFhai(JobData.PolygonArray(CRSHAIREC).HaiRec)

									If girder.Connect(TSK).BUI = 1 Then

										TempPD3 = JobData.PolygonArray(CRSHAIREC).Clone
										TempFFS1 = FrameFormSettings.Clone
										TempFFH1 = FrameFormHatch.Clone

										CrsCenterFlg = True
										CrsRightFlg = True

									ElseIf girder.Connect(TSK).BUI = 2 Then

										TempPD4 = JobData.PolygonArray(CRSHAIREC).Clone
										TempFFS2 = FrameFormSettings.Clone
										TempFFH2 = FrameFormHatch.Clone

										CrsLeftFlg = True
										CCRIGHTFlg = True

									End If
							End Select

						Next

						' The shared settings are overwritten with the BUI 1 clones, which are
						' blank for a kind of member not found on that end, before
						' ComputeSolidLimits reads them together with SX and the two polygon
						' copies.
						If CrsCenterFlg = True AndAlso (CCCFlg = True Or CrsRightFlg = True) Then
							FrameFormSettings = TempFFS1.Clone

							FrameFormHatch = TempFFH1.Clone

							ColumnCoreSettings = TempCCS1.Clone

							ColumnCoreHatch = TempCCH1.Clone

							Call ComputeSolidLimits(girder, SX, CCCFlg, TempPD1, CrsRightFlg, TempPD3, CovLft, CovRgt, CovBtm, CovTop, STSKLOP, EDSKLOP, STSKSP, EDSKSP)
						End If


						' The BUI 2 end is processed second. It receives the covers and end flags
						' exactly as the BUI 1 call left them, so swapping the two blocks would
						' change the result.
						If CrsLeftFlg = True AndAlso (CCLEFTFlg = True Or CCRIGHTFlg = True) Then
							FrameFormSettings = TempFFS2.Clone

							FrameFormHatch = TempFFH2.Clone

							ColumnCoreSettings = TempCCS2.Clone

							ColumnCoreHatch = TempCCH2.Clone

							Call ComputeSolidLimits(girder, EX, CCLEFTFlg, TempPD2, CCRIGHTFlg, TempPD4, CovLft, CovRgt, CovBtm, CovTop, STSKLOP, EDSKLOP, STSKSP, EDSKSP)
						End If
					End If
				End If

			End If
		Else
			' For any LineID other than 2402, loading and node resolution are skipped entirely.
			Err = True
		End If


		' The girder is rejected when the center, left or right row has no FKEI mark, no HKEI mark
		' and zero in all eight u1, u2, d1 and d2 counts. Example: CTEK with both marks empty and
		' every count 0 clears Err. The u3 and d3 counts are not part of this test.
		If Err = True Then
			If (GirderGroupSettings.CTEK.FKEI = "" And GirderGroupSettings.CTEK.u1futo + GirderGroupSettings.CTEK.u2futo + GirderGroupSettings.CTEK.d1futo + GirderGroupSettings.CTEK.d2futo = 0) AndAlso (GirderGroupSettings.CTEK.HKEI = "" And GirderGroupSettings.CTEK.u1hoso + GirderGroupSettings.CTEK.u2hoso + GirderGroupSettings.CTEK.d1hoso + GirderGroupSettings.CTEK.d2hoso = 0) Then
				Err = False
			ElseIf (GirderGroupSettings.LTEK.FKEI = "" And GirderGroupSettings.LTEK.u1futo + GirderGroupSettings.LTEK.u2futo + GirderGroupSettings.LTEK.d1futo + GirderGroupSettings.LTEK.d2futo = 0) AndAlso (GirderGroupSettings.LTEK.HKEI = "" And GirderGroupSettings.LTEK.u1hoso + GirderGroupSettings.LTEK.u2hoso + GirderGroupSettings.LTEK.d1hoso + GirderGroupSettings.LTEK.d2hoso = 0) Then
				Err = False
			ElseIf (GirderGroupSettings.RTEK.FKEI = "" And GirderGroupSettings.RTEK.u1futo + GirderGroupSettings.RTEK.u2futo + GirderGroupSettings.RTEK.d1futo + GirderGroupSettings.RTEK.d2futo = 0) AndAlso (GirderGroupSettings.RTEK.HKEI = "" And GirderGroupSettings.RTEK.u1hoso + GirderGroupSettings.RTEK.u2hoso + GirderGroupSettings.RTEK.d1hoso + GirderGroupSettings.RTEK.d2hoso = 0) Then
				Err = False
			End If
		End If


		If Err = True Then

			' Default bar marks. When a row has any futo or hoso count and the number after the
			' first character of its mark is 0, the mark becomes "D13". Example: "D16" gives
			' Val("16") = 16 and is kept, while "" or "D" gives 0 and is replaced.
			If GirderGroupSettings.LTEK.u1futo + GirderGroupSettings.LTEK.u2futo + GirderGroupSettings.LTEK.d1futo + GirderGroupSettings.LTEK.d2futo + GirderGroupSettings.LTEK.u3futo + GirderGroupSettings.LTEK.d3futo > 0 And Val(Mid(GirderGroupSettings.LTEK.FKEI, 2)) = 0 Then GirderGroupSettings.LTEK.FKEI = "D13"
			If GirderGroupSettings.LTEK.u1hoso + GirderGroupSettings.LTEK.u2hoso + GirderGroupSettings.LTEK.d1hoso + GirderGroupSettings.LTEK.d2hoso + GirderGroupSettings.LTEK.u3hoso + GirderGroupSettings.LTEK.d3hoso > 0 And Val(Mid(GirderGroupSettings.LTEK.HKEI, 2)) = 0 Then GirderGroupSettings.LTEK.HKEI = "D13"
			If GirderGroupSettings.CTEK.u1futo + GirderGroupSettings.CTEK.u2futo + GirderGroupSettings.CTEK.d1futo + GirderGroupSettings.CTEK.d2futo + GirderGroupSettings.CTEK.u3futo + GirderGroupSettings.CTEK.d3futo > 0 And Val(Mid(GirderGroupSettings.CTEK.FKEI, 2)) = 0 Then GirderGroupSettings.CTEK.FKEI = "D13"
			If GirderGroupSettings.CTEK.u1hoso + GirderGroupSettings.CTEK.u2hoso + GirderGroupSettings.CTEK.d1hoso + GirderGroupSettings.CTEK.d2hoso + GirderGroupSettings.CTEK.u3hoso + GirderGroupSettings.CTEK.d3hoso > 0 And Val(Mid(GirderGroupSettings.CTEK.HKEI, 2)) = 0 Then GirderGroupSettings.CTEK.HKEI = "D13"
			If GirderGroupSettings.RTEK.u1futo + GirderGroupSettings.RTEK.u2futo + GirderGroupSettings.RTEK.d1futo + GirderGroupSettings.RTEK.d2futo + GirderGroupSettings.RTEK.u3futo + GirderGroupSettings.RTEK.d3futo > 0 And Val(Mid(GirderGroupSettings.RTEK.FKEI, 2)) = 0 Then GirderGroupSettings.RTEK.FKEI = "D13"
			If GirderGroupSettings.RTEK.u1hoso + GirderGroupSettings.RTEK.u2hoso + GirderGroupSettings.RTEK.d1hoso + GirderGroupSettings.RTEK.d2hoso + GirderGroupSettings.RTEK.u3hoso + GirderGroupSettings.RTEK.d3hoso > 0 And Val(Mid(GirderGroupSettings.RTEK.HKEI, 2)) = 0 Then GirderGroupSettings.RTEK.HKEI = "D13"

			' A stiffener with a positive pitch gets "D13" when the numeric part that
			' SplitNumericSuffix puts into TekMrk is 0, and gets a count of 2 when NUM is 0.
			' Stiffeners with zero pitch are left as they are.
			If GirderGroupSettings.LeftStiffener.PIT > 0 Then
				TekMrk = ""
				SubB = Detail3D.SplitNumericSuffix(RemoveSpaces(GirderGroupSettings.LeftStiffener.KEI), TekMrk)
				If Val(TekMrk) = 0 Then GirderGroupSettings.LeftStiffener.KEI = "D13"
				If GirderGroupSettings.LeftStiffener.NUM = 0 Then GirderGroupSettings.LeftStiffener.NUM = 2
			End If
			If GirderGroupSettings.CSTP.PIT > 0 Then
				TekMrk = ""
				SubB = Detail3D.SplitNumericSuffix(RemoveSpaces(GirderGroupSettings.CSTP.KEI), TekMrk)
				If Val(TekMrk) = 0 Then GirderGroupSettings.CSTP.KEI = "D13"
				If GirderGroupSettings.CSTP.NUM = 0 Then GirderGroupSettings.CSTP.NUM = 2
			End If
			If GirderGroupSettings.RightStiffener.PIT > 0 Then
				TekMrk = ""
				SubB = Detail3D.SplitNumericSuffix(RemoveSpaces(GirderGroupSettings.RightStiffener.KEI), TekMrk)
				If Val(TekMrk) = 0 Then GirderGroupSettings.RightStiffener.KEI = "D13"
				If GirderGroupSettings.RightStiffener.NUM = 0 Then GirderGroupSettings.RightStiffener.NUM = 2
			End If

			' A positive HARD with no usable number after the first character of HARK also falls
			' back to "D13".
			If GirderGroupSettings.HARD > 0 And Val(Mid(GirderGroupSettings.HARK, 2)) = 0 Then GirderGroupSettings.HARK = "D13"

			' Coincident start and end points would give a zero axis. They are spread by 0.02
			' along X when TMP_HO is 0 and along Y when it is 1, so the frame below has a
			' direction to work with.
			If Math.Abs(XEP - XSP) < 0.00001 And Math.Abs(YEP - YSP) < 0.00001 And Math.Abs(ZEP - ZSP) < 0.00001 Then
				Select Case TMP_HO
					Case 0 '  標準方向
						XSP = XSP - 0.01
						XEP = XEP + 0.01
					Case 1 ' 反転
						YSP = YSP - 0.01
						YEP = YEP + 0.01
				End Select
			End If

			' Local frame. Row 3 is the axis vector (start minus end), row 1 is the cross product
			' of (0,0,1000) with row 3, and row 2 is row 3 crossed with row 1. Each row is
			' normalised, and column 4 holds minus the row dotted with the start point, so the
			' start maps to the origin. Example: a start at (0,0,0) and an end at (1000,0,0) give
			' row 3 = (-1,0,0), row 1 = (0,-1,0) and row 2 = (0,0,1).
			Dim X(4, 4) As Double

			X(3, 1) = XSP - XEP
			X(3, 2) = YSP - YEP
			X(3, 3) = ZSP - ZEP

			Dim EX1 As Double
			Dim EY1 As Double
			Dim EZ1 As Double

			EX1 = 0 : EY1 = 0 : EZ1 = 1000
			X(1, 1) = EY1 * X(3, 3) - EZ1 * X(3, 2)
			X(1, 2) = EZ1 * X(3, 1) - EX1 * X(3, 3)
			X(1, 3) = EX1 * X(3, 2) - EY1 * X(3, 1)

			X(2, 1) = X(3, 2) * X(1, 3) - X(3, 3) * X(1, 2)
			X(2, 2) = X(3, 3) * X(1, 1) - X(3, 1) * X(1, 3)
			X(2, 3) = X(3, 1) * X(1, 2) - X(3, 2) * X(1, 1)
			For ii As Integer = 1 To 3
				L1 = Math.Sqrt(X(ii, 1) * X(ii, 1) + X(ii, 2) * X(ii, 2) + X(ii, 3) * X(ii, 3))
				X(ii, 1) = X(ii, 1) / L1
				X(ii, 2) = X(ii, 2) / L1
				X(ii, 3) = X(ii, 3) / L1
			Next
			X(1, 4) = -(XSP * X(1, 1) + YSP * X(1, 2) + ZSP * X(1, 3))
			X(2, 4) = -(XSP * X(2, 1) + YSP * X(2, 2) + ZSP * X(2, 3))
			X(3, 4) = -(XSP * X(3, 1) + YSP * X(3, 2) + ZSP * X(3, 3))


			' REP is filled from X here, and both matrices are handed to BuildRebarLayout for
			' every solid.
			CoordTool.InverseMatrix(X, REP)

			' The template records the grid coordinates of the two nodes, the model axis points
			' and rows 1 and 2 of X as XVec and YVec.
			DetailTemplate = New Detail3DArrayxStructure With {.BzType = 2}
			DetailTemplate.Fugo = Fugo
			DetailTemplate.HaiRec = k
			DetailTemplate.StartX = STX
			DetailTemplate.StartY = STY
			DetailTemplate.STZ = STZ
			DetailTemplate.EndX = ENX
			DetailTemplate.EndY = ENY
			DetailTemplate.EndZ = ENZ

			DetailTemplate.StPos.X = XSP
			DetailTemplate.StPos.Y = YSP
			DetailTemplate.StPos.Z = ZSP

			DetailTemplate.EdPos.X = XEP
			DetailTemplate.EdPos.Y = YEP
			DetailTemplate.EdPos.Z = ZEP


			DetailTemplate.XVec.X = X(1, 1)
			DetailTemplate.XVec.Y = X(1, 2)
			DetailTemplate.XVec.Z = X(1, 3)
			DetailTemplate.YVec.X = X(2, 1)
			DetailTemplate.YVec.Y = X(2, 2)
			DetailTemplate.YVec.Z = X(2, 3)

			DetailTemplate.StationName1 = ""

			' The three station strings are comma-joined, one each for left, center and right.
			' Each holds the fugo, TypeRC, width, depth and length (the center writes a literal 0
			' for length), the two marks, the u1, u2, d1 and d2 pairs, the stiffener mark, NUM and
			' TYPS run together without a comma, the pitch, HARD, HARK and finally the u3 and d3
			' pairs.
			DetailTemplate.StationName1 = RemoveSpaces(GirderGroupSettings.Fugo) & "," & GirderGroupSettings.TypeRC & "," & Format(GirderGroupSettings.LeftBottomWidth, "") & "," & Format(GirderGroupSettings.LeftDeckDepth, "") & "," & Format(GirderGroupSettings.LeftLengthRc, "")

			With DetailTemplate
				.StationName1 = .StationName1 & "," & RemoveSpaces(GirderGroupSettings.LTEK.FKEI) & "," & RemoveSpaces(GirderGroupSettings.LTEK.HKEI)
				.StationName1 = .StationName1 & "," & Format(GirderGroupSettings.LTEK.u1futo, "") & "," & Format(GirderGroupSettings.LTEK.u1hoso, "")
				.StationName1 = .StationName1 & "," & Format(GirderGroupSettings.LTEK.u2futo, "") & "," & Format(GirderGroupSettings.LTEK.u2hoso, "")
				.StationName1 = .StationName1 & "," & Format(GirderGroupSettings.LTEK.d1futo, "") & "," & Format(GirderGroupSettings.LTEK.d1hoso, "")
				.StationName1 = .StationName1 & "," & Format(GirderGroupSettings.LTEK.d2futo, "") & "," & Format(GirderGroupSettings.LTEK.d2hoso, "")
				.StationName1 = .StationName1 & "," & RemoveSpaces(GirderGroupSettings.LeftStiffener.KEI) & "," & Format(GirderGroupSettings.LeftStiffener.NUM, "") & RemoveSpaces(GirderGroupSettings.LeftStiffener.TYPS) & "," & Format(GirderGroupSettings.LeftStiffener.PIT, "")
				.StationName1 = .StationName1 & "," & Format(GirderGroupSettings.HARD, "") & "," & RemoveSpaces(GirderGroupSettings.HARK)
				.StationName1 = .StationName1 & "," & Format(GirderGroupSettings.LTEK.u3futo, "") & "," & Format(GirderGroupSettings.LTEK.u3hoso, "")
				.StationName1 = .StationName1 & "," & Format(GirderGroupSettings.LTEK.d3futo, "") & "," & Format(GirderGroupSettings.LTEK.d3hoso, "")
			End With


			DetailTemplate.StationName2 = ""

			DetailTemplate.StationName2 = RemoveSpaces(GirderGroupSettings.Fugo) & "," & GirderGroupSettings.TypeRC & "," & Format(GirderGroupSettings.CenterBottomWidth, "") & "," & Format(GirderGroupSettings.CenterDeckDepth, "") & ",0"

			With DetailTemplate
				.StationName2 = .StationName2 & "," & RemoveSpaces(GirderGroupSettings.CTEK.FKEI) & "," & RemoveSpaces(GirderGroupSettings.CTEK.HKEI)
				.StationName2 = .StationName2 & "," & Format(GirderGroupSettings.CTEK.u1futo, "") & "," & Format(GirderGroupSettings.CTEK.u1hoso, "")
				.StationName2 = .StationName2 & "," & Format(GirderGroupSettings.CTEK.u2futo, "") & "," & Format(GirderGroupSettings.CTEK.u2hoso, "")
				.StationName2 = .StationName2 & "," & Format(GirderGroupSettings.CTEK.d1futo, "") & "," & Format(GirderGroupSettings.CTEK.d1hoso, "")
				.StationName2 = .StationName2 & "," & Format(GirderGroupSettings.CTEK.d2futo, "") & "," & Format(GirderGroupSettings.CTEK.d2hoso, "")
				.StationName2 = .StationName2 & "," & RemoveSpaces(GirderGroupSettings.CSTP.KEI) & "," & Format(GirderGroupSettings.CSTP.NUM, "") & RemoveSpaces(GirderGroupSettings.CSTP.TYPS) & "," & Format(GirderGroupSettings.CSTP.PIT, "")
				.StationName2 = .StationName2 & "," & Format(GirderGroupSettings.HARD, "") & "," & RemoveSpaces(GirderGroupSettings.HARK)
				.StationName2 = .StationName2 & "," & Format(GirderGroupSettings.CTEK.u3futo, "") & "," & Format(GirderGroupSettings.CTEK.u3hoso, "")
				.StationName2 = .StationName2 & "," & Format(GirderGroupSettings.CTEK.d3futo, "") & "," & Format(GirderGroupSettings.CTEK.d3hoso, "")
			End With

			DetailTemplate.StationName3 = ""

			DetailTemplate.StationName3 = RemoveSpaces(GirderGroupSettings.Fugo) & "," & GirderGroupSettings.TypeRC & "," & Format(GirderGroupSettings.RightBottomWidth, "") & "," & Format(GirderGroupSettings.RightDeckDepth, "") & "," & Format(GirderGroupSettings.RightLengthRc, "")

			With DetailTemplate
				.StationName3 = .StationName3 & "," & RemoveSpaces(GirderGroupSettings.RTEK.FKEI) & "," & RemoveSpaces(GirderGroupSettings.RTEK.HKEI)
				.StationName3 = .StationName3 & "," & Format(GirderGroupSettings.RTEK.u1futo, "") & "," & Format(GirderGroupSettings.RTEK.u1hoso, "")
				.StationName3 = .StationName3 & "," & Format(GirderGroupSettings.RTEK.u2futo, "") & "," & Format(GirderGroupSettings.RTEK.u2hoso, "")
				.StationName3 = .StationName3 & "," & Format(GirderGroupSettings.RTEK.d1futo, "") & "," & Format(GirderGroupSettings.RTEK.d1hoso, "")
				.StationName3 = .StationName3 & "," & Format(GirderGroupSettings.RTEK.d2futo, "") & "," & Format(GirderGroupSettings.RTEK.d2hoso, "")
				.StationName3 = .StationName3 & "," & RemoveSpaces(GirderGroupSettings.RightStiffener.KEI) & "," & Format(GirderGroupSettings.RightStiffener.NUM, "") & RemoveSpaces(GirderGroupSettings.RightStiffener.TYPS) & "," & Format(GirderGroupSettings.RightStiffener.PIT, "")
				.StationName3 = .StationName3 & "," & Format(GirderGroupSettings.HARD, "") & "," & RemoveSpaces(GirderGroupSettings.HARK)
				.StationName3 = .StationName3 & "," & Format(GirderGroupSettings.RTEK.u3futo, "") & "," & Format(GirderGroupSettings.RTEK.u3hoso, "")
				.StationName3 = .StationName3 & "," & Format(GirderGroupSettings.RTEK.d3futo, "") & "," & Format(GirderGroupSettings.RTEK.d3hoso, "")

			End With


			' Danm is filled from index 1, with 1, 2 and 3 holding the left, center and right
			' width and depth. Index 0 is left empty.
			DetailTemplate.SectionShape = 0

			ReDim DetailTemplate.Danm(3)

			DetailTemplate.Danm(1) = New Detail3DArrayxStructure.Detail3DArrayxDanm
			DetailTemplate.Danm(1).Width = GirderGroupSettings.LeftBottomWidth
			DetailTemplate.Danm(1).Depth = GirderGroupSettings.LeftDeckDepth

			DetailTemplate.Danm(2) = New Detail3DArrayxStructure.Detail3DArrayxDanm
			DetailTemplate.Danm(2).Width = GirderGroupSettings.CenterBottomWidth
			DetailTemplate.Danm(2).Depth = GirderGroupSettings.CenterDeckDepth

			DetailTemplate.Danm(3) = New Detail3DArrayxStructure.Detail3DArrayxDanm
			DetailTemplate.Danm(3).Width = GirderGroupSettings.RightBottomWidth
			DetailTemplate.Danm(3).Depth = GirderGroupSettings.RightDeckDepth


			' Margins repeat the hatch Kbr covers, the same values the covers were set from above.
			DetailTemplate.Margin.Top = GirderGroupHatch.Kbr.U
			DetailTemplate.Margin.Btm = GirderGroupHatch.Kbr.D
			DetailTemplate.Margin.Lft = GirderGroupHatch.Kbr.L
			DetailTemplate.Margin.Rgt = GirderGroupHatch.Kbr.R

			Dim BangouFlag As Boolean

			BangouFlag = False
			' BangouFlag is raised when FindPolygonIndex returns a positive index for LineID 3102
			' with this girder's HaiRec. It is passed unchanged to every BuildRebarLayout call.
			If FindPolygonIndex(3102, girder.HaiRec) > 0 Then BangouFlag = True


			' Solids are visited from 1 to SolidNum, and only those with exactly eight points are
			' built. Others are skipped without any record.
			For JCnt As Integer = 1 To girder.SolidNum

				Dim PntNum As Integer

				PntNum = girder.Solids(JCnt).PointNum

				If PntNum = 8 Then

					Dim SBZ As Integer
					Dim SBZTyp As Integer
					Dim SBZNUM As Integer
					Dim SBTK As Integer

					' PointFlag is split into decimal digits. Example: 2130 gives SBZTyp = (2130
					' Mod 100) \ 10 = 3, SBZNUM = (2130 Mod 1000) \ 100 = 1 and SBTK = 2130 \ 1000
					' = 2.
					SBZ = CInt(girder.Solids(JCnt).PointFlag)

					SBZTyp = (SBZ Mod 100) \ 10
					SBZNUM = (SBZ Mod 1000) \ 100
					SBTK = (SBZ \ 1000)

					Dim CurTekMrk As String
					Dim CurHoTekMrk As String
					Dim CurHoshuu As String
					Dim CurHoTypNum As Integer
					Dim CurHoTyp As String
					Dim CurHoCPit As Double

					CurTekMrk = ""
					CurHoTekMrk = ""

					Dim CurTekKou(12) As Integer

					CurHoshuu = ""

					CurHoTypNum = 0
					CurHoTyp = ""
					CurHoCPit = 0

					Err = False

					' The per-solid end filter. With IsAborted set, a match on the end point
					' admits only solid 3 and a match on the start point admits only solid 2,
					' unless the girder has a single solid, which is admitted on either match.
					If Detail3D.IsAborted = True Then
						If TMP_HO = 0 Then
							If Detail3D.ProgressCountA = YB_ENX And Detail3D.ProgressCountB = YB_ENY And Detail3D.ProgressCountC = TMP_Z AndAlso ((j = 1) = False And JCnt = 3 Or (j = 1) = True) Then
								Err = True
							End If
							If Detail3D.ProgressCountA = YB_STX And Detail3D.ProgressCountB = YB_STY And Detail3D.ProgressCountC = TMP_Z AndAlso ((j = 1) = False And JCnt = 2 Or (j = 1) = True) Then
								Err = True
							End If
						ElseIf TMP_HO = 1 Then
							If Detail3D.ProgressCountA = YB_ENX And Detail3D.ProgressCountB = YB_ENY And Detail3D.ProgressCountC = TMP_Z AndAlso ((j = 1) = False And JCnt = 3 Or (j = 1) = True) Then
								Err = True
							End If
							If Detail3D.ProgressCountA = YB_STX And Detail3D.ProgressCountB = YB_STY And Detail3D.ProgressCountC = TMP_Z AndAlso ((j = 1) = False And JCnt = 2 Or (j = 1) = True) Then
								Err = True
							End If
						End If
					Else
						Err = True
					End If

					If Err = True Then

						' Solid 1 takes the center row and CSTP, and solid 3 takes the right row
						' and RightStiffener. Every other solid number, solid 2 included, takes
						' the left row and LeftStiffener.
						If JCnt = 1 Then

							CurTekMrk = RemoveSpaces(GirderGroupSettings.CTEK.FKEI)
							CurHoTekMrk = RemoveSpaces(GirderGroupSettings.CTEK.HKEI)

							CurTekKou(1) = GirderGroupSettings.CTEK.u1futo
							CurTekKou(2) = GirderGroupSettings.CTEK.u1hoso
							CurTekKou(3) = GirderGroupSettings.CTEK.u2futo
							CurTekKou(4) = GirderGroupSettings.CTEK.u2hoso
							CurTekKou(5) = GirderGroupSettings.CTEK.d1futo
							CurTekKou(6) = GirderGroupSettings.CTEK.d1hoso
							CurTekKou(7) = GirderGroupSettings.CTEK.d2futo
							CurTekKou(8) = GirderGroupSettings.CTEK.d2hoso
							CurTekKou(9) = GirderGroupSettings.CTEK.u3futo
							CurTekKou(10) = GirderGroupSettings.CTEK.u3hoso
							CurTekKou(11) = GirderGroupSettings.CTEK.d3futo
							CurTekKou(12) = GirderGroupSettings.CTEK.d3hoso

							CurHoshuu = GirderGroupSettings.CSTP.KEI
							CurHoTypNum = GirderGroupSettings.CSTP.NUM
							CurHoTyp = RemoveSpaces(GirderGroupSettings.CSTP.TYPS)
							CurHoCPit = GirderGroupSettings.CSTP.PIT

						ElseIf JCnt = 3 Then

							CurTekMrk = RemoveSpaces(GirderGroupSettings.RTEK.FKEI)
							CurHoTekMrk = RemoveSpaces(GirderGroupSettings.RTEK.HKEI)

							CurTekKou(1) = GirderGroupSettings.RTEK.u1futo
							CurTekKou(2) = GirderGroupSettings.RTEK.u1hoso
							CurTekKou(3) = GirderGroupSettings.RTEK.u2futo
							CurTekKou(4) = GirderGroupSettings.RTEK.u2hoso
							CurTekKou(5) = GirderGroupSettings.RTEK.d1futo
							CurTekKou(6) = GirderGroupSettings.RTEK.d1hoso
							CurTekKou(7) = GirderGroupSettings.RTEK.d2futo
							CurTekKou(8) = GirderGroupSettings.RTEK.d2hoso
							CurTekKou(9) = GirderGroupSettings.RTEK.u3futo
							CurTekKou(10) = GirderGroupSettings.RTEK.u3hoso
							CurTekKou(11) = GirderGroupSettings.RTEK.d3futo
							CurTekKou(12) = GirderGroupSettings.RTEK.d3hoso

							CurHoshuu = GirderGroupSettings.RightStiffener.KEI
							CurHoTypNum = GirderGroupSettings.RightStiffener.NUM
							CurHoTyp = RemoveSpaces(GirderGroupSettings.RightStiffener.TYPS)
							CurHoCPit = GirderGroupSettings.RightStiffener.PIT

						Else

							CurTekMrk = RemoveSpaces(GirderGroupSettings.LTEK.FKEI)
							CurHoTekMrk = RemoveSpaces(GirderGroupSettings.LTEK.HKEI)

							CurTekKou(1) = GirderGroupSettings.LTEK.u1futo
							CurTekKou(2) = GirderGroupSettings.LTEK.u1hoso
							CurTekKou(3) = GirderGroupSettings.LTEK.u2futo
							CurTekKou(4) = GirderGroupSettings.LTEK.u2hoso
							CurTekKou(5) = GirderGroupSettings.LTEK.d1futo
							CurTekKou(6) = GirderGroupSettings.LTEK.d1hoso
							CurTekKou(7) = GirderGroupSettings.LTEK.d2futo
							CurTekKou(8) = GirderGroupSettings.LTEK.d2hoso
							CurTekKou(9) = GirderGroupSettings.LTEK.u3futo
							CurTekKou(10) = GirderGroupSettings.LTEK.u3hoso
							CurTekKou(11) = GirderGroupSettings.LTEK.d3futo
							CurTekKou(12) = GirderGroupSettings.LTEK.d3hoso

							CurHoshuu = GirderGroupSettings.LeftStiffener.KEI
							CurHoTypNum = GirderGroupSettings.LeftStiffener.NUM
							CurHoTyp = RemoveSpaces(GirderGroupSettings.LeftStiffener.TYPS)
							CurHoCPit = GirderGroupSettings.LeftStiffener.PIT
						End If

						' Each slot holds the largest of the right, center and left values for the
						' same count. The result is passed alongside the current row's counts.
						Dim MaxTekKou(12) As Integer

						MaxTekKou(1) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.u1futo, GirderGroupSettings.CTEK.u1futo), GirderGroupSettings.LTEK.u1futo)
						MaxTekKou(2) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.u1hoso, GirderGroupSettings.CTEK.u1hoso), GirderGroupSettings.LTEK.u1hoso)
						MaxTekKou(3) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.u2futo, GirderGroupSettings.CTEK.u2futo), GirderGroupSettings.LTEK.u2futo)
						MaxTekKou(4) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.u2hoso, GirderGroupSettings.CTEK.u2hoso), GirderGroupSettings.LTEK.u2hoso)
						MaxTekKou(5) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.d1futo, GirderGroupSettings.CTEK.d1futo), GirderGroupSettings.LTEK.d1futo)
						MaxTekKou(6) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.d1hoso, GirderGroupSettings.CTEK.d1hoso), GirderGroupSettings.LTEK.d1hoso)
						MaxTekKou(7) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.d2futo, GirderGroupSettings.CTEK.d2futo), GirderGroupSettings.LTEK.d2futo)
						MaxTekKou(8) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.d2hoso, GirderGroupSettings.CTEK.d2hoso), GirderGroupSettings.LTEK.d2hoso)
						MaxTekKou(9) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.u3futo, GirderGroupSettings.CTEK.u3futo), GirderGroupSettings.LTEK.u3futo)
						MaxTekKou(10) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.u3hoso, GirderGroupSettings.CTEK.u3hoso), GirderGroupSettings.LTEK.u3hoso)
						MaxTekKou(11) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.d3futo, GirderGroupSettings.CTEK.d3futo), GirderGroupSettings.LTEK.d3futo)
						MaxTekKou(12) = System.Math.Max(System.Math.Max(GirderGroupSettings.RTEK.d3hoso, GirderGroupSettings.CTEK.d3hoso), GirderGroupSettings.LTEK.d3hoso)

						Dim HoopHaichi As Integer
						Dim HoopKa As Double

						' HoopHaichi is the HARD count, and HoopKa is the number that follows the
						' first character of HARK.
						HoopHaichi = GirderGroupSettings.HARD
						HoopKa = Val(Mid(GirderGroupSettings.HARK, 2))

						Dim FutoKou1 As Integer
						Dim FutoKou2 As Integer
						Dim FutoKou3 As Integer
						Dim HosoKou1 As Integer
						Dim HosoKou2 As Integer
						Dim HosoKou3 As Integer

						' FutoKou1..3 add the futo and hoso counts of the u1, u2 and u3 layers,
						' and HosoKou1..3 do the same for d1, d2 and d3. Together they decide
						' below whether the stirrup gets hooks.
						FutoKou1 = CurTekKou(1) + CurTekKou(2)
						FutoKou2 = CurTekKou(3) + CurTekKou(4)
						FutoKou3 = CurTekKou(9) + CurTekKou(10)
						HosoKou1 = CurTekKou(5) + CurTekKou(6)
						HosoKou2 = CurTekKou(7) + CurTekKou(8)
						HosoKou3 = CurTekKou(11) + CurTekKou(12)


						' SAN holds point numbers 1 to 8, and SAB holds the same points observed
						' in frame X. Slot 8 of both arrays serves only as swap space.
						Dim SAN(9 - 1) As Integer
						Dim SAB(9 - 1) As Detail3D.Polygon3DStructure_Dbl

						For CCnt As Integer = 0 To 7
							SAN(CCnt) = CCnt + 1
							CoordTool.Observation(girder.Solids(JCnt).Points(SAN(CCnt)).x, girder.Solids(JCnt).Points(SAN(CCnt)).y, girder.Solids(JCnt).Points(SAN(CCnt)).z, X, SAB(CCnt).X, SAB(CCnt).Y, SAB(CCnt).Z)
						Next

						Dim CCnt4 As Integer

						' The first and last four entries are swapped, so SAN becomes
						' 5,6,7,8,1,2,3,4 and SAB follows the same order.
						For CCnt As Integer = 0 To 3
							CCnt4 = CCnt + 4
							SAB(8).X = SAB(CCnt).X
							SAB(CCnt).X = SAB(CCnt4).X
							SAB(CCnt4).X = SAB(8).X

							SAB(8).Y = SAB(CCnt).Y
							SAB(CCnt).Y = SAB(CCnt4).Y
							SAB(CCnt4).Y = SAB(8).Y

							SAB(8).Z = SAB(CCnt).Z
							SAB(CCnt).Z = SAB(CCnt4).Z
							SAB(CCnt4).Z = SAB(8).Z

							SAN(8) = SAN(CCnt)
							SAN(CCnt) = SAN(CCnt4)
							SAN(CCnt4) = SAN(8)
						Next

						Dim AVEZ8 As Double

						AVEZ8 = 0
						For CCnt As Integer = 0 To 7
							AVEZ8 = AVEZ8 + SAB(CCnt).Z
						Next
						AVEZ8 = AVEZ8 / 8

						' AVEZ8 is the mean local Z of the eight points. After it is taken, the
						' swap slot is dropped from SAB.
						ReDim Preserve SAB(8 - 1)

						Dim P1 As Integer

						Dim AVEX As Double
						Dim AVEY As Double
						Dim AVEZ As Double

						Dim CCNT2 As Integer

						Dim S_AVEX As Double
						Dim S_AVEY As Double
						Dim S_AVEZ As Double

						P1 = 0
						AVEX = 0
						AVEY = 0
						AVEZ = 0

						CCNT2 = 0
						S_AVEX = 0
						S_AVEY = 0
						S_AVEZ = 0
						' S_AVE becomes the centroid of original points 5 to 8 and AVE the
						' centroid of points 1 to 4. CCNT2 and P1 both end at 4.
						For CCnt As Integer = 0 To 3
							CCNT2 = CCNT2 + 1

							S_AVEX = S_AVEX + girder.Solids(JCnt).Points(SAN(CCnt)).x
							S_AVEY = S_AVEY + girder.Solids(JCnt).Points(SAN(CCnt)).y
							S_AVEZ = S_AVEZ + girder.Solids(JCnt).Points(SAN(CCnt)).z
						Next
						For CCnt As Integer = 4 To 7
							P1 = P1 + 1
							AVEX = AVEX + girder.Solids(JCnt).Points(SAN(CCnt)).x
							AVEY = AVEY + girder.Solids(JCnt).Points(SAN(CCnt)).y
							AVEZ = AVEZ + girder.Solids(JCnt).Points(SAN(CCnt)).z
						Next
						AVEX = AVEX / P1
						AVEY = AVEY / P1
						AVEZ = AVEZ / P1

						S_AVEX = S_AVEX / CCNT2
						S_AVEY = S_AVEY / CCNT2
						S_AVEZ = S_AVEZ / CCNT2


						' AVESY holds original points 5 to 8 and AVESX holds points 1 to 4, both
						' in model coordinates, so that either face can be recomputed without
						' touching girder.Solids.
						Dim AVESX(4 - 1) As Detail3D.Polygon3DStructure_Dbl
						Dim AVESY(4 - 1) As Detail3D.Polygon3DStructure_Dbl

						For CCnt As Integer = 0 To 3
							AVESY(CCnt).X = girder.Solids(JCnt).Points(SAN(CCnt)).x
							AVESY(CCnt).Y = girder.Solids(JCnt).Points(SAN(CCnt)).y
							AVESY(CCnt).Z = girder.Solids(JCnt).Points(SAN(CCnt)).z
						Next
						For CCnt As Integer = 4 To 7
							AVESX(CCnt - 4).X = girder.Solids(JCnt).Points(SAN(CCnt)).x
							AVESX(CCnt - 4).Y = girder.Solids(JCnt).Points(SAN(CCnt)).y
							AVESX(CCnt - 4).Z = girder.Solids(JCnt).Points(SAN(CCnt)).z
						Next


						Dim SAV As Double

						' SAV is a quarter of the distance between the two face centroids. It is
						' used only by the single-solid trimming below.
						SAV = Math.Sqrt((S_AVEX - AVEX) ^ 2 + (S_AVEY - AVEY) ^ 2 + (S_AVEZ - AVEZ) ^ 2) / 4

						' For a single-solid girder admitted by the end filter, CalcMove3D
						' recomputes one face from the opposite face with distance SAV. A match on
						' the end point recomputes the 1..4 face (AVE and AVESX) from the 5..8
						' face, and a match on the start point recomputes the 5..8 face from the
						' 1..4 face.
						If j = 1 Then
							If Detail3D.IsAborted = True Then
								If TMP_HO = 0 Then
									If Detail3D.ProgressCountA = YB_ENX And Detail3D.ProgressCountB = YB_ENY And Detail3D.ProgressCountC = TMP_Z Then
										Call CoordTool.CalcMove3D(S_AVEX, S_AVEY, S_AVEZ, S_AVEX, S_AVEY, S_AVEZ, AVEX, AVEY, AVEZ, SAV, SPX, SPY, SPZ)
										AVEX = SPX
										AVEY = SPY
										AVEZ = SPZ
										For CCnt As Integer = 0 To 4 - 1
											Call CoordTool.CalcMove3D(AVESY(CCnt).X, AVESY(CCnt).Y, AVESY(CCnt).Z, AVESY(CCnt).X, AVESY(CCnt).Y, AVESY(CCnt).Z, AVESX(CCnt).X, AVESX(CCnt).Y, AVESX(CCnt).Z, SAV, SPX, SPY, SPZ)
											AVESX(CCnt).X = SPX
											AVESX(CCnt).Y = SPY
											AVESX(CCnt).Z = SPZ
										Next
									End If
									If Detail3D.ProgressCountA = YB_STX And Detail3D.ProgressCountB = YB_STY And Detail3D.ProgressCountC = TMP_Z Then

										Call CoordTool.CalcMove3D(AVEX, AVEY, AVEZ, AVEX, AVEY, AVEZ, S_AVEX, S_AVEY, S_AVEZ, SAV, SPX, SPY, SPZ)
										S_AVEX = SPX
										S_AVEY = SPY
										S_AVEZ = SPZ
										For CCnt As Integer = 0 To 4 - 1
											Call CoordTool.CalcMove3D(AVESX(CCnt).X, AVESX(CCnt).Y, AVESX(CCnt).Z, AVESX(CCnt).X, AVESX(CCnt).Y, AVESX(CCnt).Z, AVESY(CCnt).X, AVESY(CCnt).Y, AVESY(CCnt).Z, SAV, SPX, SPY, SPZ)
											AVESY(CCnt).X = SPX
											AVESY(CCnt).Y = SPY
											AVESY(CCnt).Z = SPZ
										Next
									End If
								ElseIf TMP_HO = 1 Then
									If Detail3D.ProgressCountA = YB_ENX And Detail3D.ProgressCountB = YB_ENY And Detail3D.ProgressCountC = TMP_Z Then
										Call CoordTool.CalcMove3D(S_AVEX, S_AVEY, S_AVEZ, S_AVEX, S_AVEY, S_AVEZ, AVEX, AVEY, AVEZ, SAV, SPX, SPY, SPZ)
										AVEX = SPX
										AVEY = SPY
										AVEZ = SPZ
										For CCnt As Integer = 0 To 4 - 1
											Call CoordTool.CalcMove3D(AVESY(CCnt).X, AVESY(CCnt).Y, AVESY(CCnt).Z, AVESY(CCnt).X, AVESY(CCnt).Y, AVESY(CCnt).Z, AVESX(CCnt).X, AVESX(CCnt).Y, AVESX(CCnt).Z, SAV, SPX, SPY, SPZ)
											AVESX(CCnt).X = SPX
											AVESX(CCnt).Y = SPY
											AVESX(CCnt).Z = SPZ
										Next
									End If
									If Detail3D.ProgressCountA = YB_STX And Detail3D.ProgressCountB = YB_STY And Detail3D.ProgressCountC = TMP_Z Then
										Call CoordTool.CalcMove3D(AVEX, AVEY, AVEZ, AVEX, AVEY, AVEZ, S_AVEX, S_AVEY, S_AVEZ, SAV, SPX, SPY, SPZ)
										S_AVEX = SPX
										S_AVEY = SPY
										S_AVEZ = SPZ

										For CCnt As Integer = 0 To 4 - 1
											Call CoordTool.CalcMove3D(AVESX(CCnt).X, AVESX(CCnt).Y, AVESX(CCnt).Z, AVESX(CCnt).X, AVESX(CCnt).Y, AVESX(CCnt).Z, AVESY(CCnt).X, AVESY(CCnt).Y, AVESY(CCnt).Z, SAV, SPX, SPY, SPZ)
											AVESY(CCnt).X = SPX
											AVESY(CCnt).Y = SPY
											AVESY(CCnt).Z = SPZ
										Next
									End If
								End If
							End If
						End If


						' SAB2 is indexed by original point number, with slot 0 unused, and holds
						' the corners after any trimming.
						Dim SAB2(9 - 1) As Detail3D.Polygon3DStructure_Dbl
						For CCnt As Integer = 0 To 3
							SAB2(SAN(CCnt)).X = AVESY(CCnt).X
							SAB2(SAN(CCnt)).Y = AVESY(CCnt).Y
							SAB2(SAN(CCnt)).Z = AVESY(CCnt).Z
						Next
						For CCnt As Integer = 4 To 7
							SAB2(SAN(CCnt)).X = AVESX(CCnt - 4).X
							SAB2(SAN(CCnt)).Y = AVESX(CCnt - 4).Y
							SAB2(SAN(CCnt)).Z = AVESX(CCnt - 4).Z
						Next

						' x2 is built the same way as X, but from this solid's own centroid axis
						' (AVE minus S_AVE) and with AVE as its origin. It serves only to sort the
						' corners.
						Dim x2(4, 4) As Double

						x2(3, 1) = AVEX - S_AVEX
						x2(3, 2) = AVEY - S_AVEY
						x2(3, 3) = AVEZ - S_AVEZ

						EX1 = 0 : EY1 = 0 : EZ1 = 1000
						x2(1, 1) = EY1 * x2(3, 3) - EZ1 * x2(3, 2)
						x2(1, 2) = EZ1 * x2(3, 1) - EX1 * x2(3, 3)
						x2(1, 3) = EX1 * x2(3, 2) - EY1 * x2(3, 1)

						x2(2, 1) = x2(3, 2) * x2(1, 3) - x2(3, 3) * x2(1, 2)
						x2(2, 2) = x2(3, 3) * x2(1, 1) - x2(3, 1) * x2(1, 3)
						x2(2, 3) = x2(3, 1) * x2(1, 2) - x2(3, 2) * x2(1, 1)

						For ii As Integer = 1 To 3
							L0 = Math.Sqrt(x2(ii, 1) * x2(ii, 1) + x2(ii, 2) * x2(ii, 2) + x2(ii, 3) * x2(ii, 3))
							x2(ii, 1) = x2(ii, 1) / L0
							x2(ii, 2) = x2(ii, 2) / L0
							x2(ii, 3) = x2(ii, 3) / L0
						Next
						x2(1, 4) = -(AVEX * x2(1, 1) + AVEY * x2(1, 2) + AVEZ * x2(1, 3))
						x2(2, 4) = -(AVEX * x2(2, 1) + AVEY * x2(2, 2) + AVEZ * x2(2, 3))
						x2(3, 4) = -(AVEX * x2(3, 1) + AVEY * x2(3, 2) + AVEZ * x2(3, 3))

						Dim TemdRank(8 - 1) As Integer
						Dim TemNum As Integer

						Dim DX1 As Double
						Dim DY1 As Double
						Dim DZ1 As Double
						Dim DZ2 As Double
						Dim DZ3 As Double

						For CCnt As Integer = 0 To 8 - 1

							If Math.Abs(AVEZ8 - SAB(CCnt).Z) < 0.008 Then
								TemNum = 0
							ElseIf AVEZ8 < SAB(CCnt).Z Then
								TemNum = 0
							Else
								TemNum = 4
							End If
							' Points 5 to 8 (the first four entries of SAN) take base slot 4, and
							' points 1 to 4 take base slot 0.
							If CCnt < 4 Then
								TemNum = 4
							Else
								TemNum = 0
							End If

							' The quadrant in x2 is added to the base: (+,+) adds 1, (+,-) adds 2,
							' (-,+) adds 0 and (-,-) adds 3. Slots ii and ii + 4 therefore hold
							' the same corner on the two faces. Example: point 2 at local (3,-5)
							' lands in slot 2.
							CoordTool.Observation(SAB2(SAN(CCnt)).X, SAB2(SAN(CCnt)).Y, SAB2(SAN(CCnt)).Z, x2, DX1, DY1, DZ1)
							Select Case Math.Sign(DX1)
								Case 1
									Select Case Math.Sign(DY1)
										Case 1
											TemNum = TemNum + 1
										Case -1
											TemNum = TemNum + 2
									End Select
								Case -1
									Select Case Math.Sign(DY1)
										Case 1
											TemNum = TemNum + 0
										Case -1
											TemNum = TemNum + 3
									End Select
							End Select
							TemdRank(TemNum) = SAN(CCnt)
						Next


						' H1 picks the corner in slots 0 to 3 that lies nearest the girder start.
						' A later corner within 0.1 of the best distance so far is passed over.
						' Example: distances 500, 500.05 and 300 give H1 = 2.
						SAV = System.Double.MaxValue
						Dim H0 As Integer
						Dim H1 As Integer
						H1 = -1
						For ii As Integer = 0 To 3

							DZ2 = Math.Sqrt((XSP - SAB2(TemdRank(ii)).X) ^ 2 + (YSP - SAB2(TemdRank(ii)).Y) ^ 2 + (ZSP - SAB2(TemdRank(ii)).Z) ^ 2)

							If Math.Abs(SAV - DZ2) < 0.1 Then

							ElseIf SAV > DZ2 Then
								H1 = ii
								SAV = DZ2

							End If
						Next

						' A plane through that corner, with the girder axis as its normal, is
						' intersected with the axis line, so AVE is replaced by a point on the
						' girder axis level with that corner.
						Detail3D.ComputePlaneFromNormal(XEP - XSP, YEP - YSP, ZEP - ZSP, SAB2(TemdRank(H1)).X, SAB2(TemdRank(H1)).Y, SAB2(TemdRank(H1)).Z, PlnA, PlnB, PlnC, PlnD)
						Call CoordTool.CalcCrossLinePlane(XSP, YSP, ZSP, XEP, YEP, ZEP, PlnA, PlnB, PlnC, PlnD, AVEX, AVEY, AVEZ)

						' The same selection over slots 4 to 7, measured from the girder end,
						' places S_AVE on the axis at the nearest corner of the other face.
						SAV = System.Double.MaxValue
						H0 = -1
						For ii As Integer = 4 To 7

							DZ3 = Math.Sqrt((XEP - SAB2(TemdRank(ii)).X) ^ 2 + (YEP - SAB2(TemdRank(ii)).Y) ^ 2 + (ZEP - SAB2(TemdRank(ii)).Z) ^ 2)

							If Math.Abs(SAV - DZ3) < 0.1 Then

							ElseIf SAV > DZ3 Then
								H0 = ii
								SAV = DZ3

							End If
						Next

						Detail3D.ComputePlaneFromNormal(XEP - XSP, YEP - YSP, ZEP - ZSP, SAB2(TemdRank(H0)).X, SAB2(TemdRank(H0)).Y, SAB2(TemdRank(H0)).Z, PlnA, PlnB, PlnC, PlnD)
						Call CoordTool.CalcCrossLinePlane(XSP, YSP, ZSP, XEP, YEP, ZEP, PlnA, PlnB, PlnC, PlnD, S_AVEX, S_AVEY, S_AVEZ)


						' SBTK 1 moves S_AVE by 50 towards AVE when SBZNUM equals SBZTyp or the
						' girder is a single solid. SBTK 2 moves AVE by 50 towards S_AVE when
						' SBZNUM is 1 or the girder is a single solid. Other SBTK values leave
						' both points where they are.
						Select Case SBTK
							Case 1
								If SBZNUM = SBZTyp Or j = 1 Then
									Call CoordTool.CalcMove3D(S_AVEX, S_AVEY, S_AVEZ, S_AVEX, S_AVEY, S_AVEZ, AVEX, AVEY, AVEZ, 50, MvX, MvY, MvZ)
									S_AVEX = MvX
									S_AVEY = MvY
									S_AVEZ = MvZ

								End If
							Case 2
								If SBZNUM = 1 Or j = 1 Then
									Call CoordTool.CalcMove3D(AVEX, AVEY, AVEZ, AVEX, AVEY, AVEZ, S_AVEX, S_AVEY, S_AVEZ, 50, MvX, MvY, MvZ)
									AVEX = MvX
									AVEY = MvY
									AVEZ = MvZ
								End If
						End Select

						Dim EE() As Detail3D.Polygon3DStructure_Dbl
						Dim MXP As Double

						' A stirrup record is written only when the two axis points differ in plan
						' by at least 0.00001 and CurHoshuu has a positive numeric part. The rebar
						' envelope below is built in either case.
						If Not (CoordTool.PointPointDist(AVEX, AVEY, S_AVEX, S_AVEY) < 0.00001) Then

							TekMrk = ""

							SubB = Detail3D.SplitNumericSuffix(RemoveSpaces(CurHoshuu), TekMrk)

							If Val(TekMrk) > 0 Then

								Dim WPit As Double
								Dim WPit2 As Double

								' Both end offsets start at the shared Shift. For TypeRC "D" with
								' more than one segment, the first segment gets 20 on the WPit2
								' side and the last gets 20 on the WPit side. SBTK then replaces
								' WPit2 (last segment) or WPit (first segment) with the stirrup
								' pitch.
								WPit = Shift
								WPit2 = Shift

								If SBZNUM = 1 And SBZTyp > 1 And GirderGroupSettings.TypeRC = "D" Then WPit2 = 20
								If SBZNUM = SBZTyp And SBZTyp > 1 And GirderGroupSettings.TypeRC = "D" Then WPit = 20

								Select Case SBTK
									Case 1
										If SBZNUM = SBZTyp Then WPit2 = CurHoCPit
									Case 2
										If SBZNUM = 1 Then WPit = CurHoCPit
								End Select

								Dim NoOfHoopStp As Integer

								' The counter is increased first, and the array is then grown to
								' that count, so records occupy indices 1 to HoopStpN and earlier
								' records are kept.
								With DetailTemplate
									.HoopStpN = .HoopStpN + 1
									NoOfHoopStp = .HoopStpN
								End With
								ReDim Preserve DetailTemplate.HoopStps(0 To (NoOfHoopStp))

								DetailTemplate.HoopStps(NoOfHoopStp) = New Detail3DHoopStpxStructure
								DetailTemplate.HoopStps(NoOfHoopStp).BzType = 2
								DetailTemplate.HoopStps(NoOfHoopStp).HoopStpKind = 0
								DetailTemplate.HoopStps(NoOfHoopStp).TekMark = SubB
								DetailTemplate.HoopStps(NoOfHoopStp).Kei = TekMrk

								DetailTemplate.HoopStps(NoOfHoopStp).Type = CurHoTypNum

								' SpFlag is 1 only for TYPS "S". BzType ends up as the raw
								' PointFlag value SBZ, and Num as the segment number SBZNUM.
								DetailTemplate.HoopStps(NoOfHoopStp).SpFlag = IIf(CurHoTyp = "S", 1, 0)
								DetailTemplate.HoopStps(NoOfHoopStp).Pitch = CurHoCPit
								DetailTemplate.HoopStps(NoOfHoopStp).BzType = SBZ
								DetailTemplate.HoopStps(NoOfHoopStp).Num = SBZNUM

								Dim BSPX As Double
								Dim BSPY As Double
								Dim BSPZ As Double
								Dim ESPX As Double
								Dim ESPY As Double
								Dim ESPZ As Double

								' BSP is taken from AVE towards S_AVE by WPit, and ESP from S_AVE
								' towards AVE by WPit2. These are the two planes between which the
								' stirrup corners are placed.
								Call CoordTool.CalcMove3D(AVEX, AVEY, AVEZ, AVEX, AVEY, AVEZ, S_AVEX, S_AVEY, S_AVEZ, WPit, SPX, SPY, SPZ)
								BSPX = SPX
								BSPY = SPY
								BSPZ = SPZ

								Call CoordTool.CalcMove3D(S_AVEX, S_AVEY, S_AVEZ, S_AVEX, S_AVEY, S_AVEZ, AVEX, AVEY, AVEZ, WPit2, SPX, SPY, SPZ)
								ESPX = SPX
								ESPY = SPY
								ESPZ = SPZ

								Dim KOMW As Double

								KOMW = Detail3D.ToLargerBarSize(Val(TekMrk))

								' Minus the axis row of X dotted with a point gives the constant D
								' of the plane row3·p + D = 0 that passes through that point. The
								' first segment pulls its start plane in by half a bar width, and
								' the last segment does the same at the end.
								EVX = -(X(3, 1) * BSPX + X(3, 2) * BSPY + X(3, 3) * BSPZ)
								EVY = -(X(3, 1) * ESPX + X(3, 2) * ESPY + X(3, 3) * ESPZ)

								If SBZNUM = 1 Then
									EVX = EVX + KOMW / 2
								End If
								If SBZNUM = SBZTyp Then
									EVY = EVY - KOMW / 2
								End If

								ReDim EE(8 - 1)

								Dim VXP As Double
								Dim VYP As Double
								Dim DXP As Double
								Dim DYP As Double
								Dim DZP As Double
								Dim DirX As Double
								Dim DirY As Double
								Dim DirL As Double

								' For each corner pair, the solid's edge from slot ii to slot ii +
								' 4 is cut by the start plane, then shifted along row 1 by the
								' left or right cover and along row 2 by the top or bottom cover,
								' each increased by half a bar width. The signs turn inward: slot
								' 0 is top-left, 1 top-right, 2 bottom-right and 3 bottom-left.
								For ii As Integer = 0 To 3
									Select Case ii
										Case 0
											VXP = 1
											VYP = -1
											XX = CovTop + KOMW / 2
											YY = CovLft + KOMW / 2
										Case 1
											VXP = -1
											VYP = -1
											XX = CovTop + KOMW / 2
											YY = CovRgt + KOMW / 2
										Case 2
											VXP = -1
											VYP = 1
											XX = CovBtm + KOMW / 2
											YY = CovRgt + KOMW / 2
										Case 3
											VXP = 1
											VYP = 1
											XX = CovBtm + KOMW / 2
											YY = CovLft + KOMW / 2
									End Select

									Call CoordTool.CalcCrossLinePlane(SAB2(TemdRank(ii)).X, SAB2(TemdRank(ii)).Y, SAB2(TemdRank(ii)).Z, SAB2(TemdRank(ii + 4)).X, SAB2(TemdRank(ii + 4)).Y, SAB2(TemdRank(ii + 4)).Z, X(3, 1), X(3, 2), X(3, 3), EVX, SPX, SPY, SPZ)
									Call CoordTool.CalcMove3D(SPX, SPY, SPZ, 0, 0, 0, X(1, 1), X(1, 2), X(1, 3), YY * VXP, DXP, DYP, DZP)

									If ii = 0 Or ii = 1 Then

										DirX = S_AVEX - AVEX
										DirY = S_AVEY - AVEY
										DirL = Math.Sqrt(DirX ^ 2 + DirY ^ 2)

										DirX = DirX / DirL
										DirY = DirY / DirL

										If TMP_HO = 0 Then ' デフォルトが標準方向のとき
											MXP = DirX * 1 + DirY * 0
										Else
											MXP = DirX * 0 + DirY * 1
										End If
									Else

										Dim MA1 As Double = girder.Solids(JCnt).Points(1).x
										Dim MA2 As Double = girder.Solids(JCnt).Points(1).y
										Dim MA3 As Double = girder.Solids(JCnt).Points(1).z
										Dim MB1 As Double = girder.Solids(JCnt).Points(2).x
										Dim MB2 As Double = girder.Solids(JCnt).Points(2).y
										Dim MB3 As Double = girder.Solids(JCnt).Points(2).z
										Dim MC1 As Double = girder.Solids(JCnt).Points(5).x
										Dim MC2 As Double = girder.Solids(JCnt).Points(5).y
										Dim MC3 As Double = girder.Solids(JCnt).Points(5).z

										Call Detail3D.ComputePlaneCoefficients(MA1, MA2, MA3, MB1, MB2, MB3, MC1, MC2, MC3, PlnA, PlnB, PlnC, PlnD)

										If Not (Math.Sqrt(PlnA ^ 2 + PlnB ^ 2 + PlnC ^ 2) * 1 < 0.00001) Then
											MXP = (PlnA * 0 + PlnB * 0 + PlnC * 1) / (Math.Sqrt(PlnA ^ 2 + PlnB ^ 2 + PlnC ^ 2) * 1)
											MXP = Math.Abs(MXP)
										End If
									End If
									Call CoordTool.CalcMove3D(DXP, DYP, DZP, 0, 0, 0, X(2, 1), X(2, 2), X(2, 3), XX * VYP, EE(ii).X, EE(ii).Y, EE(ii).Z)

									' The same edge is cut by the end plane and shifted the same
									' way, giving EE(ii + 4) on the opposite face.
									Call CoordTool.CalcCrossLinePlane(SAB2(TemdRank(ii)).X, SAB2(TemdRank(ii)).Y, SAB2(TemdRank(ii)).Z, SAB2(TemdRank(ii + 4)).X, SAB2(TemdRank(ii + 4)).Y, SAB2(TemdRank(ii + 4)).Z, X(3, 1), X(3, 2), X(3, 3), EVY, SPX, SPY, SPZ)
									Call CoordTool.CalcMove3D(SPX, SPY, SPZ, 0, 0, 0, X(1, 1), X(1, 2), X(1, 3), YY * VXP, DXP, DYP, DZP)
									Call CoordTool.CalcMove3D(DXP, DYP, DZP, 0, 0, 0, X(2, 1), X(2, 2), X(2, 3), XX * VYP, EE(ii + 4).X, EE(ii + 4).Y, EE(ii + 4).Z)

								Next

								' Stirrup points 1 to 8 are filled from EE(0) to EE(7).
								For ii As Integer = 1 To 8
									DetailTemplate.HoopStps(NoOfHoopStp).Points(ii).x = EE(ii - 1).X
									DetailTemplate.HoopStps(NoOfHoopStp).Points(ii).y = EE(ii - 1).Y
									DetailTemplate.HoopStps(NoOfHoopStp).Points(ii).z = EE(ii - 1).Z
								Next

								Dim EEOrg(8 - 1) As Detail3D.Polygon3DStructure_Dbl
								' Hooks are added only for type 1 stirrups when every layer sum is
								' at most 1. HookLen is 1.5 times the bar number up to 16 and
								' twice it above. Example: 13 gives 19.5, and HookLen2 adds half
								' of KOMW to that.
								If CurHoTypNum = 1 And (FutoKou1 <= 1 And FutoKou2 <= 1 And FutoKou3 <= 1) And (HosoKou1 <= 1 And HosoKou2 <= 1 And HosoKou3 <= 1) Then

									Dim HookLen As Double
									Dim HookLen2 As Double

									If Val(TekMrk) <= 16 Then
										HookLen = Val(TekMrk) * 3 / 2
									Else
										HookLen = Val(TekMrk) * 4 / 2
									End If

									HookLen2 = HookLen + KOMW / 2

									For ii As Integer = 0 To 8 - 1
										EEOrg(ii).X = EE(ii).X
										EEOrg(ii).Y = EE(ii).Y
										EEOrg(ii).Z = EE(ii).Z
									Next

									Dim KOM_X1, KOM_Y1, KOM_Z1 As Double
									Dim KOM_X2, KOM_Y2, KOM_Z2 As Double
									Dim KOM_X3, KOM_Y3, KOM_Z3 As Double
									Dim KOM_X4, KOM_Y4, KOM_Z4 As Double

									KOM_X1 = (EEOrg(0).X + EEOrg(1).X) / 2
									KOM_Y1 = (EEOrg(0).Y + EEOrg(1).Y) / 2
									KOM_Z1 = (EEOrg(0).Z + EEOrg(1).Z) / 2

									KOM_X2 = (EEOrg(2).X + EEOrg(3).X) / 2
									KOM_Y2 = (EEOrg(2).Y + EEOrg(3).Y) / 2
									KOM_Z2 = (EEOrg(2).Z + EEOrg(3).Z) / 2

									KOM_X3 = (EEOrg(4).X + EEOrg(5).X) / 2
									KOM_Y3 = (EEOrg(4).Y + EEOrg(5).Y) / 2
									KOM_Z3 = (EEOrg(4).Z + EEOrg(5).Z) / 2

									KOM_X4 = (EEOrg(6).X + EEOrg(7).X) / 2
									KOM_Y4 = (EEOrg(6).Y + EEOrg(7).Y) / 2
									KOM_Z4 = (EEOrg(6).Z + EEOrg(7).Z) / 2

									Dim CHK_1 As Integer
									Dim CHK_2 As Integer
									Dim CHK_3 As Integer

									CHK_1 = 0
									CHK_2 = 1
									CHK_3 = 0
									' Each point in the pairs (0,1), (2,3), (4,5) and (6,7) is
									' recomputed from the pair's midpoint with distance HookLen2,
									' along the direction from its partner to itself, so both
									' points of a pair end HookLen2 from that midpoint.
									Call CoordTool.CalcMove3D(KOM_X1, KOM_Y1, KOM_Z1, EEOrg(CHK_2).X, EEOrg(CHK_2).Y, EEOrg(CHK_2).Z, EEOrg(CHK_3).X, EEOrg(CHK_3).Y, EEOrg(CHK_3).Z, HookLen2, SPX, SPY, SPZ)
									EE(CHK_1).X = SPX
									EE(CHK_1).Y = SPY
									EE(CHK_1).Z = SPZ

									CHK_1 = 1
									CHK_2 = 0
									CHK_3 = 1
									Call CoordTool.CalcMove3D(KOM_X1, KOM_Y1, KOM_Z1, EEOrg(CHK_2).X, EEOrg(CHK_2).Y, EEOrg(CHK_2).Z, EEOrg(CHK_3).X, EEOrg(CHK_3).Y, EEOrg(CHK_3).Z, HookLen2, SPX, SPY, SPZ)
									EE(CHK_1).X = SPX
									EE(CHK_1).Y = SPY
									EE(CHK_1).Z = SPZ

									CHK_1 = 2
									CHK_2 = 3
									CHK_3 = 2
									Call CoordTool.CalcMove3D(KOM_X2, KOM_Y2, KOM_Z2, EEOrg(CHK_2).X, EEOrg(CHK_2).Y, EEOrg(CHK_2).Z, EEOrg(CHK_3).X, EEOrg(CHK_3).Y, EEOrg(CHK_3).Z, HookLen2, SPX, SPY, SPZ)
									EE(CHK_1).X = SPX
									EE(CHK_1).Y = SPY
									EE(CHK_1).Z = SPZ

									CHK_1 = 3
									CHK_2 = 2
									CHK_3 = 3
									Call CoordTool.CalcMove3D(KOM_X2, KOM_Y2, KOM_Z2, EEOrg(CHK_2).X, EEOrg(CHK_2).Y, EEOrg(CHK_2).Z, EEOrg(CHK_3).X, EEOrg(CHK_3).Y, EEOrg(CHK_3).Z, HookLen2, SPX, SPY, SPZ)
									EE(CHK_1).X = SPX
									EE(CHK_1).Y = SPY
									EE(CHK_1).Z = SPZ


									CHK_1 = 4
									CHK_2 = 5
									CHK_3 = 4
									Call CoordTool.CalcMove3D(KOM_X3, KOM_Y3, KOM_Z3, EEOrg(CHK_2).X, EEOrg(CHK_2).Y, EEOrg(CHK_2).Z, EEOrg(CHK_3).X, EEOrg(CHK_3).Y, EEOrg(CHK_3).Z, HookLen2, SPX, SPY, SPZ)
									EE(CHK_1).X = SPX
									EE(CHK_1).Y = SPY
									EE(CHK_1).Z = SPZ

									CHK_1 = 5
									CHK_2 = 4
									CHK_3 = 5
									Call CoordTool.CalcMove3D(KOM_X3, KOM_Y3, KOM_Z3, EEOrg(CHK_2).X, EEOrg(CHK_2).Y, EEOrg(CHK_2).Z, EEOrg(CHK_3).X, EEOrg(CHK_3).Y, EEOrg(CHK_3).Z, HookLen2, SPX, SPY, SPZ)
									EE(CHK_1).X = SPX
									EE(CHK_1).Y = SPY
									EE(CHK_1).Z = SPZ

									CHK_1 = 6
									CHK_2 = 7
									CHK_3 = 6
									Call CoordTool.CalcMove3D(KOM_X4, KOM_Y4, KOM_Z4, EEOrg(CHK_2).X, EEOrg(CHK_2).Y, EEOrg(CHK_2).Z, EEOrg(CHK_3).X, EEOrg(CHK_3).Y, EEOrg(CHK_3).Z, HookLen2, SPX, SPY, SPZ)
									EE(CHK_1).X = SPX
									EE(CHK_1).Y = SPY
									EE(CHK_1).Z = SPZ

									CHK_1 = 7
									CHK_2 = 6
									CHK_3 = 7
									Call CoordTool.CalcMove3D(KOM_X4, KOM_Y4, KOM_Z4, EEOrg(CHK_2).X, EEOrg(CHK_2).Y, EEOrg(CHK_2).Z, EEOrg(CHK_3).X, EEOrg(CHK_3).Y, EEOrg(CHK_3).Z, HookLen2, SPX, SPY, SPZ)
									EE(CHK_1).X = SPX
									EE(CHK_1).Y = SPY
									EE(CHK_1).Z = SPZ

									' The hooked points replace the eight already stored in the
									' stirrup record.
									For ii As Integer = 1 To 8
										DetailTemplate.HoopStps(NoOfHoopStp).Points(ii).x = EE(ii - 1).X
										DetailTemplate.HoopStps(NoOfHoopStp).Points(ii).y = EE(ii - 1).Y
										DetailTemplate.HoopStps(NoOfHoopStp).Points(ii).z = EE(ii - 1).Z
									Next
								End If

								EVX = -(X(3, 1) * STX + X(3, 2) * STY + X(3, 3) * STZ)
								EVY = -(X(3, 1) * ENX + X(3, 2) * ENY + X(3, 3) * ENZ)

								Dim LXX As Double
								Dim LX As Double
								Dim DXP2 As Double
								Dim DYP2 As Double
								Dim DZP2 As Double

								For ii As Integer = 0 To 3
									Select Case ii
										Case 0
											LXX = 1
											LX = -1
											XX = CovTop
											YY = CovLft
										Case 1
											LXX = -1
											LX = -1
											XX = CovTop
											YY = CovRgt
										Case 2
											LXX = -1
											LX = 1
											XX = CovBtm
											YY = CovRgt
										Case 3
											LXX = 1
											LX = 1
											XX = CovBtm
											YY = CovLft
									End Select

									Call CoordTool.CalcCrossLinePlane(SAB2(TemdRank(ii)).X, SAB2(TemdRank(ii)).Y, SAB2(TemdRank(ii)).Z, SAB2(TemdRank(ii + 4)).X, SAB2(TemdRank(ii + 4)).Y, SAB2(TemdRank(ii + 4)).Z, X(3, 1), X(3, 2), X(3, 3), EVX, SPX, SPY, SPZ)
									Call CoordTool.CalcMove3D(SPX, SPY, SPZ, 0, 0, 0, X(1, 1), X(1, 2), X(1, 3), YY * LXX, DXP2, DYP2, DZP2)

									If ii = 0 Or ii = 1 Then

									Else

										Dim MA1 As Double = girder.Solids(JCnt).Points(1).x
										Dim MA2 As Double = girder.Solids(JCnt).Points(1).y
										Dim MA3 As Double = girder.Solids(JCnt).Points(1).z
										Dim MB1 As Double = girder.Solids(JCnt).Points(2).x
										Dim MB2 As Double = girder.Solids(JCnt).Points(2).y
										Dim MB3 As Double = girder.Solids(JCnt).Points(2).z
										Dim MC1 As Double = girder.Solids(JCnt).Points(5).x
										Dim MC2 As Double = girder.Solids(JCnt).Points(5).y
										Dim MC3 As Double = girder.Solids(JCnt).Points(5).z

										Call Detail3D.ComputePlaneCoefficients(MA1, MA2, MA3, MB1, MB2, MB3, MC1, MC2, MC3, PlnA, PlnB, PlnC, PlnD)

										If Not (Math.Sqrt(PlnA ^ 2 + PlnB ^ 2 + PlnC ^ 2) * 1 < 0.00001) Then
											MXP = Math.Abs((PlnA * 0 + PlnB * 0 + PlnC * 1) / (Math.Sqrt(PlnA ^ 2 + PlnB ^ 2 + PlnC ^ 2) * 1))
										End If
									End If
									Call CoordTool.CalcMove3D(DXP2, DYP2, DZP2, 0, 0, 0, X(2, 1), X(2, 2), X(2, 3), XX * LX, EE(ii).X, EE(ii).Y, EE(ii).Z)

									Call CoordTool.CalcCrossLinePlane(SAB2(TemdRank(ii)).X, SAB2(TemdRank(ii)).Y, SAB2(TemdRank(ii)).Z, SAB2(TemdRank(ii + 4)).X, SAB2(TemdRank(ii + 4)).Y, SAB2(TemdRank(ii + 4)).Z, X(3, 1), X(3, 2), X(3, 3), EVY, SPX, SPY, SPZ)
									Call CoordTool.CalcMove3D(SPX, SPY, SPZ, 0, 0, 0, X(1, 1), X(1, 2), X(1, 3), YY * LXX, DXP2, DYP2, DZP2)
									Call CoordTool.CalcMove3D(DXP2, DYP2, DZP2, 0, 0, 0, X(2, 1), X(2, 2), X(2, 3), XX * LX, EE(ii + 4).X, EE(ii + 4).Y, EE(ii + 4).Z)
								Next
							End If
						End If

						' The rebar envelope uses the planes through AVE and S_AVE themselves, and
						' its corners are moved inward by the covers alone, without the half-bar
						' allowance used for the stirrup.
						EVX = -(X(3, 1) * AVEX + X(3, 2) * AVEY + X(3, 3) * AVEZ)
						EVY = -(X(3, 1) * S_AVEX + X(3, 2) * S_AVEY + X(3, 3) * S_AVEZ)
						' EE is sized to ten: slots 0 to 3 are the start-face corners, 4 to 7 the
						' end-face corners, and 8 and 9 the two axis points.
						ReDim EE(10 - 1)

						Dim SgnX As Double
						Dim SgnY As Double
						Dim DXP3 As Double
						Dim DYP3 As Double
						Dim DZP3 As Double

						For ii As Integer = 0 To 3
							Select Case ii
								Case 0
									SgnX = 1
									SgnY = -1
									XX = CovTop
									YY = CovLft
								Case 1
									SgnX = -1
									SgnY = -1
									XX = CovTop
									YY = CovRgt
								Case 2
									SgnX = -1
									SgnY = 1
									XX = CovBtm
									YY = CovRgt
								Case 3
									SgnX = 1
									SgnY = 1
									XX = CovBtm
									YY = CovLft
							End Select

							Call CoordTool.CalcCrossLinePlane(SAB2(TemdRank(ii)).X, SAB2(TemdRank(ii)).Y, SAB2(TemdRank(ii)).Z, SAB2(TemdRank(ii + 4)).X, SAB2(TemdRank(ii + 4)).Y, SAB2(TemdRank(ii + 4)).Z, X(3, 1), X(3, 2), X(3, 3), EVX, SPX, SPY, SPZ)
							Call CoordTool.CalcMove3D(SPX, SPY, SPZ, 0, 0, 0, X(1, 1), X(1, 2), X(1, 3), YY * SgnX, DXP3, DYP3, DZP3)

							If ii = 0 Or ii = 1 Then

							Else

								Dim MA1 As Double = girder.Solids(JCnt).Points(1).x
								Dim MA2 As Double = girder.Solids(JCnt).Points(1).y
								Dim MA3 As Double = girder.Solids(JCnt).Points(1).z
								Dim MB1 As Double = girder.Solids(JCnt).Points(2).x
								Dim MB2 As Double = girder.Solids(JCnt).Points(2).y
								Dim MB3 As Double = girder.Solids(JCnt).Points(2).z
								Dim MC1 As Double = girder.Solids(JCnt).Points(5).x
								Dim MC2 As Double = girder.Solids(JCnt).Points(5).y
								Dim MC3 As Double = girder.Solids(JCnt).Points(5).z

								Call Detail3D.ComputePlaneCoefficients(MA1, MA2, MA3, MB1, MB2, MB3, MC1, MC2, MC3, PlnA, PlnB, PlnC, PlnD)

								If Not (Math.Sqrt(PlnA ^ 2 + PlnB ^ 2 + PlnC ^ 2) * 1 < 0.00001) Then
									MXP = Math.Abs((PlnA * 0 + PlnB * 0 + PlnC * 1) / (Math.Sqrt(PlnA ^ 2 + PlnB ^ 2 + PlnC ^ 2) * 1))
								End If
							End If
							Call CoordTool.CalcMove3D(DXP3, DYP3, DZP3, 0, 0, 0, X(2, 1), X(2, 2), X(2, 3), XX * SgnY, EE(ii).X, EE(ii).Y, EE(ii).Z)


							Call CoordTool.CalcCrossLinePlane(SAB2(TemdRank(ii)).X, SAB2(TemdRank(ii)).Y, SAB2(TemdRank(ii)).Z, SAB2(TemdRank(ii + 4)).X, SAB2(TemdRank(ii + 4)).Y, SAB2(TemdRank(ii + 4)).Z, X(3, 1), X(3, 2), X(3, 3), EVY, SPX, SPY, SPZ)
							Call CoordTool.CalcMove3D(SPX, SPY, SPZ, 0, 0, 0, X(1, 1), X(1, 2), X(1, 3), YY * SgnX, DXP3, DYP3, DZP3)
							Call CoordTool.CalcMove3D(DXP3, DYP3, DZP3, 0, 0, 0, X(2, 1), X(2, 2), X(2, 3), XX * SgnY, EE(ii + 4).X, EE(ii + 4).Y, EE(ii + 4).Z)
						Next

						EE(8).X = AVEX
						EE(8).Y = AVEY
						EE(8).Z = AVEZ

						EE(9).X = S_AVEX
						EE(9).Y = S_AVEY
						EE(9).Z = S_AVEZ

						' Bar sizes are passed as the number after the first character of each
						' mark. Example: "D19" gives 19.
						Call BuildRebarLayout(index, girder, 2, TMP_Z, TMP_HO, X, REP, EE, BangouFlag, SBZ, Val(Mid(CurTekMrk, 2)), Val(Mid(CurHoTekMrk, 2)), CurTekKou, MaxTekKou, CurHoshuu, CurHoTypNum, CurHoTyp, CurHoCPit, HoopHaichi, HoopKa, DX)

					End If

				End If

			Next

			' Det3DRec is set from DetailCount once all solids have been visited. Because girder
			' is passed ByRef, the caller sees the new value.
			girder.Det3DRec = Detail3D.DetailCount + 1

		End If

		' The return value is always True, whether or not DetailTemplate was built.
		BuildGirderDetail = True

	End Function

End Class
End Namespace
