/*
 * Wraps a mode name, stored upper-cased, so that modes compare by base family: USB and LSB count
 * as SSB, CWN, CWR and CWNR as CW, and RTTYU as RTTY. Equality and hash code use only the base
 * mode. Ordering sorts by base mode and then by the full name, so variants cluster together.
 * Implicit conversions let strings and this struct stand in for each other.
 */
using System;

namespace LOGicModel.HamObjects
{
    public struct ModeComparable : IComparable<ModeComparable>
    {
        private readonly string _ModeComparable;

        public string BaseMode
        {
            get
            {
                // Unlisted names, including null, map to themselves.
                switch (_ModeComparable)
                {
                    case "USB":
                    case "LSB":
                        return "SSB";

                    case "CWN":
                    case "CWR":
                    case "CWNR":
                        return "CW";

                    case "RTTYU":
                         return "RTTY";

                    default:
                        return _ModeComparable;
                }

            }


        }

        public ModeComparable(string value)
        {
            if (value == null)
            {
                _ModeComparable = null;
            }
            else 
               _ModeComparable = value.ToUpper();

        }
        public static implicit operator ModeComparable(string d)
        {
            return new ModeComparable(d);
        }

        public static implicit operator string(ModeComparable d)
        {
            return d._ModeComparable;
        }

        public static bool operator ==(ModeComparable a, ModeComparable b)
        {
            // Compares base modes only, so "usb" == "LSB" is true, while a null and a non-null
            // mode compare unequal.
            return a.BaseMode == b.BaseMode;
        }

        public static bool operator !=(ModeComparable a, ModeComparable b)
        {
            return !(a == b);
        }

        public override string ToString()
        {
            return _ModeComparable;
        }

        public override bool Equals(object obj)
        {
            
            return obj is ModeComparable && this == (ModeComparable)obj;
        }

        public override int GetHashCode()
        {
            // Hashes the base mode, so values that are == share a hash. Null gives 0.
            return BaseMode?.GetHashCode() ?? 0;
        }

        public int CompareTo(ModeComparable other)
        {
            // A null mode sorts after every other mode, and two nulls are equal.
            if (this == new ModeComparable(null) || other == new ModeComparable(null))
                return (this == new ModeComparable(null) ? 1 : 0) - (other == new ModeComparable(null) ? 1 : 0);
            
            // Same base mode: the full name breaks the tie, e.g. LSB sorts before USB within SSB.
            if (BaseMode == other.BaseMode)
                return _ModeComparable.CompareTo(other._ModeComparable);

            return BaseMode.CompareTo(other.BaseMode);
        }
    }
}
