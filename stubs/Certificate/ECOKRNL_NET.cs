// Stand-in for the kernel of the external certificate program (ECOKRNL_NET), which is not to be
// had: the postal code / cadastral district popup is the plain value dialog, editing the values
// it is given.
using System.Globalization;
using ECOKRNL_NET_GUI;

namespace ECOKRNL_NET
{
    public class ECOKRNL_NET
    {
        /// <summary>
        /// OK hands back the cadastral number, district and sea height (withHeight tells whether
        /// a height was given).
        /// </summary>
        public bool ShowPostalCodeCadastralDistrictPopup(string dataPath, string zip, ref string cadastralNumber, ref string cadastralDistrict, ref bool withHeight, ref float seaHeight, bool flag, object owner)
        {
            string[] values = { cadastralNumber, cadastralDistrict, withHeight ? seaHeight.ToString(CultureInfo.InvariantCulture) : "" };
            if (!ValueDialog.Edit("Cadastral district for " + zip, new[] { "Cadastral number", "Cadastral district", "Sea height [m]" }, values))
                return false;
            cadastralNumber = values[0];
            cadastralDistrict = values[1];
            float height;
            withHeight = float.TryParse(values[2], NumberStyles.Float, CultureInfo.InvariantCulture, out height);
            if (withHeight)
                seaHeight = height;
            return true;
        }
    }
}
