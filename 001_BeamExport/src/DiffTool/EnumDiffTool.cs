/*
 * Declares the enumerations of the DiffTool namespace for material kinds, section families,
 * beam-end connections, member categories, steel section shapes and axis directions. None of them
 * gives explicit numbers, so each value's integer is its position from zero, and inserting or
 * reordering a name shifts the integers of every name after it.
 */
namespace DiffTool
{
    /// <summary>
    /// 部材の材種（RC・S・基礎・杭・木造、基礎の仮・既存）
    /// </summary>
    public enum EnumKind
    {
        /// <summary>
        /// no comes first, so it is 0 and default(EnumKind) is no; RC is 1 and S is 2, one more
        /// than the same names in DiffCommon's EnumParamKind, where RC is 0, so casting an integer
        /// from one enum to the other does not keep the kind.
        /// </summary>
        no, RC, S, 基礎, 杭, 木造, temp, kisogari
    }

    /// <summary>
    /// 断面ファミリ
    /// </summary>
    public enum EnumFamily
    {
        /// <summary>
        /// no is 0, so a field of this type that is never set reads as no.
        /// </summary>
        no,
        RC角柱, RC円柱,
        HR型Y_2, BH型Y_2, HR型X_2, BH型X_2,
        BR型Y_CFT, BR型Y_2, B型Y_CFT, B型Y_2, BR型X_CFT, BR型X_2, B型X_CFT, B型X_2,
        T型YR, T型YL, T型XU, T型XD,
        P型_CFT, P型_2, C型,
        RC梁, RC梁ハンチ付, RC梁ドロップハンチ付, RC梁ハンチ付Minus, RC梁ハンチ付Plus, RC梁右跳出梁, RC梁左跳出梁,
        S梁H, S梁BH, S梁B, S梁P, S梁C, S梁CL, S梁3断面H, S梁3断面BH, S梁3断面Hドロップハンチ, S梁3断面BHドロップハンチ, S梁3断面C,
        S梁右跳出梁H, S梁右跳出梁BH, S梁左跳出梁H, S梁左跳出梁BH,
        /// <summary>
        /// The ﾌﾞﾚｰｽ names use half-width katakana and the 基礎 names below use full-width digits;
        /// parsing or comparing by name matches only these exact characters.
        /// </summary>
        ﾌﾞﾚｰｽL, ﾌﾞﾚｰｽ2L, ﾌﾞﾚｰｽM, ﾌﾞﾚｰｽ2M, ﾌﾞﾚｰｽB, ﾌﾞﾚｰｽBH, ﾌﾞﾚｰｽC, ﾌﾞﾚｰｽH, ﾌﾞﾚｰｽP, ﾌﾞﾚｰｽR,
        杭,
        基礎３１, 基礎３２, 基礎３３, 基礎４１Ｘ, 基礎４１Ｙ, 六角基礎Ｘ, 六角基礎Ｙ, 三角基礎, BOX基礎, BOX基礎テーパ付,
        壁, 床
    }

    /// <summary>
    /// 梁端の柱との取り合い（OCI）
    /// </summary>
    public enum EnumOCI
    {
        no, OCI, OS, OS2, OS3, OCO, ICO, ICI, 上端, 下端, 上下端
    }

    /// <summary>
    /// 部材（柱・間柱・梁・壁）
    /// </summary>
    public enum EnumBuzai
    {
        柱, 間柱, 大梁, 小梁, 片持大梁, 片持小梁, 基礎大梁, 基礎小梁, 片持基礎大梁, 片持基礎小梁, 壁
    }

    /// <summary>
    /// 建物更新時の部材パラメータ
    /// </summary>
    public enum EnumBuzai建物更新刺激
    {
        平
    }

    /// <summary>
    /// 鉄骨断面の形
    /// </summary>
    public enum EnumTekkotsuShape
    {
        /// <summary>
        /// NoType is 0 and so the default; H is 1, Hx 2, and LHYDL, the last, is 32.
        /// </summary>
        NoType, H, Hx, Hy, Box_x, Box_y, Box_CFT_x, Box_CFT_y, Pipe, Pipe_CFT, Channel_R, Channel_L, Cross, TU, TD, TL, TR,
        LXRU, LXRD, LXLU, LXLD, LYUR, LYDR, LYUL, LYDL, LHXRU, LHXRD, LHXLU, LHXLD, LHYUR, LHYDR, LHYUL, LHYDL
    }

    /// <summary>
    /// 鉄骨部材の種類
    /// </summary>
    public enum TekkotsuType
    {
        C
    }

    /// <summary>
    /// S柱断面の形
    /// </summary>
    public enum EnumShapeClmS
    {
        H, B, T, C, P
    }

    /// <summary>
    /// T形柱の向き
    /// </summary>
    public enum EnumT
    {
        no, T1, T2, T3
    }

    /// <summary>
    /// マッピングの部材区分
    /// </summary>
    public enum EnumMappingBuzai
    {
        RC柱, S柱, RC梁, RC小梁, S梁, S小梁, ブレース, 基礎杭, 壁, 床
    }

    /// <summary>
    /// SIRBIM側の部材区分
    /// </summary>
    public enum EnumBuzaiSB
    {
        /// <summary>
        /// Otherwise is 6, after the six named categories.
        /// </summary>
        柱, 梁, ブレース, 壁, 床, 基礎杭, Otherwise
    }

    /// <summary>
    /// 通り芯の向き
    /// </summary>
    public enum EnumAxisXY
    {
        /// <summary>
        /// None is last, at 2, so default(EnumAxisXY) is X, not None.
        /// </summary>
        X, Y, None
    }
}
