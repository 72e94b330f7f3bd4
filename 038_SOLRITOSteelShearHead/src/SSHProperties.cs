/*
 * Holds the data of one steel shear head as measured Linear and Pointload values, with two derived
 * classes that add profile and resistance data. Setters store values as given, except Type, which
 * refuses Auto. CompareTo orders heads by h alone, so sorting a list arranges heads from lowest to
 * highest h. The derived HSP class reads b_UNP and h_UNP from the base bUNP and h, so both views
 * always agree.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;

namespace SOLRITO.SteelShearHead
{
    [Serializable]
    public class SSHProperties : ISSHProperties, IComparable<ISSHProperties>
    {
        string m_name;
        /// <summary>
        /// Each measured field starts from Linear.Create() rather than null, so a getter returns an
        /// object even before any setter has run.
        /// </summary>
        Linear m_A = Linear.Create();
        Linear m_e = Linear.Create();
        Linear m_h = Linear.Create();
        Linear m_bUNP = Linear.Create();
        Linear m_X = Linear.Create();
        Linear m_B = Linear.Create();
        Pointload m_Rd = Pointload.Create();
        Linear m_minCol = Linear.Create();
        double m_PF;
        bool m_Opening_Top;
        bool m_Opening_Bottom;
        bool m_Opening_Left;
        bool m_Opening_Right;
        ESteelShearHeadType m_Type;
        /// <summary>
        /// D1 and D2 have no setter: every instance starts with 5 cm and 2 cm, and this class
        /// offers no way to replace them.
        /// </summary>
        Linear m_D1 = Linear.Create(5d, Linear.cm);
        Linear m_D2 = Linear.Create(2d, Linear.cm);

        // Properties

        public string Name
        {
            get
            {
                return m_name;
            }
            set
            {
                m_name = value;
            }
        }

        public Linear A
        {
            get
            {
                return m_A;
            }
            set
            {
                m_A = value;
            }
        }

        public Linear E
        {
            get
            {
                return m_e;
            }
            set
            {
                m_e = value;
            }
        }

        public Linear h
        {
            get
            {
                return m_h;
            }
            set
            {
                m_h = value;
            }
        }

        public Linear bUNP
        {
            get
            {
                return m_bUNP;
            }
            set
            {
                m_bUNP = value;
            }
        }

        public Linear X
        {
            get
            {
                return m_X;
            }
            set
            {
                m_X = value;
            }
        }

        public Linear B
        {
            get
            {
                return m_B;
            }
            set
            {
                m_B = value;
            }
        }

        public Pointload Rd
        {
            get
            {
                return m_Rd;
            }
            set
            {
                m_Rd = value;
            }
        }

        public Linear minCol
        {
            get
            {
                return m_minCol;
            }
            set
            {
                m_minCol = value;
            }
        }

        public double PF
        {
            get
            {
                return m_PF;
            }
            set
            {
                m_PF = value;
            }
        }

        public bool Opening_Top
        {
            get
            {
                return m_Opening_Top;
            }
            set
            {
                m_Opening_Top = value;
            }
        }

        public bool Opening_Bottom
        {
            get
            {
                return m_Opening_Bottom;
            }
            set
            {
                m_Opening_Bottom = value;
            }
        }

        public bool Opening_Left
        {
            get
            {
                return m_Opening_Left;
            }
            set
            {
                m_Opening_Left = value;
            }
        }

        public bool Opening_Right
        {
            get
            {
                return m_Opening_Right;
            }
            set
            {
                m_Opening_Right = value;
            }
        }

        public ESteelShearHeadType Type
        {
            get
            {
                return m_Type;
            }
            set
            {
                // Auto is refused here, so assigning Auto throws NotSupportedException and keeps
                // the previous value, and any stored Type set through this property is a concrete
                // head type.
                if (value == ESteelShearHeadType.Auto)
                {
                    throw new NotSupportedException("The value \"auto\" is not allowed.");
                }

                m_Type = value;
            }
        }

        public Linear D1
        {
            get
            {
                return m_D1;
            }
        }

        public Linear D2
        {
            get
            {
                return m_D2;
            }
        }

        // Methods

        #region IComparable<ISSHProperties> Members

        public int CompareTo(ISSHProperties other)
        {
            // Orders by h only: a head with h of 20 cm sorts before one with 25 cm, and two heads
            // with equal h compare as 0 even if every other field differs. other must not be null,
            // because its h is read directly.
            return h.CompareTo(other.h);
        }

        #endregion
    }

    /// <summary>
    /// Adds profile data. VRds is get-only, so callers fill the one dictionary created with each
    /// instance instead of assigning a new one.
    /// </summary>
    [Serializable]
    public class SSHProperties_HSP : SSHProperties, ISSHProperties_HSP
    {
        // Properties

        public Dictionary<int, double> VRds { get; } = new Dictionary<int, double>();

        public ESteelShearHeadProfileType ProfilType { get; set; }

        public string ProfilName { get; set; }

        /// <summary>
        /// b_UNP and h_UNP keep no state of their own: they return the base bUNP and h, so setting
        /// those changes what these report.
        /// </summary>
        public Linear b_UNP { get { return bUNP; } }

        public Linear h_UNP { get { return h; } }

        /// <summary>
        /// L_UNP, t_w, h_HT and t_HT start as Linear.Create() values and have no setter, so they
        /// cannot be replaced through the property.
        /// </summary>
        public Linear L_UNP { get; } = Linear.Create();

        public Linear t_w { get; } = Linear.Create();

        public Linear h_HT { get; } = Linear.Create();

        public Linear t_HT { get; } = Linear.Create();
    }

    /// <summary>
    /// Adds u0 to the inherited HSP data, get-only like the profile dimensions.
    /// </summary>
    [Serializable]
    public class SSHProperties_DURA : SSHProperties_HSP, ISSHProperties_DURA
    {
        public Linear u0 { get; } = Linear.Create();
    }
}
