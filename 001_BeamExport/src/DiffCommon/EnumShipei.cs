/*
 * Declares four internal enums, visible only inside this assembly, whose members get implicit
 * values counting up from zero in the order declared.
 */
namespace DiffCommon {
    internal enum EnumSecClm {
        部材,
        階,
        符号,
        状態,
        断面寸法,
        配筋情報,
        鉄骨強度
    }
    internal enum EnumParamClm {
        項目,
        SB,
        Rvt
    }
    internal enum EnumBuzaiClm {
        部材,
        SIRBIM符号,
        Revit符号,
        状態,
        符号,
        XY座標,
        レベル,
        回転,
        コンクリート強度,
        かぶり厚,
        継手,
        追加,
        削除
    }
    /// <summary>
    /// Values follow position, so SB_追加 is 2; inserting or reordering members shifts every later
    /// value.
    /// </summary>
    internal enum EnumAddLevelClm {
        SB_階名,
        SB_高さ,
        SB_追加,
        RvtAc_階名,
        RvtAc_高さ
    }
}
