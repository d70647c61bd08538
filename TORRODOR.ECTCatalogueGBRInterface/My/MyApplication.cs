/*
 * Provides an application object derived from ApplicationBase, adding no behaviour of its own.
 */
namespace TORRODOR.ECTCatalogueGBRInterface.My
{

    internal partial class MyApplication : global::Microsoft.VisualBasic.ApplicationServices.ApplicationBase
    {

        public MyApplication()
        {
        }
    }
}
