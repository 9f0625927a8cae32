/*
 * Declares a wizard page with no members of its own, relying entirely on ProfileWizardPage.
 */
using SolbeLia.Library.Common;
using SolbeLia.Library.Controls;

namespace SolbeLia.ObveVik
{
    public class UseExistingModelsPage : ProfileWizardPage
    {
    }
}
