// Stand-in for WPF's PresentationFramework, which does not exist under Mono: only ContentControl,
// the type of the owner parameter of the catalogue interface (part 004), so that the class loads.
namespace System.Windows.Controls
{
    public class ContentControl
    {
    }
}
