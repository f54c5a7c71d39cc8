/*
 * Reads typed values from IFC property and GDL parameter dictionaries by name, giving a default
 * when the name is absent: false, 0, 0.0 or "". The two object-returning methods pick the typed
 * reader by EnumIfcKind and box its result. GDL values are read from the real field, except
 * strings, which come from str.
 */
using System.Collections.Generic;
using static DiffTool.Data;
using DiffCommon;


namespace DiffTool
{
    public static class IfcPropertyExtensions
    {
        /// <summary>
        /// Any kind outside the four cases returns "", so callers that unbox the result must expect
        /// a string here.
        /// </summary>
        public static object Get_IFCProperty(this Dictionary<string, IFCProperty> IFCProperties, string name, EnumIfcKind ifcKind)
        {
            switch (ifcKind)
            {
                case EnumIfcKind.boolKind: return Get_IFCProperty_Bool(IFCProperties, name);
                case EnumIfcKind.intKind: return Get_IFCProperty_Int(IFCProperties, name);
                case EnumIfcKind.doubleKind: return Get_IFCProperty_Double(IFCProperties, name);
                case EnumIfcKind.stringKind: return Get_IFCProperty_String(IFCProperties, name);
                default: return "";
            }
        }

        /// <summary>
        /// A null dictionary throws on the ContainsKey call, and a null name makes ContainsKey
        /// throw ArgumentNullException.
        /// </summary>
        public static bool Get_IFCProperty_Bool(this Dictionary<string, IFCProperty> IFCProperties, string name)
        {
            // キー存在チェック
            if (!IFCProperties.ContainsKey(name)) return false;
            return IFCProperties[name].boolValue;
        }
        public static int Get_IFCProperty_Int(this Dictionary<string, IFCProperty> IFCProperties, string name)
        {
            // キー存在チェック
            if (!IFCProperties.ContainsKey(name)) return 0;
            return IFCProperties[name].intValue;
        }
        public static double Get_IFCProperty_Double(this Dictionary<string, IFCProperty> IFCProperties, string name)
        {
            // キー存在チェック
            if (!IFCProperties.ContainsKey(name)) return 0.0;
            return IFCProperties[name].doubleValue;
        }
        public static string Get_IFCProperty_String(this Dictionary<string, IFCProperty> IFCProperties, string name)
        {
            // キー存在チェック
            if (!IFCProperties.ContainsKey(name)) return "";
            return IFCProperties[name].stringValue;
        }

        public static object Get_Property(this Dictionary<string, GDLParameter> IFCProperties, string name, EnumIfcKind ifcKind)
        {
            switch (ifcKind)
            {
                case EnumIfcKind.boolKind: return Get_Parameter_Bool(IFCProperties, name);
                case EnumIfcKind.intKind: return Get_Parameter_Int(IFCProperties, name);
                case EnumIfcKind.doubleKind: return Get_Parameter_Double(IFCProperties, name);
                case EnumIfcKind.stringKind: return Get_Parameter_String(IFCProperties, name);
                default: return "";
            }
        }
        public static bool Get_Parameter_Bool(this Dictionary<string, GDLParameter> Parameters, string name)
        {
            // キー存在チェック
            if (!Parameters.ContainsKey(name)) return false;
            // Truncates toward zero before comparing with 1. So 1.7 gives true, while 0.999 and
            // 2.0 both give false.
            if ((int)Parameters[name].real != 1) return false;
            return true;
        }
        public static int Get_Parameter_Int(this Dictionary<string, GDLParameter> Parameters, string name)
        {
            // キー存在チェック
            if (!Parameters.ContainsKey(name)) return 0;
            // The cast drops the fractional part toward zero, so 2.9 gives 2 and -2.7 gives -2.
            return (int)Parameters[name].real;
        }
        public static double Get_Parameter_Double(this Dictionary<string, GDLParameter> Parameters, string name)
        {
            // キー存在チェック
            if (!Parameters.ContainsKey(name)) return 0.0;
            return Parameters[name].real;
        }
        public static string Get_Parameter_String(this Dictionary<string, GDLParameter> Parameters, string name)
        {
            // キー存在チェック
            if (!Parameters.ContainsKey(name)) return "";
            return Parameters[name].str;
        }

    }
}
