/*
 * Defines string constants whose values are their own identifiers by way of nameof, so Fugo is the
 * text "Fugo" and IFC_GUID is "IFC_GUID"; renaming a constant therefore also changes the key text
 * it yields.
 */
namespace DiffCommon
{
    /// <summary>
    /// 基礎・杭の比較パラメータ名と既定値。名前はそのままキーの文字列にしている。
    /// </summary>
    internal static class Settei
    {
        internal const string Fugo = nameof(Fugo);
        internal const string BuzaiNo = nameof(BuzaiNo);
        internal const string BuzaiKeisyoNo = nameof(BuzaiKeisyoNo);
        internal const string Type = nameof(Type);
        internal const string LocX = nameof(LocX);
        internal const string LocY = nameof(LocY);
        internal const string Angle = nameof(Angle);
        internal const string TekipX = nameof(TekipX);
        internal const string TekipY = nameof(TekipY);
        internal const string IFC_GUID = nameof(IFC_GUID);
        internal const string GenerateGUID = nameof(GenerateGUID);
        internal const string MukiShapeName = nameof(MukiShapeName);
        internal const string KinShapeName = nameof(KinShapeName);
    }
}
