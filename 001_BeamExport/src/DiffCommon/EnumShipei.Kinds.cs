namespace DiffCommon {

    /// <summary>
    /// データの種類
    /// </summary>
    public enum EnumIfcKind {
        stringKind, intKind, doubleKind, boolKind, xyzKind
    }

    /// <summary>
    /// 現在はボタンを作るための種類の指定に使う
    /// </summary>
    public enum EnumDrawType {
        SIRBIM, Revit, AC
    }

    /// <summary>
    /// 部材パラメータの種類のそれぞれRC.S 基礎 杭
    /// </summary>
    public enum EnumParamKind {
        /// <summary>
        /// no is declared last, so its value 4 equals the count of the other kinds.
        /// </summary>
        RC, S, 基礎, 杭, no
    }

    /// <summary>
    /// 部材パラメータの項目
    /// </summary>
    public enum EnumParamType {
        断面寸法, 配筋情報, 鉄骨強度, 部材のXY座標, 部材のレベル, 部材の符号, 部材の回転, 部材のコンクリート強度, 部材のかぶり, 部材の継手, 部材その他, no
    }

    /// <summary>
    /// 部材の種類
    /// </summary>
    public enum EnumBuzaiType {
        柱, 梁, 小梁, ブレース, 壁, スラブ, 基礎, 間柱
    }

    /// <summary>
    /// 部材の状態
    /// </summary>
    public enum EnumState {
        /// <summary>
        /// Values are 変更 0, 追加 1, 削除 2 and no 3, so reordering changes the integer of each.
        /// </summary>
        変更, 追加, 削除, no, NotFound
    }
    public enum EnumValueType {
        文字列, 整数, 実数
    }
}
