/*
 * Declares an empty wizard page that takes all its behavior from ProfileWizardPage.
 */
using SolbeLia.Library.Common;
using SolbeLia.Library.Controls;

namespace SolbeLia.ObveVik
{
    public class SelectDrawingsPage : ProfileWizardPage
    {
    }
}
