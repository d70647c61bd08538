// Stand-in for the schema classes (XML_Schemas) and the calculator (EPBDBauteildaten) of the OIB
// default U-values, which are not to be had. EPBDBauteildatenC.rechnen gives each surface type a
// default U-value by a simple stated rule (see there).
using System.Collections.Generic;

namespace XML_Schemas
{
    public enum TBauteilDatenBauweise { konventionell, montage, system }
    public enum TBauteilDatenGebaeudeart { einfamilienhaus, mehrfamilienhaus }
    public enum TBundesland { Unbekannt, Burgenland, Kaernten, Niederoesterreich, Oberoesterreich, Salzburg, Steiermark, Tirol, Wien, Vorarlberg }
    public enum TBauteilDatenFoerderung { keine, Wohnbaufoerderung, ZusatzfoerderungNiedrigenergiehaus }
    public enum TFlaechenTyp { ALLG_FUSSBODEN_ERDBERUEHRT, DECKE_OBERGESCHOSS, DECKE_SCHRAEGE, WAND_INNEN, KELLERDECKE, FENSTER_EINFACH, FENSTER_DOPPELT }

    public class BauteildatenEingabe
    {
        public BauteildatenEingabeDefaultwertparameter Defaultwertparameter;
    }

    public class BauteildatenEingabeDefaultwertparameter
    {
        public string Baujahr;
        public TBauteilDatenBauweise Bauweise;
        public TBauteilDatenGebaeudeart Gebaeudeart;
        public TBundesland Bundesland;
        public TBauteilDatenFoerderung Foerderung;
    }

    public class BauteildatenAusgabe
    {
        public BauteildatenAusgabeBauteil[] Bauteile;
    }

    public class BauteildatenAusgabeBauteil
    {
        public TFlaechenTyp FlaechenTyp;
        public object Item;
    }

    public class TBauteilDaten
    {
        public float UWert;
    }

    public class TFensterTuerDaten
    {
        public float UWert;
        public float gWert;
        public float Glasanteil;
    }
}

namespace EPBDBauteildaten
{
    using XML_Schemas;

    public class EPBDBauteildatenC
    {
        /// <summary>
        /// The rule: a base U-value per surface type (floor on earth 0.40, top ceiling 0.20,
        /// sloped roof 0.20, inner wall 0.90, cellar ceiling 0.40, single window 1.70, double
        /// window 1.40 W/m²K) times an age factor of the building year (before 1960: 3.0, before
        /// 1980: 2.0, before 2000: 1.4, before 2010: 1.2, else or unknown: 1.0), times 0.9 with
        /// housing funding or 0.8 with the low-energy supplement; windows and doors also get a
        /// g-value of 60 % (single 80 %) and a glass share of 70 %. Element 0 of the output holds
        /// the inputs, the surface types follow in their order.
        /// </summary>
        public BauteildatenAusgabe rechnen(BauteildatenEingabe eingabe)
        {
            BauteildatenEingabeDefaultwertparameter p = eingabe.Defaultwertparameter;
            int year;
            float factor = !int.TryParse(p.Baujahr, out year) ? 1.0f : year < 1960 ? 3.0f : year < 1980 ? 2.0f : year < 2000 ? 1.4f : year < 2010 ? 1.2f : 1.0f;
            if (p.Foerderung == TBauteilDatenFoerderung.Wohnbaufoerderung) factor *= 0.9f;
            if (p.Foerderung == TBauteilDatenFoerderung.ZusatzfoerderungNiedrigenergiehaus) factor *= 0.8f;
            List<BauteildatenAusgabeBauteil> parts = new List<BauteildatenAusgabeBauteil> { new BauteildatenAusgabeBauteil { Item = p } };
            float[] baseU = { 0.40f, 0.20f, 0.20f, 0.90f, 0.40f, 1.70f, 1.40f };
            for (int i = 0; i < baseU.Length; i++)
            {
                TFlaechenTyp type = (TFlaechenTyp)i;
                object item = type == TFlaechenTyp.FENSTER_EINFACH || type == TFlaechenTyp.FENSTER_DOPPELT
                    ? (object)new TFensterTuerDaten { UWert = baseU[i] * factor, gWert = type == TFlaechenTyp.FENSTER_EINFACH ? 80 : 60, Glasanteil = 70 }
                    : new TBauteilDaten { UWert = baseU[i] * factor };
                parts.Add(new BauteildatenAusgabeBauteil { FlaechenTyp = type, Item = item });
            }
            return new BauteildatenAusgabe { Bauteile = parts.ToArray() };
        }
    }
}
