Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SQLite
Imports SCLib4
Imports SCLib4.SCwinAPI4

Namespace GarroLor
Partial Public Module DefaultDataSet

    '床スラブ配筋テーブルテーブルのデフォルト初期値をプログラム内で設定する
    Friend Function BuildSlabHaikinTables() As FileFormat.TblSlabHaikinCtrlxStructure()
        ' Each call builds a fresh array. A caller can edit the result without changing what the
        ' next call returns.
        Dim SlabHaikinCtrlData(BaseIndex) As FileFormat.TblSlabHaikinCtrlxStructure

        '********一覧テーブル(1)の設定********** 
        Const DataOfTbl As Integer = 1
        ' DataOfTbl must stay within BaseIndex, or this assignment throws
        ' IndexOutOfRangeException. UseFlag is the string "1", not a number, in every builder
        ' here.
        SlabHaikinCtrlData(DataOfTbl) = New FileFormat.TblSlabHaikinCtrlxStructure With {.TblID = DataOfTbl,
                                                                                         .TableName = "標準テーブル",
                                                                                         .UseFlag = "1"}


        ' The bound 9 gives slots 0 to 9. Rows 1 to 9 are filled and slot 0 is left at its
        ' default. A tenth row needs this bound raised to 10 first, or the assignment throws
        ' IndexOutOfRangeException.
        ReDim SlabHaikinCtrlData(DataOfTbl).TblSlabHaikin(9)
        ' This row is the only one with ATU 0 and SYU "3". It also sets only KEI1 (D10 at PIT 200)
        ' on all twelve fields, so KEI2 keeps its default value in every field of this row.
        SlabHaikinCtrlData(DataOfTbl).TblSlabHaikin(1) = New FileFormat.TblSlabHaikinxStructure With {.Fugo = "Default", .ATU = 0, .JYU = 0, .SYU = "3",
                                                                                                     .HTyp = "D", .HOKO = "M",
                                                                                                     .MEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MAXUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MAXDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .SEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .SCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .SAYUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .SEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .SCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .SAYDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200}}

        ' The S1 rows run in ascending ATU (150, 160, 180, 200), followed by CS1 and then FS1. In
        ' rows 2 to 8 the fields whose names contain U carry both KEI1 and KEI2 (D10 and D13),
        ' while the fields whose names contain D set only KEI1.
        SlabHaikinCtrlData(DataOfTbl).TblSlabHaikin(2) = New FileFormat.TblSlabHaikinxStructure With {.Fugo = "S1", .ATU = 150, .JYU = 0, .SYU = "1",
                                                                                                     .HTyp = "D", .HOKO = "M",
                                                                                                     .MEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MAXUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MAXDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .SEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                     .SCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                     .SAYUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                     .SEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250},
                                                                                                     .SCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250},
                                                                                                     .SAYDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250}}

        ' This row differs from the 150 and 200 rows only in the SEUTEK, SCUTEK and SAYUTEK pitch,
        ' which is 200 here instead of 250. The S fields with D stay at 250.
        SlabHaikinCtrlData(DataOfTbl).TblSlabHaikin(3) = New FileFormat.TblSlabHaikinxStructure With {.Fugo = "S1", .ATU = 160, .JYU = 0, .SYU = "1",
                                                                                                     .HTyp = "D", .HOKO = "M",
                                                                                                     .MEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MAXUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MAXDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .SEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .SCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .SAYUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .SEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250},
                                                                                                     .SCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250},
                                                                                                     .SAYDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250}}

        ' The bar data is identical to the ATU 160 row; only ATU differs.
        SlabHaikinCtrlData(DataOfTbl).TblSlabHaikin(4) = New FileFormat.TblSlabHaikinxStructure With {.Fugo = "S1", .ATU = 180, .JYU = 0, .SYU = "1",
                                                                                                     .HTyp = "D", .HOKO = "M",
                                                                                                     .MEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MAXUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MAXDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .SEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .SCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .SAYUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .SEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250},
                                                                                                     .SCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250},
                                                                                                     .SAYDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250}}


        ' The pitches match the ATU 150 row: 200 on the M fields and 250 on all S fields.
        SlabHaikinCtrlData(DataOfTbl).TblSlabHaikin(5) = New FileFormat.TblSlabHaikinxStructure With {.Fugo = "S1", .ATU = 200, .JYU = 0, .SYU = "1",
                                                                                                     .HTyp = "D", .HOKO = "M",
                                                                                                     .MEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MAXUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                     .MEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .MAXDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                     .SEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                     .SCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                     .SAYUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                     .SEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250},
                                                                                                     .SCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250},
                                                                                                     .SAYDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 250}}

        ' In the CS1 rows, only the three M fields with U carry KEI2. All six S fields set KEI1
        ' alone.
        SlabHaikinCtrlData(DataOfTbl).TblSlabHaikin(6) = New FileFormat.TblSlabHaikinxStructure With {.Fugo = "CS1", .ATU = 150, .JYU = 0, .SYU = "1",
                                                                                                      .HTyp = "D", .HOKO = "M",
                                                                                                      .MEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MAXUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .MCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .MAXDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SAYUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SAYDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200}}

        ' The bar data is identical to the CS1 150 row.
        SlabHaikinCtrlData(DataOfTbl).TblSlabHaikin(7) = New FileFormat.TblSlabHaikinxStructure With {.Fugo = "CS1", .ATU = 180, .JYU = 0, .SYU = "1",
                                                                                                      .HTyp = "D", .HOKO = "M",
                                                                                                      .MEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MAXUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .MCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .MAXDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SAYUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SAYDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200}}

        ' This is the only row with PIT 150. All six M fields are at 150 and the S fields stay at
        ' 200, which makes the M spacing tighter than in the thinner CS1 rows.
        SlabHaikinCtrlData(DataOfTbl).TblSlabHaikin(8) = New FileFormat.TblSlabHaikinxStructure With {.Fugo = "CS1", .ATU = 200, .JYU = 0, .SYU = "1",
                                                                                                      .HTyp = "D", .HOKO = "M",
                                                                                                      .MEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 150},
                                                                                                      .MCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 150},
                                                                                                      .MAXUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 150},
                                                                                                      .MEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 150},
                                                                                                      .MCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 150},
                                                                                                      .MAXDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 150},
                                                                                                      .SEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SAYUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .SAYDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200}}


        ' FS1 is the only row where all twelve fields carry KEI2. It also has the largest ATU
        ' (250), with PIT 200 on the M fields and 250 on the S fields.
        SlabHaikinCtrlData(DataOfTbl).TblSlabHaikin(9) = New FileFormat.TblSlabHaikinxStructure With {.Fugo = "FS1", .ATU = 250, .JYU = 0, .SYU = "1",
                                                                                                      .HTyp = "D", .HOKO = "M",
                                                                                                      .MEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MAXUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .MAXDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 200},
                                                                                                      .SEUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                      .SCUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                      .SAYUTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                      .SEDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                      .SCDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250},
                                                                                                      .SAYDTEK = New FileFormat.TblSlabHaikinxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .KEI2 = "D13", .PIT = 250}}

        '********テーブル(1)の設定終了********** 


        Return SlabHaikinCtrlData
    End Function

    '壁配筋テーブルテーブルのデフォルト初期値をプログラム内で設定する
    Friend Function BuildWallHaikinTables() As FileFormat.TblWallHaikinCtrlxStructure()
        ' Same layout as the slab builder: slots 0 and 1, with only slot 1 filled. A new array is
        ' built on every call.
        Dim WallHaikinCtrlData(BaseIndex) As FileFormat.TblWallHaikinCtrlxStructure
        '********テーブル(1)の設定********** 
        Const DataOfTbl As Integer = 1
        ' The table name and UseFlag match the slab, beam and text-size builders, so all four
        ' default sets appear under the same name.
        WallHaikinCtrlData(DataOfTbl) = New FileFormat.TblWallHaikinCtrlxStructure With {.TblID = DataOfTbl,
                                                                                         .TableName = "標準テーブル",
                                                                                         .UseFlag = "1"}


        ' The bound 5 gives slots 0 to 5, with rows 1 to 5 filled. A new row needs this bound
        ' raised first.
        ReDim WallHaikinCtrlData(DataOfTbl).TblWallHaikin(5)
        ' The Default row has ATU 0 and HTyp "S". Like W12, it leaves OpenTTEK, OpenYTEK and
        ' OpenNTEK unset, so those keep their default values.
        WallHaikinCtrlData(DataOfTbl).TblWallHaikin(1) = New FileFormat.TblWallHaikinxStructure With {.Fugo = "Default", .OIB = "O",
                                                                                                      .ATU = 0, .HTyp = "S",
                                                                                                      .TOTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .TITEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .YOTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .YITEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200}}



        ' Each W code is ATU divided by 10: W12 has ATU 120, W15 has 150, W18 has 180 and W20 has
        ' 200. Keep the code and ATU in step when adding or changing rows.
        WallHaikinCtrlData(DataOfTbl).TblWallHaikin(2) = New FileFormat.TblWallHaikinxStructure With {.Fugo = "W12", .OIB = "O",
                                                                                                      .ATU = 120, .HTyp = "S",
                                                                                                      .TOTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .TITEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .YOTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .YITEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200}}

        ' W15 is the first row that sets the three opening entries (D10, NUM 2). It is also the
        ' only row with HTyp "C".
        WallHaikinCtrlData(DataOfTbl).TblWallHaikin(3) = New FileFormat.TblWallHaikinxStructure With {.Fugo = "W15", .OIB = "O",
                                                                                                      .ATU = 150, .HTyp = "C",
                                                                                                      .TOTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .TITEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .YOTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .YITEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .OpenTTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxOPENTEK With {.KEI = "D10", .NUM = 2},
                                                                                                      .OpenYTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxOPENTEK With {.KEI = "D10", .NUM = 2},
                                                                                                      .OpenNTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxOPENTEK With {.KEI = "D10", .NUM = 2}}

        ' From ATU 180 upward, HTyp is "D" and the opening bars go from D10 to D13. The four TEK
        ' fields stay at D10 at PIT 200.
        WallHaikinCtrlData(DataOfTbl).TblWallHaikin(4) = New FileFormat.TblWallHaikinxStructure With {.Fugo = "W18", .OIB = "O",
                                                                                                      .ATU = 180, .HTyp = "D",
                                                                                                      .TOTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .TITEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .YOTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .YITEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200},
                                                                                                      .OpenTTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxOPENTEK With {.KEI = "D13", .NUM = 2},
                                                                                                      .OpenYTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxOPENTEK With {.KEI = "D13", .NUM = 2},
                                                                                                      .OpenNTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxOPENTEK With {.KEI = "D13", .NUM = 2}}

        ' W20 is the only row whose four TEK fields use D13, still at PIT 200.
        WallHaikinCtrlData(DataOfTbl).TblWallHaikin(5) = New FileFormat.TblWallHaikinxStructure With {.Fugo = "W20", .OIB = "O",
                                                                                                      .ATU = 200, .HTyp = "D",
                                                                                                      .TOTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D13", .PIT = 200},
                                                                                                      .TITEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D13", .PIT = 200},
                                                                                                      .YOTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D13", .PIT = 200},
                                                                                                      .YITEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxTEKIN With {.KEI1 = "D13", .PIT = 200},
                                                                                                      .OpenTTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxOPENTEK With {.KEI = "D13", .NUM = 2},
                                                                                                     .OpenYTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxOPENTEK With {.KEI = "D13", .NUM = 2},
                                                                                                     .OpenNTEK = New FileFormat.TblWallHaikinxStructure.WWWSTAxOPENTEK With {.KEI = "D13", .NUM = 2}}

        '********テーブル(1)の設定終了********** 
        Return WallHaikinCtrlData
    End Function

    ''' <summary>
    ''' Builds the default bar-size table for GGG, FGG, BBB and FBB. All four get identical rows and
    ''' all four OnOff flags are set to 1.
    ''' </summary>
    Friend Function BuildConvComnTables() As FileFormat.TblConvComnCtrlxStructure()
        ' Same layout as the other builders: slots 0 and 1, with only slot 1 filled.
        Dim TblConvComnCtrlData(BaseIndex) As FileFormat.TblConvComnCtrlxStructure
        '********一覧テーブル(1)の設定********** 
        Const DataOfTbl As Integer = 1
        ' The header goes into slot DataOfTbl before anything touches its members. This line
        ' replaces the whole element, so any write to TblConvComn made before it would be lost.
        ' The header must come first and the TblConvComn setup must follow it. Slot 0 of
        ' TblConvComnCtrlData is never assigned in this method and is returned holding the element
        ' type's default value, so code that walks the array from index 0 has to allow for that.
        TblConvComnCtrlData(DataOfTbl) = New FileFormat.TblConvComnCtrlxStructure With {.TblID = DataOfTbl,
                                                                                        .TableName = "標準テーブル",
                                                                                        .UseFlag = "1"}

        ' A fresh instance is assigned before any member write, so the flags and arrays below
        ' start from the type's defaults.
        TblConvComnCtrlData(DataOfTbl).TblConvComn = New FileFormat.TblConvComnxStructure
        ' All four OnOff flags are 1. The rows below are filled for each array no matter what
        ' these flags hold.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.GGGHaraOnOff = 1
        ' FGGHaraOnOff gets the same value as GGGHaraOnOff. Each flag is a separate member, so the
        ' order of these four assignments has no effect, and changing one of them changes only
        ' that flag. All four must follow the line that assigns the fresh TblConvComn instance, or
        ' that assignment would overwrite them.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FGGHaraOnOff = 1
        ' BBBHaraOnOff is assigned the number 1. The header's UseFlag is assigned the string "1"
        ' instead. Option Strict Off lets either form compile against either member, so an edit
        ' that swaps them raises no warning. Keep each literal in the form its member already
        ' uses.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.BBBHaraOnOff = 1
        ' FBBHaraOnOff is the last of the four flags. Nothing later in this method reads any of
        ' them, so none of the ReDim or row writes that follow depend on their values.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FBBHaraOnOff = 1

        ' The bound 7 gives slots 0 to 7, with rows 1 to 7 filled and slot 0 left at its default.
        ReDim TblConvComnCtrlData(DataOfTbl).TblConvComn.GGGHara(7)
        ' The first argument steps by 300, from 600 up to 2400. The second argument equals (first
        ' - 300) / 300. For example, 600 gives 1, 1500 gives 4 and 2400 gives 7.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.GGGHara(1) = New FileFormat.TblConvComnxStructure.HarakinxStructure(600, 1, "D10")
        ' Index 2 holds 900, and (900 - 300) / 300 = 2. In every row of these four arrays, the
        ' second argument equals the array index the row is stored at, and the first argument
        ' equals 300 × (index + 1). For index 2 that is 300 × 3 = 900.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.GGGHara(2) = New FileFormat.TblConvComnxStructure.HarakinxStructure(900, 2, "D10")
        ' From 1200 upward the size changes from D10 to D13. Only the first two rows use D10.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.GGGHara(3) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1200, 3, "D13")
        ' Index 4 holds 300 × (4 + 1) = 1500, with second argument 4 and size D13. The index rule
        ' holds only while the rows stay in ascending order with no gaps. Inserting a row in the
        ' middle means shifting every later row up one index and raising its second argument by
        ' one.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.GGGHara(4) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1500, 4, "D13")
        ' Index 5 holds 300 × 6 = 1800, with second argument 5. The size string is written out in
        ' each row, not shared, so changing the size of one step touches only that row.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.GGGHara(5) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1800, 5, "D13")
        ' Index 6 holds 300 × 7 = 2100, with second argument 6. Each row is a separately
        ' constructed HarakinxStructure from its own New call with its own arguments, so an edit
        ' to one row's arguments leaves every other row, in this array and in the other three,
        ' unchanged.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.GGGHara(6) = New FileFormat.TblConvComnxStructure.HarakinxStructure(2100, 6, "D13")
        ' Index 7 is the last slot the ReDim bound of 7 allows. Following the same pattern, an
        ' eighth row would be 2700 with second argument 8. The bound must be raised to 8 first, or
        ' this kind of assignment throws IndexOutOfRangeException.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.GGGHara(7) = New FileFormat.TblConvComnxStructure.HarakinxStructure(2400, 7, "D13")

        ' FGGHara is built row for row the same as GGGHara. Each array is filled separately, so
        ' changing one does not change the others.
        ReDim TblConvComnCtrlData(DataOfTbl).TblConvComn.FGGHara(7)
        ' FGGHara index 1 holds 300 × (1 + 1) = 600, with second argument 1 and size D10, the same
        ' values as GGGHara(1). The ReDim above gives FGGHara its own array with slots 0 to 7, and
        ' slot 0 here is also left at its default.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FGGHara(1) = New FileFormat.TblConvComnxStructure.HarakinxStructure(600, 1, "D10")
        ' Index 2 holds 900, 2 and D10. It is the last D10 row in FGGHara, the same as in GGGHara.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FGGHara(2) = New FileFormat.TblConvComnxStructure.HarakinxStructure(900, 2, "D10")
        ' Index 3 holds 300 × 4 = 1200, with second argument 3. All four arrays switch to D13 at
        ' this index. Moving that switch in one array alone would make the arrays disagree for the
        ' same index.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FGGHara(3) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1200, 3, "D13")
        ' Index 4 holds 1500, 4 and D13, and (1500 - 300) / 300 = 4.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FGGHara(4) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1500, 4, "D13")
        ' Index 5 holds 1800, 5 and D13.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FGGHara(5) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1800, 5, "D13")
        ' Index 6 holds 2100, 6 and D13.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FGGHara(6) = New FileFormat.TblConvComnxStructure.HarakinxStructure(2100, 6, "D13")
        ' Index 7 holds 2400, 7 and D13, and fills the last slot of FGGHara's bound of 7.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FGGHara(7) = New FileFormat.TblConvComnxStructure.HarakinxStructure(2400, 7, "D13")

        ' BBBHara repeats the same seven rows. Keep these four blocks in step when editing.
        ReDim TblConvComnCtrlData(DataOfTbl).TblConvComn.BBBHara(7)
        ' BBBHara index 1 holds 600, 1 and D10. BBBHara gets its own array from the ReDim above,
        ' so the writes here never touch GGGHara or FGGHara, even though the values match.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.BBBHara(1) = New FileFormat.TblConvComnxStructure.HarakinxStructure(600, 1, "D10")
        ' Index 2 holds 900, 2 and D10.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.BBBHara(2) = New FileFormat.TblConvComnxStructure.HarakinxStructure(900, 2, "D10")
        ' BBBHara also switches to D13 at index 3, where (1200 - 300) / 300 = 3.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.BBBHara(3) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1200, 3, "D13")
        ' Index 4 holds 1500, 4 and D13.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.BBBHara(4) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1500, 4, "D13")
        ' Index 5 holds 1800, 5 and D13.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.BBBHara(5) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1800, 5, "D13")
        ' Index 6 holds 2100, 6 and D13.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.BBBHara(6) = New FileFormat.TblConvComnxStructure.HarakinxStructure(2100, 6, "D13")
        ' Index 7 fills the last slot. After this line, GGGHara, FGGHara and BBBHara hold the same
        ' seven rows at indices 1 to 7, so a lookup by the same index returns the same values from
        ' each.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.BBBHara(7) = New FileFormat.TblConvComnxStructure.HarakinxStructure(2400, 7, "D13")

        ' FBBHara repeats the same seven rows again.
        ReDim TblConvComnCtrlData(DataOfTbl).TblConvComn.FBBHara(7)
        ' FBBHara index 1 holds 600, 1 and D10. Its ReDim comes after FBBHaraOnOff was set. The
        ' flag and the array are separate members, so neither write disturbs the other.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FBBHara(1) = New FileFormat.TblConvComnxStructure.HarakinxStructure(600, 1, "D10")
        ' Index 2 holds 900, 2 and D10.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FBBHara(2) = New FileFormat.TblConvComnxStructure.HarakinxStructure(900, 2, "D10")
        ' Index 3 holds 1200, 3 and D13, the same switch point as in the other three arrays.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FBBHara(3) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1200, 3, "D13")
        ' Index 4 holds 1500, 4 and D13.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FBBHara(4) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1500, 4, "D13")
        ' Index 5 holds 1800, 5 and D13.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FBBHara(5) = New FileFormat.TblConvComnxStructure.HarakinxStructure(1800, 5, "D13")
        ' Index 6 holds 2100, 6 and D13.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FBBHara(6) = New FileFormat.TblConvComnxStructure.HarakinxStructure(2100, 6, "D13")
        ' Index 7 holds 2400, 7 and D13. This is the last write before the return. Slot 0 of each
        ' of the four arrays was never assigned and is returned at its default.
        TblConvComnCtrlData(DataOfTbl).TblConvComn.FBBHara(7) = New FileFormat.TblConvComnxStructure.HarakinxStructure(2400, 7, "D13")

        '********テーブル(1)の設定終了********** 
        Return TblConvComnCtrlData
    End Function

    ''' <summary>
    ''' Unlike the other three builders, this one is Public and sets its header through a
    ''' constructor. It does not use a With initializer.
    ''' </summary>
    Public Function SetDefaultEstMoji() As FileFormat.EstMojiCtrlxStructure()
        ' Same layout: slots 0 and 1, with only slot 1 filled. A new array is built on every call.
        Dim EstMojiCtrlData(BaseIndex) As FileFormat.EstMojiCtrlxStructure
        '********一覧テーブル(1)の設定********** 
        Const DataOfTbl As Integer = 1
        ' The arguments are the same three values the other builders set by name: DataOfTbl,
        ' "標準テーブル" and "1".
        EstMojiCtrlData(DataOfTbl) = New FileFormat.EstMojiCtrlxStructure(DataOfTbl, "標準テーブル", "1")

        ' The font name is written with full-width letters. A half-width "MS" would be a different
        ' string.
        EstMojiCtrlData(DataOfTbl).Moji.FontName = "ＭＳ ゴシック"
        ' The title is the largest height at 4, scale is next at 3.5, and the remaining five
        ' heights are all 3.
        EstMojiCtrlData(DataOfTbl).Moji.MHTitle = 4
        ' This is the only fractional height. With Option Strict Off, a narrowing assignment
        ' compiles without warning, so the field's declared type decides whether the .5 survives.
        EstMojiCtrlData(DataOfTbl).Moji.MHScale = 3.5
        ' MHKai, like the four heights after it, is assigned the whole number 3. These five share
        ' a value only because each line writes 3 itself. None is derived from another or from
        ' MHTitle, so changing one leaves the rest as they are.
        EstMojiCtrlData(DataOfTbl).Moji.MHKai = 3
        ' MHFugo is 3, which is 1 below MHTitle. It is 0.5 below MHScale only if MHScale's
        ' declared type keeps the fraction.
        EstMojiCtrlData(DataOfTbl).Moji.MHFugo = 3
        ' MHSunpo is 3. Each of these assignments touches only its own member of Moji, so their
        ' order does not matter.
        EstMojiCtrlData(DataOfTbl).Moji.MHSunpo = 3
        ' MHItem is 3, the same as MHValue on the next line.
        EstMojiCtrlData(DataOfTbl).Moji.MHItem = 3
        ' MHValue is the last of the seven heights. All seven are set one after another with
        ' literal values, and nothing in this method computes or checks them.
        EstMojiCtrlData(DataOfTbl).Moji.MHValue = 3
        ' HoopStpSizeRatio and HoopStpMarkType are set as plain numbers. They are not tied to the
        ' heights above.
        EstMojiCtrlData(DataOfTbl).Moji.HoopStpSizeRatio = 90
        ' HoopStpMarkType is 1 and is the last member set here. Any member of Moji that this
        ' method does not assign is returned holding its type's default value.
        EstMojiCtrlData(DataOfTbl).Moji.HoopStpMarkType = 1

        '********テーブル(1)の設定終了********** 
        Return EstMojiCtrlData
    End Function
End Module
End Namespace
