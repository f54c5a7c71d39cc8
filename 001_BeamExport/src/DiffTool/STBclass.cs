/*
 * Nested data classes form a tree: STBclass holds a StbModelClass, which holds a StbSectionsClass,
 * which holds a StbSecSteel_Class with one list per steel section shape. None of the classes has
 * behaviour and every constructor is empty, so each reference field starts null and each string
 * field starts as an empty string. Whatever fills the tree must create every level before a deeper
 * one can be reached.
 */
namespace DiffTool
{
    using System.Collections.Generic;
    using System.Windows.Forms;

    /// <summary>
    /// A new instance has StbModel null, so walking StbModel.StbSections.StbSecSteel on a fresh
    /// object throws NullReferenceException until each level is assigned.
    /// </summary>
    public class STBclass
    {
        public StbModelClass StbModel;

        public STBclass()
        {
        }

        #region "STBを読み込んで、格納する"
        /// <summary>
        /// Declared inside STBclass, so outside code names it STBclass.StbModelClass; the same
        /// nesting applies to every class below.
        /// </summary>
        public class StbModelClass
        {
            public StbSectionsClass StbSections;
            public StbModelClass()
            {
            }

            public class StbSectionsClass
            {
                /// <summary>
                /// Null until assigned, and it is the only field of this level.
                /// </summary>
                public StbSecSteel_Class StbSecSteel;
                public StbSectionsClass()
                {
                }

                /// <summary>
                /// Holds eleven lists, one per shape family. Each starts null rather than empty, so
                /// a shape kind that was never filled must be treated as absent, and code walking
                /// all kinds needs a null check per list.
                /// </summary>
                public class StbSecSteel_Class
                {
                    public List<StbSecRoll_HClass> StbSecRoll_H;
                    public List<StbSecBuild_HClass> StbSecBuild_H;
                    public List<StbSecRoll_BOXClass> StbSecRoll_BOX;
                    public List<StbSecBuild_BOXClass> StbSecBuild_BOX;
                    public List<StbSecPipeClass> StbSecPipe;
                    public List<StbSecRoll_TClass> StbSecRoll_T;
                    public List<StbSecRoll_CClass> StbSecRoll_C;
                    public List<StbSecRoll_LClass> StbSecRoll_L;
                    public List<StbSecLipCClass> StbSecLipC;
                    public List<StbSecFlatBarClass> StbSecFlatBar;
                    public List<StbSecRoundBarClass> StbSecRoundBar;
                    public StbSecSteel_Class()
                    {
                    }

                    /// <summary>
                    /// Unlike the built-up H below, this carries type and r.
                    /// </summary>
                    public class StbSecRoll_HClass
                    {
                        /// <summary>
                        /// Set to an empty string rather than null, here and in every entry class,
                        /// so comparisons on name or type work even when the field was never
                        /// assigned.
                        /// </summary>
                        public string name = "";
                        public string type = "";
                        public double A;
                        public double B;
                        public double t1;
                        public double t2;
                        public double r;
                        /// <summary>
                        /// Defaults to false; only the two H-section classes have this flag.
                        /// </summary>
                        public bool IsReferenceDirection;
                        public StbSecRoll_HClass()
                        {
                        }
                    }

                    /// <summary>
                    /// Shares A, B, t1 and t2 with the rolled H but has no type or r, so those
                    /// values cannot be kept for built-up entries.
                    /// </summary>
                    public class StbSecBuild_HClass
                    {
                        public string name = "";
                        public double A;
                        public double B;
                        public double t1;
                        public double t2;
                        public bool IsReferenceDirection;
                        public StbSecBuild_HClass()
                        {
                        }
                    }

                    /// <summary>
                    /// Keeps one thickness t plus r, while the built-up box keeps t1 and t2 and no
                    /// r, so copying between the two cannot map fields one to one.
                    /// </summary>
                    public class StbSecRoll_BOXClass
                    {
                        public string name = "";
                        public string type = "";
                        public double A;
                        public double B;
                        public double t;
                        public double r;
                        public StbSecRoll_BOXClass()
                        {
                        }
                    }

                    public class StbSecBuild_BOXClass
                    {
                        public string name = "";
                        public double A;
                        public double B;
                        public double t1;
                        public double t2;
                        public StbSecBuild_BOXClass()
                        {
                        }
                    }

                    /// <summary>
                    /// Holds only D and t, with no type field.
                    /// </summary>
                    public class StbSecPipeClass
                    {
                        public string name = "";
                        public double D;
                        public double t;
                        public StbSecPipeClass()
                        {
                        }
                    }

                    public class StbSecRoll_TClass
                    {
                        public string name = "";
                        public string type = "";
                        public double A;
                        public double B;
                        public double t1;
                        public double t2;
                        public double r;
                        public StbSecRoll_TClass()
                        {
                        }
                    }

                    /// <summary>
                    /// The C and L classes have the same eight fields, with the pair r1 and r2 in
                    /// place of the single r used by the H and T classes.
                    /// </summary>
                    public class StbSecRoll_CClass
                    {
                        public string name = "";
                        public string type = "";
                        public double A;
                        public double B;
                        public double t1;
                        public double t2;
                        public double r1;
                        public double r2;
                        public StbSecRoll_CClass()
                        {
                        }
                    }

                    public class StbSecRoll_LClass
                    {
                        public string name = "";
                        public string type = "";
                        public double A;
                        public double B;
                        public double t1;
                        public double t2;
                        public double r1;
                        public double r2;
                        public StbSecRoll_LClass()
                        {
                        }
                    }

                    /// <summary>
                    /// Uses its own field set H, A, C and t, which does not line up with the fields
                    /// of the other channel class.
                    /// </summary>
                    public class StbSecLipCClass
                    {
                        public string name = "";
                        public string type = "";
                        public double H;
                        public double A;
                        public double C;
                        public double t;
                        public StbSecLipCClass()
                        {
                        }
                    }

                    /// <summary>
                    /// Holds B and t with no type.
                    /// </summary>
                    public class StbSecFlatBarClass
                    {
                        public string name = "";
                        public double B;
                        public double t;
                        public StbSecFlatBarClass()
                        {
                        }
                    }

                    /// <summary>
                    /// Holds a single dimension R. Numeric fields in every entry class default to
                    /// 0, which cannot be told apart from a value explicitly set to 0.
                    /// </summary>
                    public class StbSecRoundBarClass
                    {
                        public string name = "";
                        public double R;
                        public StbSecRoundBarClass()
                        {
                        }
                    }
                }
            }
        }

        #endregion
    }
}
