/*
 * Extension methods turn the tool's enums into display text, a highlight colour or another enum.
 * Most of them map each listed member to a fixed label and send anything else to a fallback. The
 * two DiffTool text conversions instead use the member's own name and blank out its 'none' value.
 * All methods are stateless and depend only on their argument.
 */
using System.Drawing;

namespace DiffCommon
{
    public static class ExtEnumText
    {
        /// <summary>
        /// パラメータの値をEnumParamKindを参照し文字列に変換する
        /// </summary>
        public static string ToText(this EnumParamKind paramKind)
        {
            // Members not listed here, such as no, fall through to an empty string.
            switch (paramKind)
            {
                case EnumParamKind.RC: return "RC";
                case EnumParamKind.S: return "S";
                case EnumParamKind.基礎: return "基礎";
                case EnumParamKind.杭: return "杭";
                default: return "";
            }
        }

        /// <summary>
        /// パラメータタイプ用に並べてある値を文字列に変換する
        /// </summary>
        public static string ToText(this EnumParamType enumParamType)
        {
            switch (enumParamType)
            {
                case EnumParamType.断面寸法: return "断面寸法";
                case EnumParamType.配筋情報: return "配筋情報";
                case EnumParamType.鉄骨強度: return "鉄骨強度";
                // From here on the labels drop the 部材の prefix of the member names, so 部材の符号
                // becomes 符号.
                case EnumParamType.部材の符号: return "符号";
                case EnumParamType.部材のXY座標: return "XY座標";
                case EnumParamType.部材のレベル: return "レベル";
                case EnumParamType.部材の回転: return "回転";
                case EnumParamType.部材のコンクリート強度: return "強度";
                case EnumParamType.部材のかぶり: return "かぶり";
                case EnumParamType.部材の継手: return "継手";
                case EnumParamType.部材その他: return "その他";
                // no is listed explicitly but gives the same empty string as default.
                case EnumParamType.no: return "";
                default: return "";
            }
        }

        /// <summary>
        /// 部材名用に並べてある値を文字列に変換する
        /// </summary>
        public static string ToText(this EnumBuzaiType enumBuzai)
        {
            switch (enumBuzai)
            {
                case EnumBuzaiType.柱: return "柱";
                case EnumBuzaiType.梁: return "梁";
                case EnumBuzaiType.小梁: return "小梁";
                case EnumBuzaiType.ブレース: return "ブレース";
                case EnumBuzaiType.壁: return "壁";
                case EnumBuzaiType.スラブ: return "スラブ";
                // Unlike the other switches, this fallback is not blank: any unlisted member, and
                // any out-of-range value, is labelled 基礎.
                default: return "基礎";
            }
        }

        /// <summary>
        /// 取込対象用に用意してある値を文字列に変換する
        /// </summary>
        public static string ToText(this EnumDrawType enumDrawType)
        {
            switch (enumDrawType)
            {
                case EnumDrawType.SIRBIM: return "SIRBIM";
                case EnumDrawType.Revit: return "Revit";
                case EnumDrawType.AC: return "AC";
                // Any other import target gets an empty label.
                default: return "";
            }
        }

        /// <summary>
        ///状態用に並べてある値を文字列に変換する
        /// </summary>
        public static string ToText(this EnumState enumState)
        {
            switch (enumState)
            {
                case EnumState.変更: return "変更";
                case EnumState.追加: return "追加";
                case EnumState.削除: return "削除";
                // Any state other than 変更, 追加 and 削除 gives empty text.
                default: return "";
            }
        }

        /// <summary>
        /// 変更区分に応じて色を返す
        /// </summary>
        public static Color GetColor(this EnumState state)
        {
            switch (state)
            {
                // 変更 uses a custom green built from RGB (0, 176, 80) rather than a named colour,
                // and any unlisted state falls back to black.
                case EnumState.変更: return Color.FromArgb(0,176,80);
                case EnumState.追加: return Color.Blue;
                case EnumState.削除: return Color.Red;
                default: return Color.Black;
            }
        }

        /// <summary>
        /// 部材の材種をパラメータの種類に変換する（木造・仮・既存は no）
        /// </summary>
        public static EnumParamKind ToDiffEnum(this DiffTool.EnumKind kind)
        {
            switch (kind)
            {
                case DiffTool.EnumKind.RC: return EnumParamKind.RC;
                case DiffTool.EnumKind.S: return EnumParamKind.S;
                case DiffTool.EnumKind.基礎: return EnumParamKind.基礎;
                case DiffTool.EnumKind.杭: return EnumParamKind.杭;
                // Every other material kind maps to no, which the EnumParamKind ToText above
                // renders as an empty string.
                default: return EnumParamKind.no;
            }
        }

        /// <summary>
        /// 梁端の取り合いを符号に付ける文字列に変換する
        /// </summary>
        public static string ToText(this DiffTool.EnumOCI oci)
        {
            // The member's own name is used as the text, and no yields an empty string instead of
            // "no".
            return oci == DiffTool.EnumOCI.no ? "" : oci.ToString();
        }

        /// <summary>
        /// 鉄骨断面の形を文字列に変換する
        /// </summary>
        public static string ToText(this DiffTool.EnumTekkotsuShape shape)
        {
            // Same pattern: the member name is the text, and NoType yields an empty string.
            return shape == DiffTool.EnumTekkotsuShape.NoType ? "" : shape.ToString();
        }
    }
    
}
