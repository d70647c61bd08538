// Part of the PresentationCore stand-in: UIElement, the base of WPF panels that NorriRio hosts
// (the certificate calculation panel). It has no members here.
namespace System.Windows
{
    public class UIElement
    {
    }
}
