using System;

namespace LOGicModel
{
    //From the program's documentation:
    
    //"Rather than rely on the prefix information from the cty.wt file to describe a DXCC entity, LOGic Bureau includes a prefix file (usually named logic.cty) that more accurately describes most DXCC entities. With rare exceptions, the information in both files is consistent for the DXCC entities with which we are concerned (the exceptions are cases like Sao Tome or ZL9, which are described quite differently - and in our opinion more correctly - in logic.cty)."
    //"Since we use the information from the logic.cty file exclusively, you won't see, for example, SA006 and SA017 in the Prefix File list. Their descriptions would be identical - and contradictory - to the descriptions in logic.cty."

    //Manually sourced to: https://www.country-files.com/the-cty-file-explained/, https://www.country-files.com/cty-dat-format/

    public class Prefix
    {
        public string Dxcc_Pfx { get; set; } 
        public string Prefixes { get; set; }
        public string Dxcc { get; set; }                //"Country name - combination of ENTITY and four-character prefix read by logic.exe"
        public string Location { get; set; }
        public string Continent { get; set; } //e.g. "NA", "SA", "EU", "AS", "AF", "OC" or "AN"
        public Boolean? Arrl_Buru { get; set; }
        public Boolean? Third_Pty { get; set; }
        public string Cq_Zone { get; set; }
        public string Itu_Zone { get; set; }
        public double? Timezone { get; set; } // This is a simple copy of Timezone_A
        public string Timewarp { get; set; }      
        public double? Timezone_A { get; set; } //NOTE: Manually sourced the timezone from these external links. in case of any differently, set to australian EST:
                                                      //"All other countries (West of Arid Range, Daggett, CA): -08:00"
                                                      //"All other countries (Mountain States): -07:00",
                                                      //"All other countries (Central States): -06:00",
                                                      //"All other countries (Eastern Time Zone): -05:00",                                                      
        public double Lat { get; set; }
        public double Lon { get; set; }
        public string Sunrise { get; set; }
        public string Sunset { get; set; }
        public int Irc { get; set; } // 0 correct(?)
        public DateTime Beg_Date { get; set; }
        public DateTime End_Date { get; set; }
        public string Comment { get; set; }
        public string Political { get; set; }
        public string Cia_Code { get; set; }
        public DateTime Sun_Upd { get; set; }
        public bool Qsl_Member { get; set; }
        public bool Ignore { get; set; }
        public bool User { get; set; }
        public bool Master { get; set; }
        public int Rec_No { get; set; }

        public string CtyCallsignException { get; set; }
        public string LOGicCallsignException { get; set; }

        public string LookupState { get; set; }
        public string LookupCountry { get; set; }

        /// <summary>
        /// The order of these values does not set precedence; the Source getter does.
        /// </summary>
        public enum SourceEnum { NotFound, Prefix, LOGicCallsignException, CTYCallsignException, Country, State };

        /// <summary>
        /// The first match wins: State, LOGic exception, cty exception, Country, then Prefix. Any
        /// non-null value counts, including "".
        /// </summary>
        public SourceEnum Source 
        {
            get {
                if (LookupState != null)
                    return SourceEnum.State;

                if (LOGicCallsignException != null)
                    return SourceEnum.LOGicCallsignException;
                
                if (CtyCallsignException != null)
                    return SourceEnum.CTYCallsignException;

                if (LookupCountry != null)
                    return SourceEnum.Country;

                // After BlankNullStringFields, Dxcc_Pfx is never null, so a blanked record reports
                // Prefix and never NotFound.
                if (Dxcc_Pfx != null)
                    return SourceEnum.Prefix;

                return SourceEnum.NotFound;
            }
        }

        public string SourceText
        {
            get
            {
                switch (Source)
                {
                    case SourceEnum.Prefix  : return "Prefix";
                    case SourceEnum.Country : return "Country: " + LookupCountry;                        
                    case SourceEnum.State   : return "State: " + LookupState;
                    case SourceEnum.CTYCallsignException: return "cty " + CtyCallsignException;
                    case SourceEnum.LOGicCallsignException: return "LOGic " + LOGicCallsignException;
                    case SourceEnum.NotFound: return "Not found";
                    // Unreachable for the declared enum values.
                    default: return null;
                }
            }            
        }


        public string LocationUniqueProper
        {
            get
            {
                // Null when there is no Location or it repeats Dxcc, ignoring case. Dxcc must be
                // non-null whenever Location is.
                if (Location == null || Dxcc.ToUpper() == Location.ToUpper())
                    return null;

                return LocationProper;
            }
        }

        public string LocationUnique
        {
            get
            {
                if (Location == null || Dxcc.ToUpper() == Location.ToUpper())
                    return null;

                return Location;
            }
        }



        public bool Arrl_BuruNoNull
        {
            get
            {
                // Convert.ToBoolean turns a null value into false.
                return Convert.ToBoolean(Arrl_Buru);
            }
        }

        public bool Third_PtyNoNull
        {
            get
            {
                return Convert.ToBoolean(Third_Pty);
            }
        }

        public string DxccProper
        {
            get
            {
                // Proper passes null through, so these return null for a null source.
                return Dxcc.Proper();
            }
        }

        public string LocationProper
        {
            get
            {
                return Location.Proper();
            }
        }

        public string CommentProper
        {
            get
            {
                return Comment.Proper();
            }
        }

      

        /// <summary>
        /// Display timezone with sign e.g. -5, 0, +2, unknown if none
        /// </summary>
        /// <returns>Signed timzone or "" if not known</returns>
        public string TimezoneDisplay()
        {
            // Uses Timezone, not Timezone_A.
            if (!Timezone.HasValue)
                return "";
            
            // Positives get a sign, zero gets none, and there are at most two decimals: 5.5 gives
            // "+5.5", -5 gives "-5", 0 gives "0".
            return String.Format("{0:+0.##;-0.##;0}", Timezone);
        }

        //Blank NULL strings in fields
        public void BlankNullStringFields()
        {
            // Blanks only these strings and Third_Pty. Arrl_Buru, Timezone and the exception and
            // lookup fields keep their nulls, so Source still reflects them.
            Cia_Code     = Cia_Code    ?? "";
            Comment      = Comment     ?? "";
            Continent    = Continent   ?? "";
            Cq_Zone      = Cq_Zone     ?? "";
            Dxcc         = Dxcc        ?? "";
            Dxcc_Pfx     = Dxcc_Pfx    ?? "";
            Itu_Zone     = Itu_Zone    ?? "";
            Location     = Location    ?? "";
            Political    = Political   ?? "";
            Prefixes     = Prefixes    ?? "";
            Sunrise      = Sunrise     ?? "";
            Sunset       = Sunset      ?? "";
            Timewarp     = Timewarp    ?? "";
            Third_Pty    = Third_Pty.GetValueOrDefault(false);
        }


        // Return a copy of this object
        public Prefix Clone()
        {
            // Source, SourceText and the other get-only members are recomputed on the copy rather
            // than copied.
            return (Prefix) this.CloneObject();
        }

    }

}
